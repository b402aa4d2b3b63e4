''' <summary>
''' The base window: a status strip at the top with the "Opcje" button, one at the bottom with
''' TSL_Status, and the options panel _Form_Opcje, hidden until "Opcje" opens it.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Public SS_Gorny As New StatusStrip
    Public SS_Dolny As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel
    Public WithEvents TSB_Opcje As New ToolStripButton("Opcje")

    ''' <summary>Lists the parameters registered with MyApp_Par_Dodatkowe; "Zapisz" stores the edited values.</summary>
    Public _Form_Opcje As New Panel
    Public DataGridView_Opcje As New DataGridView
    Public WithEvents Button_Opcje_Zapisz As New Button

    Public Sub New()
        SS_Gorny.Dock = DockStyle.Top
        SS_Gorny.Items.Add(TSB_Opcje)
        SS_Dolny.Items.Add(TSL_Status)

        DataGridView_Opcje.SetBounds(4, 4, 270, 140)
        DataGridView_Opcje.Columns.Add("Parametr", "Parametr")
        DataGridView_Opcje.Columns.Add("Wartosc", "Wartość")
        DataGridView_Opcje.Columns(0).ReadOnly = True
        DataGridView_Opcje.AllowUserToAddRows = False
        DataGridView_Opcje.RowHeadersVisible = False
        DataGridView_Opcje.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        Button_Opcje_Zapisz.SetBounds(4, 148, 270, 26)
        Button_Opcje_Zapisz.Text = "Zapisz"
        _Form_Opcje.Size = New Size(280, 180)
        _Form_Opcje.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        _Form_Opcje.Visible = False
        _Form_Opcje.Controls.AddRange({DataGridView_Opcje, Button_Opcje_Zapisz})

        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

    ''' <summary>Opens the panel with the current values; a second click closes it unsaved.</summary>
    Private Sub TSB_Opcje_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TSB_Opcje.Click
        If _Form_Opcje.Visible Then
            _Form_Opcje.Visible = False
            Return
        End If
        DataGridView_Opcje.Rows.Clear()
        For Each nazwa In JK_Module1.MyApp_Par_Dodatkowe.Parametry.Keys
            DataGridView_Opcje.Rows.Add(nazwa, JK_Rejestry.Rejestr_Odczytaj(nazwa, False))
        Next
        _Form_Opcje.Visible = True
        _Form_Opcje.BringToFront()
    End Sub

    Private Sub Button_Opcje_Zapisz_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_Opcje_Zapisz.Click
        DataGridView_Opcje.EndEdit()
        For Each wiersz As DataGridViewRow In DataGridView_Opcje.Rows
            JK_Rejestry.Rejestr_Zapisz(wiersz.Cells(0).Value, (wiersz.Cells(1).Value & "").ToString, False)
        Next
        _Form_Opcje.Visible = False
    End Sub

End Class
