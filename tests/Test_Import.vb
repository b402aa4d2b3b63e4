''' <summary>
''' Each test runs Form1 end to end on the shared UI thread and then reloads the company file to
''' check what the import wrote. Every test calls Nowa_Firma first, which points the program at a
''' fresh folder and clears the status window, so one test's results and messages cannot leak into
''' another's. The steps are: build an input file with Plik_XML, Dokument and Kontrahent, pass it to
''' Importuj, then read the saved XML and Status(). A test that expects a dialog must call Odpowiedz
''' before the dialog opens, because the dialog blocks inside the button click.
''' </summary>
Public Class Test_Import

    ''' <summary>
    ''' XmlConvert reads numbers without regard to the current culture, so "6.9" parses the same way
    ''' under a Polish locale that uses a decimal comma.
    ''' </summary>
    Private Shared Function Liczba(ByVal Tekst As String) As Double
        Return Xml.XmlConvert.ToDouble(Tekst)
    End Function

    ''' <summary>Starts Form1, loads the file and clicks "Rozpocznij import"; the window is then closed.</summary>
    Private Shared Sub Importuj(ByVal Plik As String, Optional ByVal Ustaw As Action(Of JK_ImportVAT_WFMAG.Form1) = Nothing)
        Using f As New JK_ImportVAT_WFMAG.Form1
            f.Show()
            ' Ustaw runs after Show and before the file is loaded, so a chosen company or
            ' contractor option is already set when the import click reads it.
            If Ustaw IsNot Nothing Then Ustaw(f)
            Wczytaj(f, Plik)
            ' PerformClick raises Click synchronously, so the import has finished when the test
            ' reads the file. The Using then disposes the form, so a second Importuj starts with a
            ' new Form1.
            f.Button_Zapisz.PerformClick()
        End Using
    End Sub

    <Fact>
    Public Sub Import_F_FV_paragonow_i_M()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        ' Five documents: an F invoice, an H invoice, two H receipts of type PA
                        ' for contractor 2, and an M document. Both receipts share a contractor, a
                        ' date and a payment form.
                        Importuj(Plik_XML({Dokument("F", "F/1", 1, "100.00", "123.00", Forma:="gotówka"),
                                           Dokument("H", "FV/7", 1, "200.00", "246.00", Forma:="przelew"),
                                           Dokument("H", "PA/1", 2, "10.00", "12.30", Typ:="PA", Forma:="gotówka"),
                                           Dokument("H", "PA/2", 2, "20.00", "24.60", Typ:="PA", Forma:="gotówka"),
                                           Dokument("M", "WZ/1", 1, "40.00", "49.20")},
                                          {Kontrahent(1, "123-456-32-18", "Alfa"), Kontrahent(2, "", "Beta")}))

                        Dim Dane = XDocument.Load(Firma).Root
                        ' The Akronim is the NIP with its dashes removed: "123-456-32-18" becomes
                        ' "1234563218".
                        Dim Alfa = Dane.<Kontrahenci>.<Kontrahent>.Single(Function(k) k.@Akronim = "1234563218")
                        ' The saved name is the full company name, not the short "Alfa" passed to
                        ' Kontrahent.
                        Assert.Equal({"1234563218", "Alfa Sp. z o.o.", "Prosta 1", "00-950", "Warszawa"}, {Alfa.@NipE, Alfa.@Nazwa1, Alfa.@Ulica, Alfa.@KodPocztowyZKreska, Alfa.@Miasto})

                        Dim VAT = Dane.<RejestryVat>.<VAT>.ToList
                        Assert.Equal({"F/1", "FV/7", "PA/1"}, VAT.Select(Function(v) v.@Dokument))
                        ' Every record shares the register and dates, and the issue date is one
                        ' day after the entry and sale dates.
                        Assert.All(VAT, Sub(v) Assert.Equal({"Sprzedaż", "2024-03-15T00:00:00", "2024-03-15T00:00:00", "2024-03-16T00:00:00"}, {v.@Rejestr, v.@DataZap, v.@DataOpe, v.@DataWys}))
                        ' Contractor 2 has an empty NIP, so its receipt is booked under
                        ' !NIEOKREŚLONY!. The next two lines check that the real name is still
                        ' kept and that NipE stays empty.
                        Assert.Equal({"1234563218", "1234563218", "!NIEOKREŚLONY!"}, VAT.Select(Function(v) v.<Podmiot>.@Akronim))
                        Assert.Equal("Beta Sp. z o.o.", VAT(2).<Podmiot>.@Nazwa1)
                        Assert.Equal({"1234563218", "1234563218", ""}, VAT.Select(Function(v) v.@NipE))
                        Assert.Equal({"gotówka", "przelew", "gotówka"}, VAT.Select(Function(v) v.@FormaPlatnosci))
                        ' The due date depends on the payment form: the cash ones fall on the
                        ' issue date, and the transfer one falls on 2024-03-30.
                        Assert.Equal({"2024-03-16T00:00:00", "2024-03-30T00:00:00", "2024-03-16T00:00:00"}, VAT.Select(Function(v) v.@Termin))
                        ' Only PA/1 appears because the two receipts merge into one record. Its
                        ' net is 10 + 20 = 30.
                        Assert.Equal({100, 200, 30}, VAT.Select(Function(v) Liczba(v.<Element>.Single.@Netto)))
                        ' The VAT amount is gross minus net. For the merged receipts that is 12.30
                        ' + 24.60 − 30 = 6.90. Rounding removes floating-point noise from the
                        ' subtraction.
                        Assert.Equal({23, 46, 6.9}, VAT.Select(Function(v) Math.Round(Liczba(v.<Element>.Single.@VAT), 2)))
                        Assert.All(VAT, Sub(v) Assert.Equal("23", v.<Element>.Single.@Stawka))

                        Dim M = Dane.<EwidencjeDodatkowe>.<EwidencjaDodatkowa>.Single
                        Assert.Equal({"WZ/1", "PRZYCHODY", "101", "1", "MAG", "!NIEOKREŚLONY!"}, {M.@NumerObcy, M.@Rejestr, M.@Typ, M.@Lp, M.@MagazynZrodlowy, M.<Podmiot>.@Akronim})
                        Assert.Equal(40, Liczba(M.@KwotaRazem))

                        ' The VAT step logs the cleaned NIP, while the additional register step
                        ' logs the NIP exactly as it appears in the file.
                        Assert.Contains("(1 z 1) Generuję zapisy vat dla kontrahenta: 1234563218", Status())
                        Assert.Contains("Dodano kontrahenta: Alfa Sp. z o.o. , NIP: 1234563218", Status())
                        Assert.Contains("(1 z 1) Generuję zapisy E.D. dla kontrahenta: 123-456-32-18", Status())
                    End Sub)
    End Sub

    <Fact>
    Public Sub Import_do_wybranej_firmy()
        Na_Watku_UI(Sub()
                        Dim Pierwsza = Nowa_Firma()
                        ' The second company is saved in the same folder that OPTIMA_FIRMY points
                        ' to. It is created before Form1 starts so that the combo box lists it.
                        Dim Druga = IO.Path.Combine(IO.Path.GetDirectoryName(Pierwsza), "Firma_Druga.xml")
                        Dim Dane = XDocument.Load(Pierwsza)
                        Dane.Root.@Nazwa = "Firma Druga"
                        Dane.Root.@Baza = "CDN_Firma_Druga"
                        Dane.Save(Druga)

                        ' Picking the item "Nazwa;Baza" sends the import to that company, so the
                        ' first company file must stay without VAT records.
                        Importuj(Plik_XML({Dokument("F", "F/1", 1, "100.00", "123.00", Forma:="gotówka")}, {Kontrahent(1, "", "Alfa")}),
                                 Sub(f) f.ComboBox_Bazy_Wielofirmowosc.SelectedItem = "Firma Druga;CDN_Firma_Druga")

                        Assert.Empty(XDocument.Load(Pierwsza).Root.<RejestryVat>.<VAT>)
                        Assert.Equal("F/1", XDocument.Load(Druga).Root.<RejestryVat>.<VAT>.Single.@Dokument)
                    End Sub)
    End Sub

    <Fact>
    Public Sub Kontrahenci_po_NIP_GLN_kodzie_i_zalozeni()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        ' The five contractors cover a dashed Polish NIP, a NIP with a country
                        ' prefix, a GLN, a code starting with "_", and a NIP the program rejects.
                        Dim Kontrahenci = {Kontrahent(1, "526-000-12-46", "Polski"), Kontrahent(2, "DE 123456789", "Niemiecki"),
                                           Kontrahent(3, "AB1", "Z GLN"), Kontrahent(4, "_KOD7", "Z kodem"), Kontrahent(5, "1234567890", "Zły NIP")}
                        ' Each series gives one F document per contractor ID, from 1 to 5. Using a
                        ' different series on the second run keeps those documents from being
                        ' refused as duplicates.
                        Dim Dokumenty = Function(Seria As String) Enumerable.Range(1, 5).Select(Function(i) Dokument("F", Seria & i, i, "10.00", "12.30", Forma:="gotówka")).ToList

                        Importuj(Plik_XML(Dokumenty("A/"), Kontrahenci))
                        Dim Po_Pierwszym = XDocument.Load(Firma).Root.<Kontrahenci>.<Kontrahent>.ToList
                        ' The sample company already holds !NIEOKREŚLONY! first, and the first
                        ' four new contractors follow it in order.
                        Assert.Equal({"!NIEOKREŚLONY!", "5260001246", "123456789", "AB1", "KOD7"}, Po_Pierwszym.Take(5).Select(Function(k) k.@Akronim))
                        Dim Niemiecki = Po_Pierwszym(2)
                        ' The "DE " prefix moves into NIPKraj, leaving only the digits in NipE.
                        Assert.Equal({"DE", "123456789", "3"}, {Niemiecki.@NIPKraj, Niemiecki.@NipE, Niemiecki.@Export})
                        Assert.Equal({"AB1", "1"}, {Po_Pierwszym(3).@GLN, Po_Pierwszym(3).@Export})
                        ' The leading "_" is dropped from the Akronim, and the contractor is
                        ' marked Finalny.
                        Assert.Equal("1", Po_Pierwszym(4).@Finalny)
                        ' The rejected NIP leaves NipE empty. It gets a numeric Akronim, which the
                        ' status window announces and which the contractor's VAT record then uses.
                        Assert.Equal({"", "Zły NIP Sp. z o.o."}, {Po_Pierwszym(5).@NipE, Po_Pierwszym(5).@Nazwa1})
                        Assert.Matches("^\d+$", Po_Pierwszym(5).@Akronim)
                        Assert.Contains("Akronimem kontrahenta będzie: " & Po_Pierwszym(5).@Akronim, Status())
                        Assert.Equal(Po_Pierwszym(5).@Akronim, XDocument.Load(Firma).Root.<RejestryVat>.<VAT>.Last.<Podmiot>.@Akronim)

                        ' A second import finds the others again; the one with the wrong NIP gets a new code.
                        Importuj(Plik_XML(Dokumenty("B/"), Kontrahenci))
                        Dim Dane = XDocument.Load(Firma).Root
                        ' Exactly one contractor is added: the first four are found again, and the
                        ' one with the rejected NIP gets another new numeric Akronim.
                        Assert.Equal(Po_Pierwszym.Count + 1, Dane.<Kontrahenci>.<Kontrahent>.Count)
                        Assert.Equal({"5260001246", "123456789", "AB1", "KOD7"}, Dane.<RejestryVat>.<VAT>.Where(Function(v) v.@Dokument.StartsWith("B/")).Take(4).Select(Function(v) v.<Podmiot>.@Akronim))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Brakujacy_kontrahent_jako_nieokreslony()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        Importuj(Plik_XML({Dokument("F", "F/1", 1, "10.00", "12.30", Forma:="gotówka")}, {Kontrahent(1, "526-000-12-46", "Gamma")}),
                                 Sub(f) f.RadioButton_Nieokreslony.Checked = True)

                        Dim Dane = XDocument.Load(Firma).Root
                        Assert.Single(Dane.<Kontrahenci>.<Kontrahent>)
                        Dim Podmiot = Dane.<RejestryVat>.<VAT>.Single.<Podmiot>.Single
                        ' The record still carries the contractor's name, cleaned NIP and street
                        ' under the !NIEOKREŚLONY! Akronim.
                        Assert.Equal({"!NIEOKREŚLONY!", "Gamma Sp. z o.o.", "5260001246", "Prosta 1"}, {Podmiot.@Akronim, Podmiot.@Nazwa1, Podmiot.@NipE, Podmiot.@Ulica})
                    End Sub)
    End Sub

    <Fact>
    Public Sub Domyslna_forma_limit_DEMO_magazyn_i_duplikaty()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        ' There are eleven F documents with no payment form, and one M document
                        ' with an unknown warehouse and Strona "Z".
                        Dim Plik = Plik_XML(Enumerable.Range(1, 11).Select(Function(i) Dokument("F", "F/" & i, 1, "10.00", "12.30")).
                                            Append(Dokument("M", "PZ/1", 1, "40.00", "49.20", Magazyn:="XYZ", Strona:="Z")),
                                            {Kontrahent(1, "526-000-12-46", "Alfa")})
                        Importuj(Plik)

                        Dim Dane = XDocument.Load(Firma).Root
                        ' Only ten of the eleven F documents are written, because of the DEMO
                        ' limit.
                        Assert.Equal(10, Dane.<RejestryVat>.<VAT>.Count)
                        ' Documents without a form in the file get the default option, which is
                        ' "przelew".
                        Assert.All(Dane.<RejestryVat>.<VAT>, Sub(v) Assert.Equal("przelew", v.@FormaPlatnosci))
                        Assert.Contains("Wersja DEMO przenosi max 10 dokumentów!", Status())
                        Assert.Contains("Błąd odszukania magazynu: XYZ", Status())
                        Dim M = Dane.<EwidencjeDodatkowe>.<EwidencjaDodatkowa>.Single
                        ' The unknown warehouse is logged and left empty, but the record is still
                        ' written. Strona "Z" sends it to KOSZTY instead of PRZYCHODY.
                        Assert.Equal({"PZ/1", "KOSZTY", ""}, {M.@NumerObcy, M.@Rejestr, M.@MagazynZrodlowy})

                        ' The same file again: every VAT record is refused as a duplicate.
                        Importuj(Plik)
                        Assert.Equal(10, XDocument.Load(Firma).Root.<RejestryVat>.<VAT>.Count)
                        ' The count stays at 10, and the message names F/10, the last document
                        ' already saved.
                        Assert.Contains("duplikacja z dokumentem(ami): F/10", Status())
                    End Sub)
    End Sub

    <Fact>
    Public Sub Blad_dokumentu_nie_zatrzymuje_kroku()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        ' The only contractor has its NAZWA element removed, and WZ/2 loses its
                        ' positions.
                        Dim Bez_Nazwy = Kontrahent(1, "526-000-12-46", "")
                        Bez_Nazwy.<NAZWA>.Remove()
                        Dim Bez_Pozycji = Dokument("M", "WZ/2", 1, "40.00", "49.20")
                        Bez_Pozycji.<POZYCJE_DOKUMENTU>.Remove()
                        Importuj(Plik_XML({Dokument("F", "F/1", 1, "10.00", "12.30", Forma:="gotówka"), Dokument("F", "F/2", 1, "20.00", "24.60", Forma:="gotówka"),
                                           Dokument("M", "WZ/1", 1, "40.00", "49.20"), Bez_Pozycji, Dokument("M", "WZ/3", 1, "30.00", "36.90")}, {Bez_Nazwy}))

                        Dim Dane = XDocument.Load(Firma).Root
                        ' Both F records are still written even though a VAT error is logged.
                        Assert.Equal({"F/1", "F/2"}, Dane.<RejestryVat>.<VAT>.Select(Function(v) v.@Dokument))
                        Assert.Contains("Błąd generowania zapisu VAT!", Status())
                        ' WZ/2 is skipped, while WZ/1 and WZ/3 on either side of it are still
                        ' written.
                        Assert.Equal({"WZ/1", "WZ/3"}, Dane.<EwidencjeDodatkowe>.<EwidencjaDodatkowa>.Select(Function(e) e.@NumerObcy))
                    End Sub)
    End Sub

    <Fact>
    Public Sub Brak_firmy_blad_logowania()
        Na_Watku_UI(Sub()
                        ' Nowa_Firma is still called so the status window starts empty. The line
                        ' after the empty folder is created then overrides the folder it set.
                        Nowa_Firma()
                        Dim Pusty = IO.Path.Combine(IO.Path.GetTempPath, "firmy_" & Guid.NewGuid.ToString("N"))
                        IO.Directory.CreateDirectory(Pusty)
                        Environment.SetEnvironmentVariable("OPTIMA_FIRMY", Pusty)
                        Dim Komunikat As String = Nothing
                        Odpowiedz("Błąd logowania do Optimy", Sub(k)
                                                                  ' The dialog has exactly one label. Pressing its
                                                                  ' accept button closes it; otherwise the guard in
                                                                  ' Na_Watku_UI would close it after 10 seconds and
                                                                  ' fail the test.
                                                                  Komunikat = k.Controls.OfType(Of Label).Single.Text
                                                                  CType(k.AcceptButton, Button).PerformClick()
                                                              End Sub)
                        Importuj(Plik_XML({Dokument("F", "F/1", 1, "10.00", "12.30")}, {Kontrahent(1, "", "Alfa")}))

                        Assert.Equal("Nie wybrano firmy.", Komunikat)
                        ' Nothing is logged when the login fails.
                        Assert.Equal("", Status())
                    End Sub)
    End Sub

End Class
