Public Module JK_Funkcje_Graficzne

    ''' <summary>Hover highlight for the buttons of a window: a flat blue frame while the mouse is over one.</summary>
    Public Sub JK_Dodaj_Handler_MouseEnter_Leave(ByVal Kontrolka As Control)
        For Each k As Control In Kontrolka.Controls
            If TypeOf k Is Button Then
                AddHandler k.MouseEnter, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Flat
                AddHandler k.MouseLeave, Sub(s, e) CType(s, Button).FlatStyle = FlatStyle.Standard
            End If
            JK_Dodaj_Handler_MouseEnter_Leave(k)
        Next
    End Sub

End Module
