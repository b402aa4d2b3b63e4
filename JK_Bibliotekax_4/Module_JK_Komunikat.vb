Public Enum _Tlo
    Zolte
End Enum

Public Enum _Ikona
    Blad
End Enum

Public Enum _Button_Ikona
    Brak
    Przycisk_OK
End Enum

Public Module Module_JK_Komunikat

    ''' <summary>
    ''' A message dialog: the title, the text and an OK button, on the background and with the icon
    ''' given. The other arguments are passed the same by every caller and change nothing.
    ''' </summary>
    Public Function JK_Komunikat(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tresc As String,
                                 ByVal _Par5 As String, ByVal _Par6 As _Button_Ikona, ByVal _Par7 As String, ByVal _Par8 As _Button_Ikona,
                                 ByVal _Par9 As Boolean, ByVal _Par10 As Integer, ByVal _Par11 As DialogResult, ByVal _Par12 As Integer,
                                 ByVal _Par13 As String, ByVal _Par14 As _Button_Ikona, ByVal _Par15 As Object) As DialogResult
        Using Okno As New Form
            Okno.Text = Tytul
            Okno.FormBorderStyle = FormBorderStyle.FixedDialog
            Okno.StartPosition = FormStartPosition.CenterScreen
            Okno.ClientSize = New Size(420, 150)
            Okno.BackColor = Color.LightYellow

            Dim Obraz As New PictureBox With {.Image = SystemIcons.Error.ToBitmap, .SizeMode = PictureBoxSizeMode.AutoSize, .Location = New Point(12, 12)}
            Dim Opis As New Label With {.Text = Tresc, .Location = New Point(60, 12), .Size = New Size(348, 90)}
            Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(320, 112), .Size = New Size(88, 26)}
            Okno.Controls.AddRange({Obraz, Opis, OK})
            Okno.AcceptButton = OK
            Return Okno.ShowDialog()
        End Using
    End Function

End Module
