' Reads an XML export into shared in-memory lists of documents, customers and items, then writes
' those documents into the accounting database through CDN session objects. Wczytaj_PLIK sorts
' each document by kind into the F, H, H_PR and M lists. Zapisz_PLIK logs in and passes F, H and
' H_PR to Dodaj_Vat, Dodaj_Vat2 and Dodaj_Vat_PA as sales VAT entries, and M to Dodaj_Koszty as
' additional income or cost records. The VAT methods match each customer by its NIP text and fall
' back to Dodaj_KNT or Uzyj_KNT_Nieokreslony. A file must load without error before the import
' button is enabled.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports JK_Bibliotekax_4.JK_Module_Optima



''' <summary>
''' Keeps the import state between the load and import buttons. The parsed lists (JK_Dokumenty and
''' its F, H, H_PR and M variants, plus the customer and item lists) are shared by Wczytaj_PLIK and
''' the import methods rather than passed as arguments. Every method runs on the UI thread and calls
''' DoEvents inside long loops so labels can repaint.
''' </summary>
Public Class Form1
    Public GenerujDokumenty_BLAD As Boolean = False
    ''' <summary>
    ''' Progress window centred on the form while Wczytaj_PLIK reads a file. Its label is rewritten
    ''' with each document number, customer name and item name, so the user can see how far parsing
    ''' has got.
    ''' </summary>
    Public JK_Progres As New JK_Bibliotekax_4.JK_Progress

    ''' <summary>
    ''' Late-bound contractors collection that Dodaj_KNT creates from sesja_KNT and calls addNew on.
    ''' It is typed Object, so its members are resolved at run time.
    ''' </summary>
    Private Podmioty As Object

    ''' <summary>
    ''' Starts True and is overwritten from _Czy_Wersja_Demo in Form1_Load and again after each
    ''' document in every import loop. While it is True, each loop stops after 10 documents.
    ''' </summary>
    Public demo As Boolean = True
    Public _load As Boolean = True



    ''' <summary>
    ''' Session used only for customer work. Dodaj_KNT and Uzyj_KNT_Nieokreslony each replace it
    ''' with a new session, so a customer object they return belongs to the latest sesja_KNT and not
    ''' to the session of the VAT entry it is attached to.
    ''' </summary>
    Private sesja_KNT As CDNBase.AdoSession

    ''' <summary>
    ''' Runs before the form is shown. It registers two extra parameters with their defaults, turns
    ''' on cooperation and version checking, and then opens the connection for the same "KB;KP"
    ''' module list.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        ' The default "KB;KP" matches the module list passed to Ustal_Connection here and to
        ' JK_CDN_Logowanie_OPT in Zapisz_PLIK.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Wymagane moduły Optimy <KB;KB+;HA;HA+;KP;KH;KH+>", "KB;KP", "", Nothing, Nothing)
        ' The default payment form "przelew" is the value that Dodaj_Vat and Dodaj_Vat2 read back
        ' under this name for documents that carry no FormaPlat.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew("Domyślna forma płatności", "przelew", "", Nothing, Nothing)

        JK_Dodaj_Handler_MouseEnter_Leave(Me)

        Module_JK_Tabele._Wspolpraca_Z_Optima = True
        Module_JK_Tabele._Sprawdzac_Wersje = True
        Ustal_Connection(Me, "KB;KP", True)
        ' Me.Tag is read right after Ustal_Connection. A False value ends the whole process with
        ' End, so the form is never shown.
        If Me.Tag = False Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Finishes start-up. It refreshes the demo flag, passes a value built from the current time to
    ''' Rejestr_Zapisz under "Parametry2", puts the licence text and assembly version into the
    ''' title, and runs the multi-company setup for this form before clearing the status label.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SS_Dolny.Visible = True
        SS_Gorny.Visible = True

        demo = _Czy_Wersja_Demo
        JK_Rejestry.Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        Me.Text = "Import VAT z WFmag XML [" & _Licencja_Wersja & " ver." & My.Application.Info.Version.ToString & "]"

        JK_Wielofirmowosc_Module.JK_OPT_Wielofirmowosc(Me, False)
        ' DoEvents lets the form repaint after the multi-company setup, before the status label is
        ' shown.
        My.Application.DoEvents()

        _load = False
        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
    ''' <summary>
    ''' Returns a customer for the imported customer id_KNT. The VAT methods call it when their
    ''' customer lookup throws. If the 'undetermined' radio button is checked, it goes straight to
    ''' Uzyj_KNT_Nieokreslony. Otherwise it adds a record in a fresh sesja_KNT and classifies the
    ''' cleaned NIP text to set the code, GLN, export flag and NipE. It then copies the name and
    ''' address, saves, and reads the record back by its code. Any exception on that path falls back
    ''' to the undetermined customer.
    ''' </summary>
    Public Function Dodaj_KNT(ByVal id_KNT As Integer) As CDNHeal.Kontrahent
        Dim rKontrahent_KNT As CDNHeal.Kontrahent = Nothing

        If RadioButton_Nieokreslony.Checked Then
            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

            rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, id_KNT)
        Else
            'blok dodawania kontrahenta:
            Dim _NumerNIP = (JK_Kontrahenci.OddajKontrahenta_ID2NIP(id_KNT) & "").Replace(" ", "").Replace("-", "").Trim()

            sesja_KNT = JK_OPT_Login.CreateSession
            Try
                Podmioty = sesja_KNT.CreateObject("CDN.Kontrahenci")

                rKontrahent_KNT = Podmioty.addNew

                ' Two-letter prefixes checked against the start of the cleaned NIP. "PL" is in the
                ' list, so a Polish number written with its prefix also takes the Export = 3 path.
                Dim Prefiksy_VAT_UE As String() =
                    New String() {"AT", "BE", "CY", "CZ", "DK", "EE", "FI", "FR", "EL", "ES", "NL", "IE", "LT", "LU", "LV", "MT", "DE", "PL", "PT", "SK", "SI", "SE", "HU", "GB", "IT"}

                ' The four cases match the lookups in the VAT methods. A leading "_" marks a code,
                ' one to four characters a GLN value, five or more a tax number, and empty text no
                ' number at all.
                If Mid(_NumerNIP, 1, 1) <> "_" Then
                    ' Short values are stored as both the code and the GLN, which is the field the
                    ' VAT methods query for values under five characters. For example, "A12" gives
                    ' Akronim and GLN "A12" with Export = 1.
                    If _NumerNIP.Length > 0 And _NumerNIP.Length < 5 Then
                        rKontrahent_KNT.Export = 1
                        rKontrahent_KNT.Akronim = _NumerNIP
                        rKontrahent_KNT.GLN = _NumerNIP
                        rKontrahent_KNT.Finalny = 0
                    Else
                        If _NumerNIP <> "" Then
                            rKontrahent_KNT.Finalny = 0
                            ' Example: "DE123456789" matches "DE". Export becomes 3, the country
                            ' part becomes "DE", and the stored number and code become
                            ' "123456789".
                            If Array.IndexOf(Prefiksy_VAT_UE, Mid(_NumerNIP, 1, 2)) >= 0 Then
                                rKontrahent_KNT.Export = 3
                                rKontrahent_KNT.NumerNIP.NIPKraj = Mid(_NumerNIP, 1, 2)
                                _NumerNIP = Mid(_NumerNIP, 3).Trim
                            Else
                                Try
                                    ' CLng serves only as a digits test. Text that does not
                                    ' convert throws, the catch sets Export = 1, and the text is
                                    ' still stored below as the code and NipE.
                                    Dim nip_liczba As Long = CLng(_NumerNIP)
                                    ' When SprawdzNIP returns 0, the code becomes the tick number
                                    ' that the message shows, and the number is blanked before it
                                    ' is stored in NipE.
                                    If rKontrahent_KNT.NumerNIP.SprawdzNIP("", _NumerNIP) = 0 Then
                                        rKontrahent_KNT.Akronim = Now.Ticks
                                        Form_Status_Dodaj_Opis("#PBłędny NIP: " & _NumerNIP & " !|Akronimem kontrahenta będzie: " & rKontrahent_KNT.Akronim, False, "", False, False)
                                        _NumerNIP = ""
                                    End If
                                Catch ex As Exception
                                    rKontrahent_KNT.Export = 1
                                End Try
                            End If

                            ' Akronim is replaced by the number only when one remains. A number
                            ' blanked by the SprawdzNIP check therefore keeps its tick-based code,
                            ' while NipE is stored empty.
                            If _NumerNIP <> "" Then rKontrahent_KNT.Akronim = _NumerNIP
                            rKontrahent_KNT.NipE = _NumerNIP
                        Else
                            ' With no NIP at all, the code is the current tick count as text and
                            ' the customer is marked Finalny = 1.
                            rKontrahent_KNT.Akronim = Now.Ticks
                            rKontrahent_KNT.Finalny = 1
                        End If
                    End If
                Else
                    ' For "_ABC" the code becomes "ABC", which is the same text the VAT methods
                    ' query with Knt_Kod.
                    rKontrahent_KNT.Akronim = Mid(_NumerNIP, 2)
                    rKontrahent_KNT.Finalny = 1
                End If

                ' The full name is cut into three 50-character parts. A 120-character name gives
                ' parts of 50, 50 and 20, and characters past 150 are not stored. NAZWA1 is filled
                ' from NAZWA_PELNA in Wczytaj_PLIK.
                rKontrahent_KNT.Nazwa1 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 1, 50)
                rKontrahent_KNT.Nazwa2 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 51, 50)
                rKontrahent_KNT.Nazwa3 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 101, 50)
                ' OddajKontrahenta_ID is called once per field. The & "" turns a Nothing field
                ' into an empty string before the assignment.
                rKontrahent_KNT.Adres.Dodatkowe = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).ADRES & ""
                rKontrahent_KNT.Adres.Ulica = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).Ulica & ""
                rKontrahent_KNT.Adres.KodPocztowyZKreska = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).KOD_POCZTOWY & ""
                rKontrahent_KNT.Adres.Miasto = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).Miasto & ""

                ' The save comes before the re-read because the Item query below finds the record
                ' by its stored code.
                sesja_KNT.Save()
                Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & " , NIP: " & _NumerNIP, False, "", False, False)

                ' The record is fetched again by its code, with single quotes doubled so that a
                ' code such as AB'C stays a valid filter. The returned object belongs to
                ' sesja_KNT.
                rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & (rKontrahent_KNT.Akronim & "").Replace("'", "''") & "'")

            Catch ex As Exception
                ' Any failure while building, saving or re-reading the customer is logged and
                ' replaced by the undetermined customer, so the calling VAT entry can still go
                ' ahead.
                Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & " , NIP: " & _NumerNIP & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

                rKontrahent_KNT = Uzyj_KNT_Nieokreslony(rKontrahent_KNT, id_KNT)
            End Try

        End If
        Return rKontrahent_KNT
    End Function
    ''' <summary>
    ''' Loads the shared customer with code !NIEOKREŚLONY! in a fresh sesja_KNT and overwrites its
    ''' NipE, names and address with the imported customer's data. The rKontrahent_KNT argument is
    ''' replaced before it is read, so its value has no effect. The NIP is copied only when it is
    ''' all digits and SprawdzNIP does not return 0. Values starting with "_" and empty values leave
    ''' NipE unchanged. No Save is called in this method.
    ''' </summary>
    Private Function Uzyj_KNT_Nieokreslony(ByVal rKontrahent_KNT As CDNHeal.Kontrahent, ByVal id_KNT As Integer) As CDNHeal.Kontrahent

        sesja_KNT = JK_OPT_Login.CreateSession

        rKontrahent_KNT = sesja_KNT.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")

        Dim _NumerNIP = (JK_Kontrahenci.OddajKontrahenta_ID2NIP(id_KNT) & "").Replace(" ", "").Replace("-", "").Trim()
        If _NumerNIP.Trim <> "" Then
            If Mid(_NumerNIP, 1, 1) <> "_" Then
                Try
                    ' CLng throws for any text that is not digits, such as an EU-prefixed number.
                    ' That sends it to the catch, which logs the same skip message as a failed
                    ' SprawdzNIP check.
                    Dim nip_liczba As Long = CLng(_NumerNIP)
                    If rKontrahent_KNT.NumerNIP.SprawdzNIP("", _NumerNIP) = 0 Then
                        Form_Status_Dodaj_Opis("#PBłędny NIP: " & _NumerNIP & " !||Pomijam NIP w dokumencie!", False, "", False, False)
                    Else
                        rKontrahent_KNT.NipE = _NumerNIP
                    End If
                Catch ex As Exception
                    Form_Status_Dodaj_Opis("#PBłędny NIP: " & _NumerNIP & " !||Pomijam NIP w dokumencie!", False, "", False, False)
                End Try
            End If
        End If

        ' Uses the same 50-character split as Dodaj_KNT. The object handed back therefore carries
        ' the imported customer's name and address rather than the stored ones.
        rKontrahent_KNT.Nazwa1 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 1, 50)
        rKontrahent_KNT.Nazwa2 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 51, 50)
        rKontrahent_KNT.Nazwa3 = Mid(JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).NAZWA1 & "", 101, 50)
        rKontrahent_KNT.Adres.Dodatkowe = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).ADRES & ""
        rKontrahent_KNT.Adres.Ulica = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).Ulica & ""
        rKontrahent_KNT.Adres.KodPocztowyZKreska = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).KOD_POCZTOWY & ""
        rKontrahent_KNT.Adres.Miasto = JK_Kontrahenci.OddajKontrahenta_ID(id_KNT).Miasto & ""
        Return rKontrahent_KNT
    End Function

    ''' <summary>
    ''' Writes one sales VAT entry for each document in JK_Dokumenty_H_PR, which holds the "H"
    ''' documents whose type is not "FV". It follows the same steps as Dodaj_Vat2, except that the
    ''' payment form is looked up only by the document's own FormaPlat, with no default from the
    ''' settings.
    ''' </summary>
    Public Sub Dodaj_Vat_PA()
        Dim licznik As Integer = 0

        ' An empty list skips the loop, and the method only resets the status label.
        If JK_Dokumenty_H_PR.Dokumenty.Length > 0 Then
            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & JK_Dokumenty_H_PR.Dokumenty.Length, False, "", False, False)
            If demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            Dim i As Integer
            For i = 0 To JK_Dokumenty_H_PR.Dokumenty.Length - 1
                ' The counter rises before the work is done, so failed documents count toward the
                ' demo limit and the "(n z total)" progress text.
                licznik = licznik + 1

                Dim NumerNIP As String = (JK_Kontrahenci.OddajKontrahenta_ID2NIP(JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.KntID) & "").Replace(" ", "").Replace("-", "").Trim()

                Form_Status_Dodaj_Opis("(" & licznik & " z " & JK_Dokumenty_H_PR.Dokumenty.Length & ") Generuję zapisy vat dla kontrahenta: " & NumerNIP & vbNewLine & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.NumerObcy.Trim, False, "", False, False)
                TSL_Status.Text = "(" & licznik & " z " & JK_Dokumenty_H_PR.Dokumenty.Length & ") Generuję zapisy dla: " & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.NumerObcy.Trim
                ' DoEvents lets the status label and log repaint before the slower session work
                ' starts.
                My.Application.DoEvents()
                Try
                    ' Each document gets a new session. A document that fails or is rejected as a
                    ' duplicate stays in a session that is never saved, so it is not carried into
                    ' the next document's Save.
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    Dim v As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                    Dim VElement As CDNRVAT.VATElement

                    ' KRef starts as a new Kontrahent only so that the variable is set; every
                    ' branch below replaces it.
                    Dim KRef As New CDNHeal.Kontrahent
                    Try
                        ' The lookup order matches how Dodaj_KNT stores customers. An empty NIP
                        ' goes to the undetermined customer, a leading "_" to Knt_Kod, one to four
                        ' characters to Knt_GLN, and longer text to Knt_Nip. For example,
                        ' "1234567890" queries Knt_Nip = '1234567890'.
                        If NumerNIP <> "" Then
                            If Mid(NumerNIP, 1, 1) <> "_" Then
                                If NumerNIP.Length > 0 And NumerNIP.Length < 5 Then
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_GLN='" & NumerNIP.Replace("'", "''") & "'")
                                Else
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip = '" & NumerNIP.Replace("'", "''") & "'")
                                End If
                            Else
                                ' For a value starting with "_", the lookup uses the code after
                                ' the "_", the Akronim that Dodaj_KNT gives such a customer.
                                KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Mid(NumerNIP, 2).Trim.Replace("'", "''") & "'")
                            End If
                        Else
                            KRef = Uzyj_KNT_Nieokreslony(KRef, JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.KntID)
                        End If
                    Catch ex As Exception
                        ' Any exception from the lookup leads to Dodaj_KNT, which creates the
                        ' customer or falls back to the undetermined one. An exception from
                        ' Dodaj_KNT itself reaches the outer catch, and this document is skipped.
                        KRef = Dodaj_KNT(JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.KntID)
                    End Try

                    v.Podmiot = KRef
                    ' NipE is copied only when it is longer than five characters, so a blank value
                    ' or a short GLN-style value is not written to the entry.
                    If KRef.NipE.Length > 5 Then v.NipE = KRef.NipE

                    ' Every entry gets the same settings: JPK_FA = 1, Typ = 2 and the register
                    ' named "Sprzedaż". The document number is the trimmed NumerObcy taken from
                    ' the NUMER node.
                    v.JPK_FA = 1
                    v.Dokument = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.NumerObcy.Trim
                    v.Typ = 2
                    v.Rejestr = "Sprzedaż"
                    Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & v.Rejestr, False, "", False, False)

                    ' The entry date and the operation date both take the sale date; only DataWys
                    ' uses the issue date.
                    v.DataZap = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataOpe = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataWys = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.DataWystawienia

                    ' The payment form is found by name, with quotes doubled. A FormaPlat of
                    ' Nothing becomes an empty name through the & "".
                    v.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & (JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.FormaPlat & "").Replace("'", "''") & "'")
                    v.PrzeliczPoZmianieWaluty("FormaPlatnosci")

                    ' Correction data is optional. An exception while setting Korekta or KorektaDo
                    ' is swallowed, and the entry is kept as a normal document.
                    Try
                        If JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.Korekta = 1 Then
                            v.Korekta = 1
                            v.KorektaDo = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.Korekta_DO
                        End If
                    Catch autoex As Exception
                    End Try

                    ' One element carries the document totals at rate 23, with Flaga 2 and
                    ' Odliczenia 1, whatever rates the document's lines have. The VAT amount is
                    ' gross minus net, so net 100 and gross 123 give VAT 23.
                    VElement = v.Elementy.AddNew

                    VElement.Stawka = 23
                    VElement.Flaga = 2
                    VElement.Odliczenia = 1

                    VElement.Netto = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.RazemNetto
                    VElement.VAT = JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.RazemBrutto - JK_Dokumenty_H_PR.Dokumenty(i).Naglowek.RazemNetto

                    ' Only an empty result from SprawdzDuplikatVATEx(0) leads to Save. Any other
                    ' text is shown as the list of clashing documents, and the entry is left
                    ' unsaved.
                    Dim v_dupl As String = v.SprawdzDuplikatVATEx(0)
                    If v_dupl = "" Then
                        JK_OPT_Sesja.Save()
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & v_dupl, False, "", False, False)
                    End If

                Catch ex As Exception
                    ' Both messages are logged when an inner exception exists; otherwise only the
                    ' outer one is logged.
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                    End If
                End Try

                ' The demo flag is read again after each document, and the check comes after the
                ' work. In demo mode at most the first 10 documents are attempted: with 25
                ' documents the loop exits after index 9.
                demo = _Czy_Wersja_Demo
                If licznik >= 10 And demo = True Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                    Exit For
                End If
            Next
            My.Application.DoEvents()
        End If

        ' The status label is cleared on both paths, including when the list was empty.
        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub

    ''' <summary>
    ''' Writes one sales VAT entry for each document in JK_Dokumenty_H, which holds the "H"
    ''' documents of type "FV" whose NR_Podstawy does not start with "FN/". The steps match
    ''' Dodaj_Vat: customer lookup by NIP text with Dodaj_KNT as the fallback, a fixed register and
    ''' rate, totals in one element, a duplicate check before Save, a fresh session per document and
    ''' the demo limit of 10.
    ''' </summary>
    Public Sub Dodaj_Vat2()
        ' The default payment form from the settings, registered in the constructor with
        ' "przelew". It is read once before the loop and used for every document whose FormaPlat
        ' is Nothing.
        Dim _FormaPlatnosci As String = JK_Rejestry.Rejestr_Odczytaj("Domyślna forma płatności", False).ToString.Trim

        Dim licznik As Integer = 0

        If JK_Dokumenty_H.Dokumenty.Length > 0 Then
            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & JK_Dokumenty_H.Dokumenty.Length, False, "", False, False)
            If demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            Dim i As Integer
            For i = 0 To JK_Dokumenty_H.Dokumenty.Length - 1
                licznik = licznik + 1

                ' KntID, taken from ID_KONTRAHENTA, links the document to the customer list read
                ' from KARTOTEKA_KONTRAHENTOW. The lookup happens here, after the whole file has
                ' been parsed, so the order of the sections in the file does not matter.
                Dim NumerNIP As String = (JK_Kontrahenci.OddajKontrahenta_ID2NIP(JK_Dokumenty_H.Dokumenty(i).Naglowek.KntID) & "").Replace(" ", "").Replace("-", "").Trim()

                Form_Status_Dodaj_Opis("(" & licznik & " z " & JK_Dokumenty_H.Dokumenty.Length & ") Generuję zapisy vat dla kontrahenta: " & NumerNIP & vbNewLine & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_H.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_H.Dokumenty(i).Naglowek.NumerObcy.Trim, False, "", False, False)
                TSL_Status.Text = "(" & licznik & " z " & JK_Dokumenty_H.Dokumenty.Length & ") Generuję zapisy dla: " & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_H.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_H.Dokumenty(i).Naglowek.NumerObcy.Trim
                My.Application.DoEvents()
                Try
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    Dim v As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                    Dim VElement As CDNRVAT.VATElement

                    Dim KRef As New CDNHeal.Kontrahent
                    Try
                        If NumerNIP <> "" Then
                            If Mid(NumerNIP, 1, 1) <> "_" Then
                                If NumerNIP.Length > 0 And NumerNIP.Length < 5 Then
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_GLN='" & NumerNIP.Replace("'", "''") & "'")
                                Else
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip = '" & NumerNIP.Replace("'", "''") & "'")
                                End If
                            Else
                                KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Mid(NumerNIP, 2).Trim.Replace("'", "''") & "'")
                            End If
                        Else
                            KRef = Uzyj_KNT_Nieokreslony(KRef, JK_Dokumenty_H.Dokumenty(i).Naglowek.KntID)
                        End If
                    Catch ex As Exception
                        KRef = Dodaj_KNT(JK_Dokumenty_H.Dokumenty(i).Naglowek.KntID)
                    End Try

                    v.Podmiot = KRef
                    If KRef.NipE.Length > 5 Then v.NipE = KRef.NipE

                    v.JPK_FA = 1
                    v.Dokument = JK_Dokumenty_H.Dokumenty(i).Naglowek.NumerObcy.Trim
                    v.Typ = 2
                    v.Rejestr = "Sprzedaż"
                    Form_Status_Dodaj_Opis("#S    Ustawiono rejestr: " & v.Rejestr, False, "", False, False)

                    v.DataZap = JK_Dokumenty_H.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataOpe = JK_Dokumenty_H.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataWys = JK_Dokumenty_H.Dokumenty(i).Naglowek.DataWystawienia

                    ' FormaPlat is assigned only when FORMA_PLATNOSCI has text. An empty or absent
                    ' node can therefore leave it Nothing, and the default from the settings is
                    ' used instead.
                    If IsNothing(JK_Dokumenty_H.Dokumenty(i).Naglowek.FormaPlat) Then
                        v.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & (_FormaPlatnosci & "").Replace("'", "''") & "'")
                    Else
                        v.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & (JK_Dokumenty_H.Dokumenty(i).Naglowek.FormaPlat & "").Replace("'", "''") & "'")
                    End If

                    v.PrzeliczPoZmianieWaluty("FormaPlatnosci")

                    Try
                        If JK_Dokumenty_H.Dokumenty(i).Naglowek.Korekta = 1 Then
                            v.Korekta = 1
                            v.KorektaDo = JK_Dokumenty_H.Dokumenty(i).Naglowek.Korekta_DO
                        End If
                    Catch autoex As Exception
                        ' oo has an empty body, so a failed correction setting is ignored, just as
                        ' in Dodaj_Vat_PA.
                        oo()
                    End Try

                    VElement = v.Elementy.AddNew

                    VElement.Stawka = 23
                    VElement.Flaga = 2
                    VElement.Odliczenia = 1

                    VElement.Netto = JK_Dokumenty_H.Dokumenty(i).Naglowek.RazemNetto
                    VElement.VAT = JK_Dokumenty_H.Dokumenty(i).Naglowek.RazemBrutto - JK_Dokumenty_H.Dokumenty(i).Naglowek.RazemNetto

                    Dim v_dupl As String = v.SprawdzDuplikatVATEx(0)
                    If v_dupl = "" Then
                        ' Save commits this document's session. Customers created by Dodaj_KNT
                        ' were already saved in sesja_KNT.
                        JK_OPT_Sesja.Save()
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & v_dupl, False, "", False, False)
                    End If

                Catch ex As Exception
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                    End If
                End Try

                demo = _Czy_Wersja_Demo
                If licznik >= 10 And demo = True Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                    Exit For
                End If
            Next
            My.Application.DoEvents()
        End If

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
    ''' <summary>
    ''' Writes one sales VAT entry for each "F" document in JK_Dokumenty_F. The procedure is the
    ''' same as Dodaj_Vat2, including the default payment form for documents without FormaPlat,
    ''' except that no "Ustawiono rejestr" message is logged.
    ''' </summary>
    Public Sub Dodaj_Vat()
        Dim _FormaPlatnosci As String = JK_Rejestry.Rejestr_Odczytaj("Domyślna forma płatności", False).ToString.Trim

        Dim licznik As Integer = 0

        If JK_Dokumenty_F.Dokumenty.Length > 0 Then
            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & JK_Dokumenty_F.Dokumenty.Length, False, "", False, False)
            If demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            Dim i As Integer
            For i = 0 To JK_Dokumenty_F.Dokumenty.Length - 1
                licznik = licznik + 1

                Dim NumerNIP As String = (JK_Kontrahenci.OddajKontrahenta_ID2NIP(JK_Dokumenty_F.Dokumenty(i).Naglowek.KntID) & "").Replace(" ", "").Replace("-", "").Trim()

                Form_Status_Dodaj_Opis("(" & licznik & " z " & JK_Dokumenty_F.Dokumenty.Length & ") Generuję zapisy vat dla kontrahenta: " & NumerNIP & vbNewLine & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_F.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_F.Dokumenty(i).Naglowek.NumerObcy.Trim, False, "", False, False)
                TSL_Status.Text = "(" & licznik & " z " & JK_Dokumenty_F.Dokumenty.Length & ") Generuję zapisy dla: " & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_F.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_F.Dokumenty(i).Naglowek.NumerObcy.Trim
                My.Application.DoEvents()
                Try
                    JK_OPT_Sesja = JK_OPT_Login.CreateSession
                    Dim v As CDNRVAT.VAT = JK_OPT_Sesja.CreateObject("CDN.RejestryVat").AddNew

                    Dim VElement As CDNRVAT.VATElement

                    Dim KRef As New CDNHeal.Kontrahent
                    Try
                        If NumerNIP <> "" Then
                            If Mid(NumerNIP, 1, 1) <> "_" Then
                                If NumerNIP.Length > 0 And NumerNIP.Length < 5 Then
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_GLN='" & NumerNIP.Replace("'", "''") & "'")
                                Else
                                    KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Nip = '" & NumerNIP.Replace("'", "''") & "'")
                                End If
                            Else
                                KRef = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='" & Mid(NumerNIP, 2).Trim.Replace("'", "''") & "'")
                            End If
                        Else
                            KRef = Uzyj_KNT_Nieokreslony(KRef, JK_Dokumenty_F.Dokumenty(i).Naglowek.KntID)
                        End If
                    Catch ex As Exception
                        ' With an empty NIP, a failure in Uzyj_KNT_Nieokreslony also ends up here.
                        ' Dodaj_KNT then tries the undetermined customer again when the radio
                        ' button is checked, and otherwise creates a customer with a tick-based
                        ' code.
                        KRef = Dodaj_KNT(JK_Dokumenty_F.Dokumenty(i).Naglowek.KntID)
                    End Try

                    v.Podmiot = KRef
                    If KRef.NipE.Length > 5 Then v.NipE = KRef.NipE

                    v.JPK_FA = 1
                    v.Dokument = JK_Dokumenty_F.Dokumenty(i).Naglowek.NumerObcy.Trim
                    v.Typ = 2
                    v.Rejestr = "Sprzedaż"

                    v.DataZap = JK_Dokumenty_F.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataOpe = JK_Dokumenty_F.Dokumenty(i).Naglowek.DataSprzedazy
                    v.DataWys = JK_Dokumenty_F.Dokumenty(i).Naglowek.DataWystawienia

                    If IsNothing(JK_Dokumenty_F.Dokumenty(i).Naglowek.FormaPlat) Then
                        v.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & (_FormaPlatnosci & "").Replace("'", "''") & "'")
                    Else
                        v.FormaPlatnosci = JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_Nazwa='" & (JK_Dokumenty_F.Dokumenty(i).Naglowek.FormaPlat & "").Replace("'", "''") & "'")
                    End If

                    v.PrzeliczPoZmianieWaluty("FormaPlatnosci")

                    Try
                        If JK_Dokumenty_F.Dokumenty(i).Naglowek.Korekta = 1 Then
                            v.Korekta = 1
                            v.KorektaDo = JK_Dokumenty_F.Dokumenty(i).Naglowek.Korekta_DO
                        End If
                    Catch autoex As Exception
                        oo()
                    End Try

                    ' Each F document becomes one element built from the header totals; the
                    ' position values collected in Pozycje are not used here.
                    VElement = v.Elementy.AddNew

                    VElement.Stawka = 23
                    VElement.Flaga = 2
                    VElement.Odliczenia = 1

                    VElement.Netto = JK_Dokumenty_F.Dokumenty(i).Naglowek.RazemNetto
                    ' RazemNetto and RazemBrutto keep their initial value when the XML value was
                    ' zero, because Wczytaj_PLIK skips zero values.
                    VElement.VAT = JK_Dokumenty_F.Dokumenty(i).Naglowek.RazemBrutto - JK_Dokumenty_F.Dokumenty(i).Naglowek.RazemNetto

                    Dim v_dupl As String = v.SprawdzDuplikatVATEx(0)
                    If v_dupl = "" Then
                        JK_OPT_Sesja.Save()
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! - duplikacja z dokumentem(ami): " & v_dupl, False, "", False, False)
                    End If

                Catch ex As Exception
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                    End If
                End Try

                demo = _Czy_Wersja_Demo
                If licznik >= 10 And demo = True Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                    Exit For
                End If
            Next
            My.Application.DoEvents()
        End If

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
    ''' <summary>
    ''' Lets the user pick an XML file and walks its MAGIK_EKSPORT root, filling documents with
    ''' headers and positions, plus the customer list and the item list. Each document is added to
    ''' JK_Dokumenty and, by its kind, to one of the F, M, H or H_PR lists that the import methods
    ''' read. A parse error anywhere ends the load with a message box and leaves the import button
    ''' disabled; documents read before the error stay in the lists.
    ''' </summary>
    Private Sub Wczytaj_PLIK()
        ' Every list is cleared first, so documents and customers from an earlier file do not
        ' reach the next import.
        JK_Towary = Nothing
        JK_Towar = Nothing
        JK_Kontrahenci = Nothing
        JK_Kontrahent = Nothing
        JK_Dokumenty = Nothing
        JK_Dokumenty_F = Nothing
        JK_Dokumenty_M = Nothing
        JK_Dokumenty_H = Nothing
        JK_Dokumenty_H_PR = Nothing
        JK_Pozycja = Nothing

        Button_Zapisz.Text = "Rozpocznij import"
        ' The import button stays disabled until the file has been parsed without an exception.
        Button_Zapisz.Enabled = False

        OpenFileDialog1.Filter = "Plik XML|*.xml"
        ' The file name is preset to "*.xml". If the dialog is cancelled it keeps that value,
        ' which the check below treats as no file chosen.
        OpenFileDialog1.FileName = "*.xml"
        OpenFileDialog1.ShowDialog()
        Me.Refresh()

        JK_Progres.Label.Text = "Wczytywanie danych..."

        If OpenFileDialog1.FileName <> "*.xml" Then
            Module_JK_Progres.JK_Progres_Pokaz_Center_Form(Me, JK_Progres)
            Try
                Dim _xmlFile As New Xml.XmlDocument
                _xmlFile.Load(OpenFileDialog1.FileName)

                ' Only a top-level element named MAGIK_EKSPORT is read; other top-level nodes,
                ' such as the XML declaration, are passed over.
                For Each _nodeChild As System.Xml.XmlNode In _xmlFile.ChildNodes
                    If _nodeChild.Name = "MAGIK_EKSPORT" Then
                        For Each _nodesubChild As System.Xml.XmlNode In _nodeChild.ChildNodes

                            ' Each section is handled on its own, and documents refer to customers
                            ' only by ID, so the order of sections does not matter while parsing.
                            Select Case _nodesubChild.Name

                                Case "INFO_EKSPORTU"

                                Case "DOKUMENTY"

                                    If _nodeChild.Name = "MAGIK_EKSPORT" Then
                                        For Each _nodeZapas As System.Xml.XmlNode In _nodesubChild.ChildNodes
                                            If _nodeZapas.Name = "DOKUMENT" Then
                                                ' A new _Dokument is created for each DOKUMENT node
                                                ' and filled in place before it is added to the
                                                ' lists.
                                                JK_Dokument = New Module_Dokumenty._Dokument

                                                For Each _subnodeDokument As System.Xml.XmlNode In _nodeZapas.ChildNodes
                                                    Select Case _subnodeDokument.Name
                                                        Case "NAGLOWEK_DOKUMENTU"

                                                            For Each _subnodeNaglowekDokumentu As System.Xml.XmlNode In _subnodeDokument.ChildNodes
                                                                ' Empty header nodes are skipped, so a field whose
                                                                ' node has no text keeps its initial value. For
                                                                ' FormaPlat, this is what lets Dodaj_Vat and
                                                                ' Dodaj_Vat2 apply the default payment form.
                                                                If _subnodeNaglowekDokumentu.InnerText.Trim <> "" Then
                                                                    Select Case _subnodeNaglowekDokumentu.Name

                                                                        Case "RODZAJ_DOKUMENTU"
                                                                            JK_Dokument.Naglowek.Rodzaj_Dokumentu = _subnodeNaglowekDokumentu.InnerText.Trim

                                                                        Case "NUMER"
                                                                            JK_Progres.Label.Text = "Dokument: (" & JK_Dokument.Naglowek.Rodzaj_Dokumentu & ") " & _subnodeNaglowekDokumentu.InnerText.Trim
                                                                            My.Application.DoEvents()
                                                                            JK_Dokument.Naglowek.NumerObcy = _subnodeNaglowekDokumentu.InnerText.Trim
                                                                        ' Cases with no body accept known tags without
                                                                        ' storing anything. Only unknown tags reach Case
                                                                        ' Else, whose oo call does nothing.
                                                                        Case "NR_DOK_ORYG"

                                                                        Case "ID_DOKUMENTU_ORYG"

                                                                        Case "DOK_ZBIOR"

                                                                        Case "ID_KONTRAHENTA"
                                                                            ' CInt throws on text that is not a number, which
                                                                            ' ends the whole load through the outer catch.
                                                                            JK_Dokument.Naglowek.KntID = CInt(_subnodeNaglowekDokumentu.InnerText.Trim)

                                                                        Case "ID_PLATNIKA"
                                                                            JK_Dokument.Naglowek.OdbID = CInt(_subnodeNaglowekDokumentu.InnerText.Trim)

                                                                        Case "ID_OPERATORA"

                                                                        Case "ZAKUP_SPRZEDAZ"
                                                                            ' Stored in upper case, so Dodaj_Koszty can compare
                                                                            ' it with "S" whatever letter case the file uses.
                                                                            JK_Dokument.Naglowek.ZAKUP_SPRZEDAZ = _subnodeNaglowekDokumentu.InnerText.Trim.ToUpper

                                                                        Case "ID_MAGAZYNU"
                                                                            JK_Dokument.Naglowek.MagID = CInt(_subnodeNaglowekDokumentu.InnerText.Trim)

                                                                        Case "SYMBOL_MAGAZYNU"
                                                                            JK_Dokument.Naglowek.Mag_Symbol = _subnodeNaglowekDokumentu.InnerText.Trim

                                                                        Case "ID_ROZRACHUNKU"

                                                                        Case "OBLICZANIE_WG_CEN"
                                                                            ' TypNB is 1 when the text is NETTO in any letter
                                                                            ' case, and 2 for any other text.
                                                                            JK_Dokument.Naglowek.TypNB = IIf(_subnodeNaglowekDokumentu.InnerText.Trim.ToUpper = "NETTO", 1, 2)

                                                                        Case "TYP_DOKUMENTU"
                                                                            JK_Dokument.Naglowek.Typ_Dokumentu = _subnodeNaglowekDokumentu.InnerText.Trim

                                                                        Case "OPIS"
                                                                            JK_Dokument.Naglowek.Uwagi = _subnodeNaglowekDokumentu.InnerText.Trim
                                                                        Case "SYM_WAL"
                                                                            JK_Dokument.Naglowek.Waluta = _subnodeNaglowekDokumentu.InnerText.Trim

                                                                        Case "NR_PODSTAWY"
                                                                            JK_Dokument.Naglowek.NR_Podstawy = _subnodeNaglowekDokumentu.InnerText.Trim

                                                                        Case "ID_KASY"

                                                                        Case "SYMBOL_KASY"

                                                                        Case "ID_RACHUNKU"

                                                                        Case "NUMER_RACHUNKU"

                                                                        Case "TYP_PLATNIKA"
                                                                            oo()

                                                                        Case "CZY_DOKUMENT_KOREKTY"
                                                                            ' The VAT methods mark an entry as a correction only
                                                                            ' when this value equals 1.
                                                                            JK_Dokument.Naglowek.Korekta = CInt(_subnodeNaglowekDokumentu.InnerText.Trim)

                                                                        Case "WYROZNIK"

                                                                        Case "CZY_DOK_MAG_DO_FZAL"

                                                                        Case "CZY_DOK_ZAFAKTUROWANY"

                                                                        Case "NR_DOKH"

                                                                        Case "DATY"
                                                                            ' Each date is a day count: the value minus 4 is
                                                                            ' added to the fixed base date in the code, so a
                                                                            ' value of 10 adds 6 days. Text that does not
                                                                            ' convert makes CDbl throw and ends the load.
                                                                            For Each _subnodeNaglowekDokumentuDaty As System.Xml.XmlNode In _subnodeNaglowekDokumentu.ChildNodes
                                                                                If _subnodeNaglowekDokumentuDaty.InnerText.Trim <> "" Then
                                                                                    Select Case _subnodeNaglowekDokumentuDaty.Name

                                                                                        Case "DATA_WYSTAWIENIA"
                                                                                            JK_Dokument.Naglowek.DataWystawienia = CDate("1801-01-01").AddDays(CDbl(_subnodeNaglowekDokumentuDaty.InnerText.Trim) - 4)

                                                                                        Case "DATA_SPRZEDAZY"
                                                                                            JK_Dokument.Naglowek.DataSprzedazy = CDate("1801-01-01").AddDays(CDbl(_subnodeNaglowekDokumentuDaty.InnerText.Trim) - 4)
                                                                                        Case "DATA_WPLYWU"

                                                                                            JK_Dokument.Naglowek.DataWplywu = CDate("1801-01-01").AddDays(CDbl(_subnodeNaglowekDokumentuDaty.InnerText.Trim) - 4)
                                                                                        Case "TERMIN_PLATNOSCI"
                                                                                            ' The payment term is counted from whatever
                                                                                            ' DataSprzedazy holds at this point, using the same
                                                                                            ' minus-4 offset. DATA_SPRZEDAZY must therefore come
                                                                                            ' earlier inside DATY for the term to be based on
                                                                                            ' the sale date.
                                                                                            JK_Dokument.Naglowek.Termin = JK_Dokument.Naglowek.DataSprzedazy.AddDays(CDbl(_subnodeNaglowekDokumentuDaty.InnerText.Trim) - 4)
                                                                                        Case Else
                                                                                            oo()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "WARTOSCI_NAGLOWKA"
                                                                            For Each _subnodeNaglowekDokumentuWartosci As System.Xml.XmlNode In _subnodeNaglowekDokumentu.ChildNodes
                                                                                ' The dot is turned into a comma before CDbl parses
                                                                                ' the text with the current culture, so "123.45"
                                                                                ' becomes "123,45". Zero values are skipped. Any
                                                                                ' text that does not convert, including an empty
                                                                                ' node, ends the load.
                                                                                If CDbl(_subnodeNaglowekDokumentuWartosci.InnerText.Trim.Replace(".", ",")) <> 0 Then
                                                                                    Select Case _subnodeNaglowekDokumentuWartosci.Name

                                                                                        Case "NETTO_SPRZEDAZY"
                                                                                            ' NETTO_SPRZEDAZY and BRUTTO_SPRZEDAZY become the
                                                                                            ' totals that the VAT methods split into net and
                                                                                            ' VAT.
                                                                                            JK_Dokument.Naglowek.RazemNetto = CDbl(_subnodeNaglowekDokumentuWartosci.InnerText.Trim.Replace(".", ","))
                                                                                        Case "BRUTTO_SPRZEDAZY"
                                                                                            JK_Dokument.Naglowek.RazemBrutto = CDbl(_subnodeNaglowekDokumentuWartosci.InnerText.Trim.Replace(".", ","))

                                                                                        Case "NETTO_SPRZEDAZY_WALUTA"
                                                                                            JK_Dokument.Naglowek.RazemNettoWal = CDbl(_subnodeNaglowekDokumentuWartosci.InnerText.Trim.Replace(".", ","))
                                                                                        Case "BRUTTO_SPRZEDAZY_WALUTA"
                                                                                            JK_Dokument.Naglowek.RazemBruttoWal = CDbl(_subnodeNaglowekDokumentuWartosci.InnerText.Trim.Replace(".", ","))

                                                                                        Case "NETTO_ZAKUPU"
                                                                                        Case "BRUTTO_ZAKUPU"
                                                                                        Case "KURS_WALUTY"
                                                                                        Case "KURS_WALUTY_PZ"
                                                                                        Case "KW_ROZRACH"
                                                                                        Case Else
                                                                                            oo()
                                                                                    End Select
                                                                                End If
                                                                            Next
                                                                        Case "CZY_FAKTURA_ZALICZKOWA"

                                                                        Case "CZY_FAKTURA_KONCOWA"

                                                                        Case "FORMA_PLATNOSCI"
                                                                            JK_Dokument.Naglowek.FormaPlat = _subnodeNaglowekDokumentu.InnerText.Trim
                                                                        Case "POLA_DODATKOWE"
                                                                            ' Pola_Dodatkowe has an empty body, so extra fields
                                                                            ' are passed over without effect.
                                                                            Pola_Dodatkowe(_subnodeNaglowekDokumentu)

                                                                        Case "CZY_KOREKTA_FZAL_KONCOWEJ"
                                                                        Case "CZY_FZAL_100_PROCENT_BEZ_WZ"
                                                                        Case "CZY_FZAL_100_PROCENT_Z_WZ"
                                                                        Case "POTWIERDZONY_UE"
                                                                        Case "CZY_FISKALNY"
                                                                        Case "NR_DOKM"
                                                                        Case "ID_FORMY_PLAT"
                                                                        Case "CZY_POZ_KOSZTOWE_BAZOWE"
                                                                        Case "CZY_KOREKTA_FZAL"
                                                                        Case "POZ_WAL_BAZOWE"
                                                                        Case Else
                                                                            oo()
                                                                    End Select
                                                                End If
                                                            Next


                                                        Case "POZYCJE_DOKUMENTU"
                                                            For Each _nodePozycjaDokumentu As System.Xml.XmlNode In _subnodeDokument.ChildNodes
                                                                ' A new _Pozycja is created for every child of
                                                                ' POZYCJE_DOKUMENTU; each child is treated as one
                                                                ' position.
                                                                JK_Pozycja = New Module_Dokumenty._Pozycja

                                                                For Each _subnodePozycjaDokumentu As System.Xml.XmlNode In _nodePozycjaDokumentu.ChildNodes
                                                                    If _subnodePozycjaDokumentu.InnerText.Trim <> "" Then

                                                                        Select Case _subnodePozycjaDokumentu.Name
                                                                            Case "ID_ARTYKULU"
                                                                                JK_Pozycja.TwrID = CInt(_subnodePozycjaDokumentu.InnerText.Trim)

                                                                            Case "RODZAJ_POZYCJI"
                                                                                oo()

                                                                            Case "KOD_VAT"
                                                                                ' KOD_VAT goes straight to CDbl, without the
                                                                                ' dot-to-comma step used for the values.
                                                                                JK_Pozycja.StawkaVAT = CDbl(_subnodePozycjaDokumentu.InnerText.Trim)

                                                                            Case "ID_ROZRACHUNKU"
                                                                            Case "STRONA"
                                                                            Case "STRONA_ROZRACHUNKU_POWIAZANEGO"
                                                                            Case "POZYCJA_ZALICZKA"
                                                                            Case "RODZAJ_KOREKTY"
                                                                                oo()
                                                                            Case "OPIS_POZYCJI"
                                                                                JK_Pozycja.Opis = _subnodePozycjaDokumentu.InnerText.Trim

                                                                            Case "KOD_OPERACJI"
                                                                            Case "NAZWA_OPERACJI_FIN"
                                                                            Case "TYP_PLATNIKA"
                                                                            Case "ID_PLATNIKA"
                                                                            Case "TYP_DOK_FIN"
                                                                            Case "SYM_WAL"
                                                                            Case "POZ_WAL_BAZOWE"
                                                                            Case "ID_DOK_FIN"
                                                                            Case "DATA_DOK_FIN"
                                                                            Case "TYP_POZ_FIN"
                                                                            Case "ID_KASY"
                                                                            Case "SYMBOL_KASY"
                                                                            Case "ID_RACHUNKU"
                                                                            Case "NUMER_RACHUNKU"
                                                                            Case "NR_DOKF"
                                                                            Case "ID_URZEDU"

                                                                            Case "WARTOSCI_POZYCJI"

                                                                                For Each _subnodePozycjaDokumentuWartosci As System.Xml.XmlNode In _subnodePozycjaDokumentu.ChildNodes
                                                                                    If CDbl(_subnodePozycjaDokumentuWartosci.InnerText.Trim.Replace(".", ",")) <> 0 Then
                                                                                        Select Case _subnodePozycjaDokumentuWartosci.Name

                                                                                            Case "WARTOSC_ZAKUPU_NETTO"
                                                                                            Case "WARTOSC_ZAKUPU_BRUTTO"
                                                                                            ' The line's net value is stored as both price and
                                                                                            ' value. With the quantity set to 1 below, Ilosc ×
                                                                                            ' Cena_Netto in Dodaj_Koszty gives back the line
                                                                                            ' value.
                                                                                            Case "WARTOSC_NETTO"

                                                                                                JK_Pozycja.Cena_Netto = CDbl(_subnodePozycjaDokumentuWartosci.InnerText.Trim.Replace(".", ","))
                                                                                                JK_Pozycja.Wartosc_Netto = CDbl(_subnodePozycjaDokumentuWartosci.InnerText.Trim.Replace(".", ","))

                                                                                            Case "WARTOSC_BRUTTO"

                                                                                                JK_Pozycja.Cena_Brutto = CDbl(_subnodePozycjaDokumentuWartosci.InnerText.Trim.Replace(".", ","))
                                                                                                JK_Pozycja.Wartosc_Brutto = CDbl(_subnodePozycjaDokumentuWartosci.InnerText.Trim.Replace(".", ","))


                                                                                            Case "WARTOSC_NETTO_WALUTA"
                                                                                            Case "WARTOSC_BRUTTO_WALUTA"
                                                                                            Case "WARTOSC_ZAKUPU_NETTO_WALUTA"
                                                                                            Case "WARTOSC_ZAKUPU_BRUTTO_WALUTA"
                                                                                            Case "WARTOSC_NETTO_BEZ_KOSZTOW"
                                                                                            Case "WARTOSC_BRUTTO_BEZ_KOSZTOW"
                                                                                            Case "WARTOSC_ZAKUPU_MARZA"
                                                                                            Case Else
                                                                                                oo()
                                                                                        End Select
                                                                                    End If
                                                                                Next
                                                                            Case Else
                                                                                oo()
                                                                        End Select
                                                                    End If
                                                                Next

                                                                ' No tag here fills Ilosc, so it is set to 1
                                                                ' whenever it is 0. For example, lines with net 40
                                                                ' and 60 give Dodaj_Koszty a total of 100.
                                                                If JK_Pozycja.Ilosc = 0 Then JK_Pozycja.Ilosc = 1

                                                                JK_Dokument.DodajPozycje(JK_Pozycja)
                                                            Next

                                                        Case "POZYCJE_KOSZTOWE"

                                                        Case "ROZLICZENIA"

                                                        Case "VAT"


                                                        Case Else
                                                            oo()

                                                    End Select
                                                Next

                                                ' Routing by kind: "F" goes to Dodaj_Vat, "M" to
                                                ' Dodaj_Koszty, and "H" is split below. Other kinds
                                                ' are kept only in JK_Dokumenty.
                                                If JK_Dokument.Naglowek.Rodzaj_Dokumentu = "F" Then
                                                    JK_Dokumenty_F.DodajDokument(JK_Dokument)
                                                End If

                                                If JK_Dokument.Naglowek.Rodzaj_Dokumentu = "M" Then
                                                    JK_Dokumenty_M.DodajDokument(JK_Dokument)
                                                End If

                                                If JK_Dokument.Naglowek.Rodzaj_Dokumentu = "H" Then
                                                    ' H documents whose NR_Podstawy starts with "FN/" in
                                                    ' any letter case, such as "fn/15", are left out of
                                                    ' both H lists. Of the rest, type "FV" goes to
                                                    ' JK_Dokumenty_H for Dodaj_Vat2, and every other
                                                    ' type goes to JK_Dokumenty_H_PR for Dodaj_Vat_PA.
                                                    If Mid(JK_Dokument.Naglowek.NR_Podstawy, 1, 3).ToUpper <> "FN/" Then
                                                        Select Case JK_Dokument.Naglowek.Typ_Dokumentu

                                                            Case "FV"

                                                                oo()
                                                                JK_Dokumenty_H.DodajDokument(JK_Dokument)

                                                            Case Else
                                                                oo()

                                                                ' DodajDoDokumenu returns the list to keep, so its
                                                                ' result is assigned back to JK_Dokumenty_H_PR.
                                                                JK_Dokumenty_H_PR = JK_Dokumenty_H_PR.DodajDoDokumenu(JK_Dokument, JK_Dokumenty_H_PR)
                                                                oo()

                                                        End Select
                                                    Else
                                                        oo()
                                                    End If
                                                End If
                                                ' Every DOKUMENT node is added here whatever its
                                                ' kind, and the import button shows this list's
                                                ' count.
                                                JK_Dokumenty.DodajDokument(JK_Dokument)
                                            Else
                                                oo()

                                            End If
                                        Next
                                    End If

                                    oo()
                                Case "KARTOTEKA_KONTRAHENTOW"

                                    ' Each child of KARTOTEKA_KONTRAHENTOW is one customer, found
                                    ' later by ID_KONTRAHENTA through OddajKontrahenta_ID and
                                    ' OddajKontrahenta_ID2NIP.
                                    For Each _nodesubChildKlienci As System.Xml.XmlNode In _nodesubChild.ChildNodes 'klienci / pozycje w klientach
                                        JK_Kontrahent = New Module_Dokumenty._Kontrahent

                                        For Each _nodesubChildKlienciPozycje As System.Xml.XmlNode In _nodesubChildKlienci.ChildNodes 'pozycje klientów
                                            If _nodesubChildKlienciPozycje.InnerText.Trim <> "" Then
                                                Select Case _nodesubChildKlienciPozycje.Name
                                                    Case "ID_KONTRAHENTA"
                                                        JK_Kontrahent.ID_KONTRAHENTA = _nodesubChildKlienciPozycje.InnerText.Trim
                                                    Case "KOD_KONTRAHENTA"
                                                        JK_Kontrahent.KOD_KONTRAHENTA = _nodesubChildKlienciPozycje.InnerText.Trim
                                                    Case "NAZWA"
                                                        JK_Progres.Label.Text = "Kontrahent: (" & JK_Kontrahent.ID_KONTRAHENTA & ") " & _nodesubChildKlienciPozycje.InnerText.Trim
                                                        My.Application.DoEvents()
                                                        JK_Kontrahent.NAZWA = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "NIP"
                                                        ' The NIP is stored as written. Spaces and dashes
                                                        ' are removed only when the import methods read it,
                                                        ' and there a leading "_" or a short value changes
                                                        ' how the customer is looked up.
                                                        JK_Kontrahent.NIP = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "KOD_POCZTOWY"
                                                        JK_Kontrahent.KOD_POCZTOWY = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "MIEJSCOWOSC"
                                                        JK_Kontrahent.Miasto = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "ULICA_LOKAL"
                                                        JK_Kontrahent.Ulica = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "NAZWA_PELNA"
                                                        JK_Kontrahent.NAZWA1 = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "ADRES"
                                                        JK_Kontrahent.ADRES = _nodesubChildKlienciPozycje.InnerText.Trim


                                                    Case "SYMBOL_KRAJU_KONTRAHENTA"
                                                        JK_Kontrahent.Kraj_ISO = _nodesubChildKlienciPozycje.InnerText.Trim

                                                    Case "NAZWA_KLASYFIKACJI"
                                                    Case "NAZWA_GRUPY"
                                                    Case "ODBIORCA"
                                                        ' ODBIORCA, DOSTAWCA and CZY_KONTRAHENT_UE go
                                                        ' through CInt, so text that is not a number ends
                                                        ' the load.
                                                        JK_Kontrahent.ODBIORCA = CInt(_nodesubChildKlienciPozycje.InnerText.Trim)
                                                    Case "DOSTAWCA"
                                                        JK_Kontrahent.DOSTAWCA = CInt(_nodesubChildKlienciPozycje.InnerText.Trim)
                                                    Case "ID_KLASYFIKACJI"
                                                    Case "ID_GRUPY"
                                                    Case "CZY_KONTRAHENT_UE"
                                                        JK_Kontrahent.CZY_KONTRAHENT_UE = CInt(_nodesubChildKlienciPozycje.InnerText.Trim)
                                                    Case "POLA_DODATKOWE"

                                                        Pola_Dodatkowe(_nodesubChildKlienci)

                                                    Case Else
                                                        oo()
                                                End Select

                                            End If
                                        Next
                                        JK_Kontrahenci.DodajKontrahenta(JK_Kontrahent)


                                    Next
                                    oo()
                                Case "KARTOTEKA_PRACOWNIKOW"
                                Case "KARTOTEKA_ARTYKULOW"

                                    For Each _nodesubChildTowary As System.Xml.XmlNode In _nodesubChild.ChildNodes 'towary / pozycje w towarach
                                        ' Each child of KARTOTEKA_ARTYKULOW becomes one _Towar,
                                        ' and the progress label shows its ID and name while it is
                                        ' read.
                                        JK_Towar = New Module_Dokumenty._Towar

                                        For Each _nodesubChildTowaryPozycje As System.Xml.XmlNode In _nodesubChildTowary.ChildNodes 'pozycje towaru
                                            If _nodesubChildTowaryPozycje.InnerText.Trim <> "" Then
                                                Select Case _nodesubChildTowaryPozycje.Name

                                                    Case "ID_ARTYKULU"
                                                        JK_Towar.ID_ARTYKULU = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "NAZWA_ARTYKULU"
                                                        JK_Progres.Label.Text = "Towar: (" & JK_Towar.ID_ARTYKULU & ") " & _nodesubChildTowaryPozycje.InnerText.Trim
                                                        My.Application.DoEvents()
                                                        JK_Towar.NAZWA_ARTYKULU = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "KOD_KRESKOWY"
                                                        JK_Towar.KOD_KRESKOWY = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "ID_MAGAZYNU"
                                                    Case "SYMBOL_MAGAZYNU"

                                                    Case "RODZAJ_ARTYKULU"
                                                        JK_Towar.RODZAJ_ARTYKULU = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "INDEKS_KATALOGOWY"
                                                        JK_Towar.INDEKS_KATALOGOWY = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "INDEKS_HANDLOWY"
                                                        JK_Towar.INDEKS_HANDLOWY = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "ID_KATEGORII"
                                                    Case "NAZWA_KATEGORII"
                                                        JK_Towar.NAZWA_KATEGORII = _nodesubChildTowaryPozycje.InnerText.Trim
                                                    Case "POLA_DODATKOWE"
                                                        Pola_Dodatkowe(_nodesubChildTowary)

                                                    Case Else
                                                        oo()
                                                End Select
                                            End If
                                        Next

                                        JK_Towary.DodajTowar(JK_Towar)
                                    Next
                                    oo()
                                Case Else
                                    oo()
                            End Select

                        Next
                    End If

                Next
                ' The count covers every document in the file, including kinds that no import
                ' method writes.
                Button_Zapisz.Text = "Rozpocznij import, liczba dokumentow: " & JK_Dokumenty.Dokumenty.Length
                Button_Zapisz.Refresh()
                Button_Zapisz.Enabled = True

            Catch ex As Exception
                ' The progress window is hidden before the message box opens. The button keeps the
                ' disabled state set at the start of the method.
                Module_JK_Progres.JK_Progres_Ukryj(JK_Progres)
                JK_Komunikat(_Tlo.Zolte, _Ikona.Blad, "Błąd odczytu pliku XML", ex.Message, "", _Button_Ikona.Przycisk_OK, "", _Button_Ikona.Brak, True, -1, System.Windows.Forms.DialogResult.OK, -1, "", _Button_Ikona.Brak, Nothing)
                Button_Zapisz.Text = "Rozpocznij import"
            End Try

            Module_JK_Progres.JK_Progres_Ukryj(JK_Progres)
        End If
    End Sub
    ''' <summary>
    ''' Has an empty body and returns Nothing; the three calls in Wczytaj_PLIK do not use the
    ''' result.
    ''' </summary>
    Private Function Pola_Dodatkowe(ByVal _pom_node As Xml.XmlNode) As String

    End Function

    Private Sub Button_Wczytaj_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Wczytaj.Click
        Wczytaj_PLIK()
    End Sub

    Private Sub Button_Zapisz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Zapisz.Click
        Zapisz_PLIK()
    End Sub
    ''' <summary>
    ''' Logs in for modules "KB;KP" on the company chosen in ComboBox_Bazy_Wielofirmowosc, then runs
    ''' the four importers in order: F, H and H_PR as VAT entries, and M as additional records. Each
    ''' call has its own Try, so a failure in one does not stop the next, and errors are not shown
    ''' at this level. The button is then disabled, so the same data can be imported again only
    ''' after a file is reloaded.
    ''' </summary>
    Private Sub Zapisz_PLIK()
        If JK_CDN_Logowanie_OPT("KB;KP", ComboBox_Bazy_Wielofirmowosc, New CDNBase.Application, JK_OPT_Login, False, Nothing, False) Then
            Try
                Dodaj_Vat()
            Catch ex As Exception
            End Try

            Try
                Dodaj_Vat2()
            Catch ex As Exception
            End Try

            Try
                Dodaj_Vat_PA()
            Catch ex As Exception
            End Try

            Try
                ' Dodaj_Koszty calls Wylogowanie only when the M list is not empty.
                Dodaj_Koszty()
            Catch ex As Exception
                oo()
            End Try
            Button_Zapisz.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Runs only for licence versions above 1. The combo text is split on ";" and its second part
    ''' is the database name, so "Firma;Baza1" connects to Baza1; text without a ";" makes _Baza(1)
    ''' throw. The previous connection is closed with errors ignored, then a new one is opened and a
    ''' text command with a 15-second timeout is bound to it before Tabeal_STAT runs.
    ''' </summary>
    Private Sub ComboBox1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Bazy_Wielofirmowosc.SelectedIndexChanged
        If _Licencja_WersjaNr > 1 Then
            Dim _pom_comboBox As String = ComboBox_Bazy_Wielofirmowosc.Text

            Dim _Baza() As String = _pom_comboBox.Split(New Char() {";"c})
            ' Integrated Security is used when _Serwer_Integrated_Security is True; otherwise the
            ' stored user and password are used.
            Dim _pom As String = "Data Source=" & _Serwer & ";Initial Catalog=" & _Baza(1) & ";" & IIf(_Serwer_Integrated_Security, "Integrated Security=True", "user id=" & _Serwer_User & ";password=" & _Serwer_Haslo).ToString
            Try
                Connection_Baza.Close()
            Catch ex As Exception
            End Try
            Connection_Baza = New System.Data.SqlClient.SqlConnection(_pom)
            Connection_Baza.Open()

            Tabela_WykonajPolecenie_Baza_Command = New System.Data.SqlClient.SqlCommand

            Tabela_WykonajPolecenie_Baza_Command.Connection = Connection_Baza
            Tabela_WykonajPolecenie_Baza_Command.CommandTimeout = 15
            Tabela_WykonajPolecenie_Baza_Command.CommandType = CommandType.Text

            Tabeal_STAT()

        End If
    End Sub
    ''' <summary>
    ''' Has an empty body, so each call returns at once with no effect.
    ''' </summary>
    Public Sub oo()
    End Sub
    ''' <summary>
    ''' Writes one additional record for each "M" document in JK_Dokumenty_M, all attached to the
    ''' customer with Knt_KntID = 1. Unlike the VAT methods, it keeps one session across documents.
    ''' It saves every 20 records and opens a new session after each save, then saves the remainder
    ''' and logs out. Each record's amount is the sum of Ilosc × Cena_Netto over the document's
    ''' positions.
    ''' </summary>
    Public Sub Dodaj_Koszty()
        Dim licznik As Integer = 0

        If JK_Dokumenty_M.Dokumenty.Length > 0 Then
            Form_Status_Dodaj_Opis("Liczba dokumentów do przeniesienia: " & JK_Dokumenty_M.Dokumenty.Length, False, "", False, False)
            If demo Then Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów.", False, "", False, False)

            JK_OPT_Sesja = JK_OPT_Login.CreateSession
            Dim KKnt As New CDNHeal.Kontrahent
            ' The customer with id 1 is fetched once for each session and reused for every record.
            ' After each batch save it is fetched again from the new session.
            KKnt = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID = 1")


            Dim Ed As CDNRVAT.EwidencjeDodatkowe = JK_OPT_Sesja.CreateObject("CDN.EwidencjeDodatkowe")

            Dim E As CDNRVAT.EwidencjaDodatkowa

            Dim WartoscNetto As Double
            For i = 0 To JK_Dokumenty_M.Dokumenty.Length - 1
                licznik = licznik + 1

                Form_Status_Dodaj_Opis("(" & licznik & " z " & JK_Dokumenty_M.Dokumenty.Length & ") Generuję zapisy E.D. dla kontrahenta: " & (JK_Kontrahenci.OddajKontrahenta_ID2NIP(JK_Dokumenty_M.Dokumenty(i).Naglowek.KntID) & "").Trim & vbNewLine & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_M.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_M.Dokumenty(i).Naglowek.NumerObcy.Trim, False, "", False, False)
                TSL_Status.Text = "(" & licznik & " z " & JK_Dokumenty_M.Dokumenty.Length & ") Generuję zapisy dla: " & (JK_Kontrahenci.OddajKontrahenta_ID(JK_Dokumenty_M.Dokumenty(i).Naglowek.KntID).NAZWA & "").Trim & vbNewLine & "Dokument: " & JK_Dokumenty_M.Dokumenty(i).Naglowek.NumerObcy.Trim
                My.Application.DoEvents()
                Try
                    E = Ed.AddNew
                    E.Podmiot = KKnt
                    E.NumerObcy = JK_Dokumenty_M.Dokumenty(i).Naglowek.NumerObcy.Trim

                    ' ZAKUP_SPRZEDAZ was upper-cased while reading, so "S" or "s" in the file
                    ' gives type 101 in "PRZYCHODY". Any other value, including an empty one,
                    ' gives 102 in "KOSZTY".
                    E.Typ = IIf(JK_Dokumenty_M.Dokumenty(i).Naglowek.ZAKUP_SPRZEDAZ = "S", 101, 102)
                    E.Rejestr = IIf(JK_Dokumenty_M.Dokumenty(i).Naglowek.ZAKUP_SPRZEDAZ = "S", "PRZYCHODY", "KOSZTY")
                    E.DataDok = JK_Dokumenty_M.Dokumenty(i).Naglowek.DataSprzedazy
                    E.DataOpe = JK_Dokumenty_M.Dokumenty(i).Naglowek.DataSprzedazy
                    E.DataWys = JK_Dokumenty_M.Dokumenty(i).Naglowek.DataWystawienia
                    E.Platnosci = 0

                    ' Lp follows the loop counter, so the numbering continues across batch saves:
                    ' the 21st record gets Lp 21.
                    E.Lp = licznik
                    ' A warehouse that cannot be set is logged, but the record is still completed
                    ' and kept for saving.
                    Try
                        E.MagazynZrodlowy = JK_Dokumenty_M.Dokumenty(i).Naglowek.Mag_Symbol
                    Catch ex As Exception
                        Form_Status_Dodaj_Opis("#CBłąd odszukania magazynu: " & JK_Dokumenty_M.Dokumenty(i).Naglowek.Mag_Symbol, False, "", False, False)
                    End Try
                    WartoscNetto = 0
                    ' Example: three positions with quantity 1 and net 25, 25 and 50 give
                    ' KwotaRazem 100.
                    For j = 0 To JK_Dokumenty_M.Dokumenty(i).Pozycje.Length - 1
                        WartoscNetto = WartoscNetto + (JK_Dokumenty_M.Dokumenty(i).Pozycje(j).Ilosc * JK_Dokumenty_M.Dokumenty(i).Pozycje(j).Cena_Netto)
                    Next
                    E.KwotaRazem = WartoscNetto
                    ' Integer division and real division agree only for multiples of 20. At 40, 40
                    ' \ 20 = 2 and 40 / 20 = 2.0, so the batch is saved; at 41 the results are 2
                    ' and 2.05, so it is not.
                    If licznik \ 20 = licznik / 20 Then
                        JK_OPT_Sesja.Save()
                        ' New records must go to a session that has not been saved yet, so the
                        ' session, the customer and the records collection are replaced together.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession
                        KKnt = JK_OPT_Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_KntID = 1")
                        Ed = JK_OPT_Sesja.CreateObject("CDN.EwidencjeDodatkowe")
                    End If
                Catch ex As Exception
                    ' The failed document's half-filled record leaves the session, so the batch's
                    ' Save does not take it.
                    Ed.Delete(E)
                    If Not IsNothing(ex.InnerException) Then
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message & vbNewLine & ex.InnerException.Message, False, "", False, False)
                    Else
                        Form_Status_Dodaj_Opis("#CBłąd generowania zapisu VAT! " & vbNewLine & ex.Message, False, "", False, False)
                    End If
                End Try

                ' In demo mode the loop stops after 10 records, before the first batch save at 20,
                ' so the final Save covers all of them.
                demo = _Czy_Wersja_Demo
                If licznik >= 10 And demo = True Then
                    Form_Status_Dodaj_Opis("#CWersja DEMO przenosi max 10 dokumentów!", False, "", False, False)
                    Exit For
                End If
            Next
            ' Saves the records added since the last batch save; with 45 documents, this covers
            ' the last 5.
            JK_OPT_Sesja.Save()
            Wylogowanie(Nothing, False)

            My.Application.DoEvents()
        End If

        TSL_Status.Visible = True
        TSL_Status.Text = ""
    End Sub
End Class
