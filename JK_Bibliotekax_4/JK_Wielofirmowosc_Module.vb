Public Module JK_Wielofirmowosc_Module

    ''' <summary>Fills the window's ComboBox_Bazy_Wielofirmowosc with Optima's companies as "Name;DatabaseName" and selects the first.</summary>
    Public Sub JK_OPT_Wielofirmowosc(ByVal Forma As Object, ByVal _Par2 As Boolean)
        Dim Combo As ComboBox = Forma.ComboBox_Bazy_Wielofirmowosc
        Combo.Items.Clear()
        For Each Firma In New CDNBase.Application().Firmy
            Combo.Items.Add(Firma.Key & ";" & Firma.Value)
        Next
        If Combo.Items.Count > 0 Then Combo.SelectedIndex = 0
    End Sub

End Module
