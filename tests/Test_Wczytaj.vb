Imports JK_ImportVAT_WFMAG.Module_Dokumenty

Public Class Test_Wczytaj

    ''' <summary>
    ''' The file holds seven documents, including three PA receipts that differ in payment form and
    ''' a PA carrying Podstawa "FN/12".
    ''' </summary>
    Private Shared Function Plik_Wszystkich_Rodzajow() As String
        Return Plik_XML({Dokument("F", "F/1", 1, "100.00", "123.00"),
                         Dokument("M", "MM/1", 1, "40.00", "49.20"),
                         Dokument("H", "FV/1", 1, "200.00", "246.00"),
                         Dokument("H", "PA/1", 1, "10.00", "12.30", Typ:="PA", Forma:="gotówka"),
                         Dokument("H", "PA/2", 1, "123.45", "151.84", Typ:="PA", Forma:="gotówka"),
                         Dokument("H", "PA/3", 1, "5.00", "6.15", Typ:="PA", Forma:="przelew"),
                         Dokument("H", "KFV/1", 1, "7.00", "8.61", Typ:="PA", Podstawa:="FN/12")},
                        {Kontrahent(1, "123-456-32-18", "Alfa")})
    End Function

    <Fact>
    Public Sub Plik_wczytany_do_list_dokumentow()
        Na_Watku_UI(Sub()
                        Nowa_Firma()
                        Using f As New JK_ImportVAT_WFMAG.Form1
                            f.Show()
                            Wczytaj(f, Plik_Wszystkich_Rodzajow())

                            ' The button counts all seven documents in the file, before any
                            ' receipts are merged.
                            Assert.Equal("Rozpocznij import, liczba dokumentow: 7", f.Button_Zapisz.Text)
                            Assert.True(f.Button_Zapisz.Enabled)
                            Assert.Equal({"F/1"}, JK_Dokumenty_F.Dokumenty.Select(Function(d) d.Naglowek.NumerObcy))
                            Assert.Equal({"MM/1"}, JK_Dokumenty_M.Dokumenty.Select(Function(d) d.Naglowek.NumerObcy))
                            Assert.Equal({"FV/1"}, JK_Dokumenty_H.Dokumenty.Select(Function(d) d.Naglowek.NumerObcy))
                            ' PA/2 has the same payment form as PA/1 and merges into it. PA/3 has
                            ' a different form and stays separate. KFV/1 is in neither this list
                            ' nor the H list.
                            Assert.Equal({"PA/1", "PA/3"}, JK_Dokumenty_H_PR.Dokumenty.Select(Function(d) d.Naglowek.NumerObcy))
                            Assert.Equal("Alfa", JK_Kontrahenci.OddajKontrahenta_ID(1).NAZWA)
                            ' All the documents yield one single product.
                            Assert.Equal("Towar", JK_Towary.Towary.Single.NAZWA_ARTYKULU)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub Laczenie_paragonow_daty_i_kwoty()
        Na_Watku_UI(Sub()
                        Nowa_Firma()
                        Using f As New JK_ImportVAT_WFMAG.Form1
                            f.Show()
                            ' Two receipts on the 15th and one on the 16th show that only receipts
                            ' with the same date merge.
                            Wczytaj(f, Plik_XML({Dokument("H", "PA/1", 1, "10.00", "12.30", Typ:="PA", Forma:="gotówka", Data:=#3/15/2024#),
                                                 Dokument("H", "PA/2", 1, "123.45", "151.84", Typ:="PA", Forma:="gotówka", Data:=#3/15/2024#),
                                                 Dokument("H", "PA/3", 1, "1.00", "1.23", Typ:="PA", Forma:="gotówka", Data:=#3/16/2024#),
                                                 Dokument("F", "F/1", 1, "1.00", "1.23", Data:=#1/1/1801#)},
                                                {Kontrahent(1, "", "Alfa")}))

                            Dim PA = JK_Dokumenty_H_PR.Dokumenty
                            Assert.Equal(2, PA.Length)
                            ' The merged net is 10.00 + 123.45 = 133.45, and the gross is 12.30 +
                            ' 151.84 = 164.14. The third argument compares the doubles to six
                            ' decimal places.
                            Assert.Equal(133.45, PA(0).Naglowek.RazemNetto, 6)
                            Assert.Equal(164.14, PA(0).Naglowek.RazemBrutto, 6)
                            Assert.Equal(#3/15/2024#, PA(0).Naglowek.DataSprzedazy)
                            ' The merged receipt's issue date is one day after its sale date.
                            Assert.Equal(#3/16/2024#, PA(0).Naglowek.DataWystawienia)
                            Assert.Equal(1.0, PA(1).Naglowek.RazemNetto, 6)
                            ' A sale date as early as 1801 is kept as read, not replaced.
                            Assert.Equal(#1/1/1801#, JK_Dokumenty_F.Dokumenty(0).Naglowek.DataSprzedazy)
                        End Using
                    End Sub)
    End Sub

    <Fact>
    Public Sub Zly_plik_komunikat_i_import_wylaczony()
        Na_Watku_UI(Sub()
                        Nowa_Firma()
                        Dim Plik = IO.Path.Combine(IO.Path.GetTempPath, Guid.NewGuid.ToString("N") & ".xml")
                        ' The XML is cut off after two opening tags, so loading it fails.
                        IO.File.WriteAllText(Plik, "<MAGIK_EKSPORT><DOKUMENTY>")
                        Dim Komunikat As String = Nothing
                        Using f As New JK_ImportVAT_WFMAG.Form1
                            f.Show()
                            ' This must be registered before Wczytaj, because the error dialog
                            ' blocks inside it.
                            Odpowiedz("Błąd odczytu pliku XML", Sub(k)
                                                                    Komunikat = k.Controls.OfType(Of Label).Single.Text
                                                                    CType(k.AcceptButton, Button).PerformClick()
                                                                End Sub)
                            Wczytaj(f, Plik)

                            Assert.NotEmpty(Komunikat)
                            Assert.False(f.Button_Zapisz.Enabled)
                            ' After a failed load, the button is disabled and its text loses the
                            ' document count.
                            Assert.Equal("Rozpocznij import", f.Button_Zapisz.Text)
                        End Using
                    End Sub)
    End Sub

End Class
