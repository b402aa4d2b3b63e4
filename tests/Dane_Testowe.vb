''' <summary>MAGIK_EKSPORT files made for the tests, and the file dialog answered with one.</summary>
Public Module Dane_Testowe

    ''' <summary>The export's day number of a date: 4 is 1801-01-01.</summary>
    Public Function Dzien(ByVal Data As Date) As Integer
        ' TimeSpan.Days counts whole days only, so any time of day is dropped; for example,
        ' 1801-01-11 is 10 days after the base date and gives 10 + 4 = 14.
        Return (Data - #1/1/1801#).Days + 4
    End Function

    ''' <summary>
    ''' Builds one DOKUMENT element whose header totals and single item carry the same Netto and
    ''' Brutto strings, so the two always agree. The item points at ID_ARTYKULU 1, the one product
    ''' that Plik_XML writes. Kontrahent must equal the ID_KONTRAHENTA of an element built by
    ''' Kontrahent for the document to have a contractor in the file.
    ''' </summary>
    Public Function Dokument(ByVal Rodzaj As String, ByVal Numer As String, ByVal Kontrahent As Integer, ByVal Netto As String, ByVal Brutto As String,
                             Optional ByVal Typ As String = "FV", Optional ByVal Forma As String = Nothing, Optional ByVal Podstawa As String = "",
                             Optional ByVal Data As Date = #3/15/2024#, Optional ByVal Magazyn As String = "MAG", Optional ByVal Strona As String = "S") As XElement
        ' DATA_WYSTAWIENIA is one day after DATA_SPRZEDAZY. An embedded Nothing adds no content,
        ' so FORMA_PLATNOSCI is left out entirely when Forma is not given.
        Return <DOKUMENT>
                   <NAGLOWEK_DOKUMENTU>
                       <RODZAJ_DOKUMENTU><%= Rodzaj %></RODZAJ_DOKUMENTU>
                       <NUMER><%= Numer %></NUMER>
                       <ID_KONTRAHENTA><%= Kontrahent %></ID_KONTRAHENTA>
                       <ZAKUP_SPRZEDAZ><%= Strona %></ZAKUP_SPRZEDAZ>
                       <SYMBOL_MAGAZYNU><%= Magazyn %></SYMBOL_MAGAZYNU>
                       <TYP_DOKUMENTU><%= Typ %></TYP_DOKUMENTU>
                       <NR_PODSTAWY><%= Podstawa %></NR_PODSTAWY>
                       <DATY>
                           <DATA_WYSTAWIENIA><%= Dzien(Data) + 1 %></DATA_WYSTAWIENIA>
                           <DATA_SPRZEDAZY><%= Dzien(Data) %></DATA_SPRZEDAZY>
                       </DATY>
                       <WARTOSCI_NAGLOWKA>
                           <NETTO_SPRZEDAZY><%= Netto %></NETTO_SPRZEDAZY>
                           <BRUTTO_SPRZEDAZY><%= Brutto %></BRUTTO_SPRZEDAZY>
                       </WARTOSCI_NAGLOWKA>
                       <%= If(Forma Is Nothing, Nothing, <FORMA_PLATNOSCI><%= Forma %></FORMA_PLATNOSCI>) %>
                   </NAGLOWEK_DOKUMENTU>
                   <POZYCJE_DOKUMENTU>
                       <POZYCJA_DOKUMENTU>
                           <ID_ARTYKULU>1</ID_ARTYKULU>
                           <KOD_VAT>23</KOD_VAT>
                           <WARTOSCI_POZYCJI>
                               <WARTOSC_NETTO><%= Netto %></WARTOSC_NETTO>
                               <WARTOSC_BRUTTO><%= Brutto %></WARTOSC_BRUTTO>
                           </WARTOSCI_POZYCJI>
                       </POZYCJA_DOKUMENTU>
                   </POZYCJE_DOKUMENTU>
               </DOKUMENT>
    End Function

    ''' <summary>
    ''' The NIP is written exactly as passed, with no check. The full name is the short name
    ''' followed by " Sp. z o.o.", and the address is the same for every contractor.
    ''' </summary>
    Public Function Kontrahent(ByVal ID As Integer, ByVal NIP As String, ByVal Nazwa As String) As XElement
        Return <KONTRAHENT>
                   <ID_KONTRAHENTA><%= ID %></ID_KONTRAHENTA>
                   <NAZWA><%= Nazwa %></NAZWA>
                   <NIP><%= NIP %></NIP>
                   <NAZWA_PELNA><%= Nazwa %> Sp. z o.o.</NAZWA_PELNA>
                   <KOD_POCZTOWY>00-950</KOD_POCZTOWY>
                   <MIEJSCOWOSC>Warszawa</MIEJSCOWOSC>
                   <ULICA_LOKAL>Prosta 1</ULICA_LOKAL>
               </KONTRAHENT>
    End Function

    ''' <summary>Writes a MAGIK_EKSPORT file with the documents, the contractors and one product.</summary>
    Public Function Plik_XML(ByVal Dokumenty As IEnumerable(Of XElement), ByVal Kontrahenci As IEnumerable(Of XElement)) As String
        ' A GUID in the "N" format gives each call its own file name in the temp folder, so files
        ' from separate tests do not overwrite each other.
        Dim Plik = IO.Path.Combine(IO.Path.GetTempPath, "eksport_" & Guid.NewGuid.ToString("N") & ".xml")
        ' Call is needed because a statement cannot begin with an XML literal.
        Call <MAGIK_EKSPORT>
                 <INFO_EKSPORTU/>
                 <DOKUMENTY><%= Dokumenty %></DOKUMENTY>
                 <KARTOTEKA_KONTRAHENTOW><%= Kontrahenci %></KARTOTEKA_KONTRAHENTOW>
                 <KARTOTEKA_ARTYKULOW>
                     <ARTYKUL><ID_ARTYKULU>1</ID_ARTYKULU><NAZWA_ARTYKULU>Towar</NAZWA_ARTYKULU></ARTYKUL>
                 </KARTOTEKA_ARTYKULOW>
             </MAGIK_EKSPORT>.Save(Plik)
        Return Plik
    End Function

    ''' <summary>Clicks "Otwórz plik XML" and answers the file dialog with the file, as a user does.</summary>
    Public Sub Wczytaj(ByVal Okno As JK_ImportVAT_WFMAG.Form1, ByVal Plik As String)
        ' The answer is registered before the click, so it is ready when the click opens the
        ' dialog titled "Open".
        Odpowiedz("Open", Sub(d)
                              ' The file-name box is found by its current text "*.xml", and the
                              ' path replaces that text. First throws if no ComboBox shows that
                              ' text.
                              d.Controls.OfType(Of ComboBox).First(Function(c) c.Text = "*.xml").Text = Plik
                              ' The dialog's AcceptButton accepts the typed path, as pressing
                              ' Enter would.
                              CType(d.AcceptButton, Button).PerformClick()
                          End Sub)
        Okno.Button_Wczytaj.PerformClick()
    End Sub

End Module
