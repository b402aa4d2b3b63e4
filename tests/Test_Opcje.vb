''' <summary>
''' This test opens the options window from Form1, checks the two settings and changes the default
''' payment form. It then imports a document with no payment form to show that the saved value is
''' used. The Finally block writes "przelew" back so that other tests keep the default they expect.
''' </summary>
Public Class Test_Opcje

    <Fact>
    Public Sub Opcje_zapisuja_domyslna_forme_platnosci()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        Try
                            Using f As New JK_ImportVAT_WFMAG.Form1
                                f.Show()
                                f.TSB_Opcje.PerformClick()
                                Assert.True(f._Form_Opcje.Visible)
                                Dim Wiersze = f.DataGridView_Opcje.Rows.Cast(Of DataGridViewRow).Select(Function(w) w.Cells(0).Value & "=" & w.Cells(1).Value)
                                ' Each grid row is read as name=value, and the default required
                                ' modules match the "KB;KP" used in logging in.
                                Assert.Equal({"Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>=KB;KP", "Domyślna forma płatności=przelew"}, Wiersze)

                                f.DataGridView_Opcje.Rows(1).Cells(1).Value = "gotówka"
                                f.Button_Opcje_Zapisz.PerformClick()
                                Assert.False(f._Form_Opcje.Visible)
                                ' Saving hides the options window and stores the value where
                                ' Rejestr_Odczytaj reads it.
                                Assert.Equal("gotówka", JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Domyślna forma płatności", False))

                                Wczytaj(f, Plik_XML({Dokument("F", "F/1", 1, "10.00", "12.30")}, {Kontrahent(1, "", "Alfa")}))
                                f.Button_Zapisz.PerformClick()
                            End Using
                            Assert.Equal("gotówka", XDocument.Load(Firma).Root.<RejestryVat>.<VAT>.Single.@FormaPlatnosci)
                        Finally
                            JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("Domyślna forma płatności", "przelew", False)
                        End Try
                    End Sub)
    End Sub

End Class
