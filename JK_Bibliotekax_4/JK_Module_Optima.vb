Public Module JK_Module_Optima

    Public JK_OPT_Login As CDNBase.Login
    Public JK_OPT_Sesja As CDNBase.AdoSession
    ''' <summary>The !NIEOKREŚLONY! contractor, once a caller has looked it up.</summary>
    Public JK_OPT_Nieokreslony As Object

    Private JK_OPT_Aplikacja As CDNBase.Application

    ''' <summary>
    ''' Logs in to the company chosen in the combo ("Name;DatabaseName") with the modules given and puts the
    ''' login into Login. On failure a message says why and the result is False.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(ByVal Moduly As String, ByVal Combo As ComboBox, ByVal Aplikacja As CDNBase.Application, ByRef Login As CDNBase.Login,
                                         ByVal _Par5 As Boolean, ByVal _Par6 As Object, ByVal _Par7 As Boolean) As Boolean
        Try
            Dim Firma As String = Combo.Text.Split(";"c)(0)
            If Firma = "" Then Throw New ArgumentException("Nie wybrano firmy.")
            Login = Aplikacja.Login(Firma, Moduly)
            JK_OPT_Aplikacja = Aplikacja
            Return True
        Catch ex As Exception
            JK_Komunikat(_Tlo.Zolte, _Ikona.Blad, "Błąd logowania do Optimy", ex.Message, "", _Button_Ikona.Przycisk_OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
            Return False
        End Try
    End Function

    Public Sub Wylogowanie(ByVal _Par1 As Object, ByVal _Par2 As Boolean)
        If JK_OPT_Aplikacja IsNot Nothing Then JK_OPT_Aplikacja.Logout()
    End Sub

End Module
