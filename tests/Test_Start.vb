''' <summary>
''' The DEMO title with the assembly version is checked, along with the single sample company that
''' the combo box lists and preselects.
''' </summary>
Public Class Test_Start

    <Fact>
    Public Sub Okno_DEMO_z_firmami()
        Na_Watku_UI(Sub()
                        Nowa_Firma()
                        Using f As New JK_ImportVAT_WFMAG.Form1
                            f.Show()
                            Assert.Equal("Import VAT z WFmag XML [DEMO ver." & GetType(JK_ImportVAT_WFMAG.Form1).Assembly.GetName.Version.ToString & "]", f.Text)
                            Assert.Equal({"Firma Demo;CDN_Firma_Demo"}, f.ComboBox_Bazy_Wielofirmowosc.Items.Cast(Of String))
                            Assert.Equal("Firma Demo;CDN_Firma_Demo", f.ComboBox_Bazy_Wielofirmowosc.Text)
                        End Using
                    End Sub)
    End Sub

End Class
