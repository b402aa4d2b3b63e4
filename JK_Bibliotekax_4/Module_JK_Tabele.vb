Public Module Module_JK_Tabele

    ''' <summary>Ustal_Connection checks that Optima answers.</summary>
    Public _Wspolpraca_Z_Optima As Boolean
    ''' <summary>Ustal_Connection asks the licence server which edition the licence grants.</summary>
    Public _Sprawdzac_Wersje As Boolean

    Public _Licencja_Wersja As String = "DEMO"
    Public _Licencja_WersjaNr As Integer

    ''' <summary>The SQL server of the company databases, read from the registry by Ustal_Connection.</summary>
    Public _Serwer As String = ""
    Public _Serwer_Integrated_Security As Boolean
    Public _Serwer_User As String = ""
    Public _Serwer_Haslo As String = ""

    Public Connection_Baza As SqlClient.SqlConnection
    Public Tabela_WykonajPolecenie_Baza_Command As SqlClient.SqlCommand

    ''' <summary>True while the licence grants no edition; asks the licence server at every read.</summary>
    Public ReadOnly Property _Czy_Wersja_Demo As Boolean
        Get
            Return Serwer_Licencji.Wersja_Licencji(Application.ProductName, 0) = ""
        End Get
    End Property

    ''' <summary>
    ''' Sets the licence edition and checks that Optima answers, as the flags ask. Forma.Tag is True when
    ''' all holds; else a message says what failed and Tag is False.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal Forma As Form, ByVal Moduly As String, ByVal _Par3 As Boolean)
        Forma.Tag = False

        _Serwer = JK_Rejestry.Rejestr_Odczytaj("Serwer", False)
        _Serwer_Integrated_Security = JK_Rejestry.Rejestr_Odczytaj("Serwer_Integrated_Security", False) = "True"
        _Serwer_User = JK_Rejestry.Rejestr_Odczytaj("Serwer_User", False)
        _Serwer_Haslo = JK_Rejestry.Rejestr_Odczytaj("Serwer_Haslo", False)

        If _Sprawdzac_Wersje Then
            _Licencja_Wersja = Serwer_Licencji.Wersja_Licencji(Application.ProductName, _Licencja_WersjaNr)
            If _Licencja_Wersja = "" Then _Licencja_Wersja = "DEMO"
        End If

        If _Wspolpraca_Z_Optima Then
            Try
                Dim Optima As New CDNBase.Application
            Catch ex As Exception
                JK_Komunikat(_Tlo.Zolte, _Ikona.Blad, "Brak połączenia z Optimą", ex.Message, "", _Button_Ikona.Przycisk_OK, "", _Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Return
            End Try
        End If

        Forma.Tag = True
    End Sub

    ''' <summary>Reads back over Tabela_WykonajPolecenie_Baza_Command which database the connection is on and notes it in the status window.</summary>
    Public Sub Tabeal_STAT()
        Tabela_WykonajPolecenie_Baza_Command.CommandText = "SELECT DB_NAME()"
        Form_Status_Dodaj_Opis("#SPołączono z bazą: " & Tabela_WykonajPolecenie_Baza_Command.ExecuteScalar().ToString, False, "", False, False)
    End Sub

End Module
