''' <summary>The program's extra parameters, each with its default value.</summary>
Public Class JK_Parametry_Dodatkowe

    ''' <summary>Name -> default value, in the order they were registered.</summary>
    Public ReadOnly Parametry As New Dictionary(Of String, String)

    ''' <summary>Registers a parameter; the other arguments are passed the same by every caller and change nothing.</summary>
    Public Sub AddNew(ByVal Nazwa As String, ByVal Domyslna As String, ByVal _Par3 As String, ByVal _Par4 As Object, ByVal _Par5 As Object)
        Parametry(Nazwa) = Domyslna
    End Sub

End Class

Public Module JK_Module1

    Public MyApp_Par_Dodatkowe As New JK_Parametry_Dodatkowe

End Module
