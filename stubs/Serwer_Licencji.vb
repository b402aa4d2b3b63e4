' STAND-IN for the licence server: it refuses every licence, always, and nothing can set it otherwise.
Namespace Serwer_Licencji

    Public Module Licencje

        ''' <summary>The edition that the program's licence grants: none, so "" and number 0.</summary>
        Public Function Wersja_Licencji(ByVal Program As String, ByRef WersjaNr As Integer) As String
            WersjaNr = 0
            Return ""
        End Function

    End Module

End Namespace
