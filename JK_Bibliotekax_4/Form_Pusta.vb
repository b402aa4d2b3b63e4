''' <summary>
''' The base window: a status strip at the top, one at the bottom with TSL_Status, and the options
''' panel _Form_Opcje.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip
    Public SS_Dolny As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel

    Public _Form_Opcje As New Panel

    Public Sub New()
        SS_Gorny.Dock = DockStyle.Top
        SS_Dolny.Items.Add(TSL_Status)

        _Form_Opcje.Size = New Size(280, 180)
        _Form_Opcje.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        _Form_Opcje.Visible = False

        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

End Class
