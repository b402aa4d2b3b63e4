''' <summary>The status window: a log that opens on the first entry and stays open.</summary>
Public Class Form_Status
    Inherits Form

    Public RichTextBox_Opis As New RichTextBox

    Public Sub New()
        Text = "Status"
        ClientSize = New Size(520, 360)
        ShowInTaskbar = False
        RichTextBox_Opis.Dock = DockStyle.Fill
        RichTextBox_Opis.ReadOnly = True
        Controls.Add(RichTextBox_Opis)
    End Sub

End Class

Public Module Module_Form_Status

    Public Okno_Status As Form_Status

    ''' <summary>
    ''' Appends an entry to the status window. "|" starts a new line; a leading #P (bold), #C (red) or
    ''' #S (grey) chooses the style and is not shown. The other arguments are passed the same by every
    ''' caller and change nothing.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String, ByVal _Par2 As Boolean, ByVal _Par3 As String, ByVal _Par4 As Boolean, ByVal _Par5 As Boolean)
        If Okno_Status Is Nothing OrElse Okno_Status.IsDisposed Then
            Okno_Status = New Form_Status
            Okno_Status.Show()
        End If

        Dim Pole = Okno_Status.RichTextBox_Opis
        Pole.SelectionStart = Pole.TextLength
        Dim Styl As String = Mid(Opis, 1, 2)
        If {"#P", "#C", "#S"}.Contains(Styl) Then Opis = Mid(Opis, 3)
        Pole.SelectionFont = New Font(Pole.Font, If(Styl = "#P", FontStyle.Bold, FontStyle.Regular))
        Pole.SelectionColor = If(Styl = "#C", Color.Red, If(Styl = "#S", Color.Gray, Color.Black))
        Pole.SelectedText = Opis.Replace("|", vbNewLine) & vbNewLine
        Pole.ScrollToCaret()
    End Sub

End Module
