''' <summary>The program's values under the current user's registry key of the program.</summary>
Public Module JK_Rejestry

    Private Function Klucz() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & Application.ProductName)
    End Function

    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As String, ByVal _Par3 As Boolean)
        Using k = Klucz()
            k.SetValue(Nazwa, Wartosc)
        End Using
    End Sub

    ''' <summary>A value never written reads as the default registered with MyApp_Par_Dodatkowe, else "".</summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, ByVal _Par2 As Boolean) As String
        Dim Domyslna As String = ""
        MyApp_Par_Dodatkowe.Parametry.TryGetValue(Nazwa, Domyslna)
        Using k = Klucz()
            Return k.GetValue(Nazwa, Domyslna & "").ToString
        End Using
    End Function

    ''' <summary>Encodes a text for storage.</summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal _Par2 As Boolean, ByVal _Par3 As String) As String
        Return Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(Tekst))
    End Function

End Module

