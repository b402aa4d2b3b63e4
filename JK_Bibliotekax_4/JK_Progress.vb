''' <summary>A small progress window; callers write what is being done into its Label.</summary>
Public Class JK_Progress
    Inherits Form

    Public Label As New System.Windows.Forms.Label

    Public Sub New()
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        Text = "Proszę czekać..."
        ClientSize = New Size(380, 40)
        Label.Dock = DockStyle.Fill
        Label.TextAlign = ContentAlignment.MiddleCenter
        Controls.Add(Label)
    End Sub

End Class

Public Module Module_JK_Progres

    ''' <summary>Shows the progress window centred on its owner.</summary>
    Public Sub JK_Progres_Pokaz_Center_Form(ByVal Forma As Form, ByVal Progres As Form)
        Progres.StartPosition = FormStartPosition.Manual
        Progres.Location = New Point(Forma.Left + (Forma.Width - Progres.Width) \ 2, Forma.Top + (Forma.Height - Progres.Height) \ 2)
        Progres.Owner = Forma
        Progres.Show()
        Progres.Refresh()
    End Sub

    Public Sub JK_Progres_Ukryj(ByVal Progres As Form)
        Progres.Hide()
    End Sub

End Module
