''' <summary>
''' Holds module-wide, in-memory collections of goods, contractors and documents as arrays of
''' value-type structures, each grown one slot at a time with ReDim Preserve. A document pairs a
''' header with an array of line items. The contractor collection also offers linear lookups between
''' ID, code and tax number. DodajDoDokumenu builds a condensed set in which documents sharing a
''' sale date and a payment form are folded into one entry. Because every collection is a Structure,
''' changes made to a copied structure do not reach the original.
''' </summary>
Module Module_Dokumenty

    Public JK_Towary As _Towary
    Public JK_Towar As _Towar
    Public JK_Kontrahenci As _Kontrahenci
    Public JK_Kontrahent As _Kontrahent

    Public JK_Dokumenty As _Dokumenty
    Public JK_Dokumenty_H As _Dokumenty
    Public JK_Dokumenty_M As _Dokumenty
    Public JK_Dokumenty_F As _Dokumenty

    Public JK_Dokumenty_H_PR As _Dokumenty

    Public JK_Dokument As _Dokument
    Public JK_Pozycja As _Pozycja

    Structure _Towary

        Dim Towary() As _Towar

        Sub DodajTowar(Towar As _Towar)

            ' An unset array becomes a one-element array at index 0. Otherwise, ReDim to the old
            ' Length adds exactly one slot: 3 elements grow to 4, and the new item lands at index
            ' 3.
            If IsNothing(Towary) Then
                ReDim Preserve Towary(0)
            Else
                ReDim Preserve Towary(Towary.Length)
            End If

            Towary(Towary.Length - 1) = Towar

        End Sub

    End Structure
    Structure _Kontrahenci

        Dim Kontrahenci() As _Kontrahent

        Sub DodajKontrahenta(Kontrahent As _Kontrahent)

            ' Same one-slot growth as DodajTowar; insertion order is kept and duplicates are not
            ' checked.
            If IsNothing(Kontrahenci) Then
                ReDim Preserve Kontrahenci(0)
            Else
                ReDim Preserve Kontrahenci(Kontrahenci.Length)
            End If

            Kontrahenci(Kontrahenci.Length - 1) = Kontrahent

        End Sub
        ''' <summary>
        ''' Scans the module-level JK_Kontrahenci, not the instance it is called on, and returns the
        ''' first contractor whose ID matches. With no match, the result is an empty _Kontrahent
        ''' with ID 0 and unset strings.
        ''' </summary>
        Function OddajKontrahenta_ID(ByVal ID As Integer) As _Kontrahent

            OddajKontrahenta_ID = New Module_Dokumenty._Kontrahent

            For i = 0 To Module_Dokumenty.JK_Kontrahenci.Kontrahenci.Length - 1
                If Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).ID_KONTRAHENTA = ID Then
                    OddajKontrahenta_ID = Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i)
                    Exit For
                End If
            Next

        End Function
        ''' <summary>
        ''' First-match lookup of the code by ID over JK_Kontrahenci; returns an empty string when
        ''' no contractor has that ID.
        ''' </summary>
        Function OddajKontrahenta_ID2KOD(ByVal ID As Integer) As String

            OddajKontrahenta_ID2KOD = ""

            For i = 0 To Module_Dokumenty.JK_Kontrahenci.Kontrahenci.Length - 1
                If Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).ID_KONTRAHENTA = ID Then
                    OddajKontrahenta_ID2KOD = Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).KOD_KONTRAHENTA
                    Exit For
                End If
            Next

        End Function
        Function OddajKontrahenta_ID2NIP(ByVal ID As Integer) As String

            OddajKontrahenta_ID2NIP = ""

            For i = 0 To Module_Dokumenty.JK_Kontrahenci.Kontrahenci.Length - 1
                If Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).ID_KONTRAHENTA = ID Then
                    OddajKontrahenta_ID2NIP = Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).NIP
                    Exit For
                End If
            Next

        End Function
        ''' <summary>
        ''' Exact string equality is used, so a NIP stored with spaces or hyphens will not match a
        ''' stripped one. Returns 0 when nothing matches, and the first ID when several contractors
        ''' share a NIP.
        ''' </summary>
        Function OddajKontrahenta_NIP2ID(ByVal NIP As String) As Integer

            OddajKontrahenta_NIP2ID = 0

            For i = 0 To Module_Dokumenty.JK_Kontrahenci.Kontrahenci.Length - 1
                If Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).NIP = NIP Then
                    OddajKontrahenta_NIP2ID = Module_Dokumenty.JK_Kontrahenci.Kontrahenci(i).ID_KONTRAHENTA
                    Exit For
                End If
            Next

        End Function

    End Structure
    Structure _Dokumenty

        Dim Dokumenty() As _Dokument

        ''' <summary>
        ''' The target collection arrives as a copy, so callers must keep the returned value. Merged
        ''' sums are written into the array object the caller passed in, but an appended document
        ''' goes into a newly allocated array that only the returned structure holds.
        ''' </summary>
        Function DodajDoDokumenu(Dokument As _Dokument, DokumentDocelowy As _Dokumenty) As _Dokumenty

            If Not IsNothing(DokumentDocelowy.Dokumenty) Then
                If DokumentDocelowy.Dokumenty.Length > 0 Then

                    Dim JJDodano As Boolean = False

                    For i = 0 To DokumentDocelowy.Dokumenty.Length - 1
                        Dim _Dokument As _Dokument = DokumentDocelowy.Dokumenty(i)

                        ' A match needs equal sale date (the full DateTime, time included) and
                        ' equal payment form; only the first matching entry is merged.
                        If _Dokument.Naglowek.DataSprzedazy = Dokument.Naglowek.DataSprzedazy And _Dokument.Naglowek.FormaPlat = Dokument.Naglowek.FormaPlat Then

                            ' Only net and gross totals are added, e.g. 100/123 plus 50/61.5 gives
                            ' 150/184.5. The incoming document's VAT, currency totals and line
                            ' items are not carried over.
                            _Dokument.Naglowek.RazemNetto += Dokument.Naglowek.RazemNetto
                            _Dokument.Naglowek.RazemBrutto += Dokument.Naglowek.RazemBrutto

                            ' _Dokument is a copy of the array element, so it must be stored back
                            ' or the added sums are lost.
                            DokumentDocelowy.Dokumenty(i) = _Dokument

                            JJDodano = True
                            Exit For

                        End If
                    Next

                    If JJDodano = True Then
                        Return DokumentDocelowy
                    Else
                        ' No entry matched, so the document is appended as a new entry.
                        If IsNothing(DokumentDocelowy.Dokumenty) Then
                            ReDim Preserve DokumentDocelowy.Dokumenty(0)
                        Else
                            ReDim Preserve DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length)
                        End If

                        DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length - 1) = Dokument

                        Return DokumentDocelowy
                    End If

                Else
                    ' The array exists but is empty; ReDim to Length 0 gives one slot for the
                    ' first entry.
                    If IsNothing(DokumentDocelowy.Dokumenty) Then
                        ReDim Preserve DokumentDocelowy.Dokumenty(0)
                    Else
                        ReDim Preserve DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length)
                    End If

                    DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length - 1) = Dokument

                    Return DokumentDocelowy

                End If

            Else
                ' No array yet: a one-element array is created and the document becomes its only
                ' entry.
                If IsNothing(DokumentDocelowy.Dokumenty) Then
                    ReDim Preserve DokumentDocelowy.Dokumenty(0)
                Else
                    ReDim Preserve DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length)
                End If

                DokumentDocelowy.Dokumenty(DokumentDocelowy.Dokumenty.Length - 1) = Dokument

                Return DokumentDocelowy

            End If

        End Function
        ''' <summary>
        ''' Appends without any merging, unlike DodajDoDokumenu, and grows this instance's own
        ''' array.
        ''' </summary>
        Sub DodajDokument(Dokument As _Dokument)

            If IsNothing(Dokumenty) Then
                ReDim Preserve Dokumenty(0)
            Else
                ReDim Preserve Dokumenty(Dokumenty.Length)
            End If

            Dokumenty(Dokumenty.Length - 1) = Dokument

        End Sub

    End Structure
    Structure _Dokument

        Dim Naglowek As _Naglowek
        Dim Pozycje() As _Pozycja

        ''' <summary>
        ''' Appends a line item; the header totals are not recomputed from the items.
        ''' </summary>
        Sub DodajPozycje(Pozycja As _Pozycja)

            If IsNothing(Pozycje) Then
                ReDim Preserve Pozycje(0)
            Else
                ReDim Preserve Pozycje(Pozycje.Length)
            End If

            Pozycje(Pozycje.Length - 1) = Pozycja

        End Sub

    End Structure
    Structure _Kontrahent
        Public ID_KONTRAHENTA As Integer
        Public KOD_KONTRAHENTA As String
        Public NAZWA As String
        Public NIP As String
        Public KOD_POCZTOWY As String
        Public Miasto As String
        Public Ulica As String
        Public NAZWA1 As String
        Public ADRES As String
        Public Kraj_ISO As String
        Public ODBIORCA As Integer
        Public DOSTAWCA As Integer
        Public CZY_KONTRAHENT_UE As Integer

    End Structure
    Structure _Naglowek

        Public Rodzaj_Dokumentu As String
        Public Typ_Dokumentu As String

        Public KntID As Integer
        Public OdbID As Integer
        Public Nip As String
        Public Akronim As String
        Public Nazwa As String
        Public Adres As String
        Public KodPocztowy As String
        Public Miasto As String
        Public Korekta As Integer
        Public Korekta_DO As String

        Public DataSprzedazy As DateTime
        Public DataWystawienia As DateTime
        Public DataWplywu As DateTime
        Public Termin As DateTime
        Public NumerObcy As String
        Public Waluta As String
        Public FormaPlat As String
        Public ZAKUP_SPRZEDAZ As String
        Public MagID As Integer
        ''' <summary>
        ''' RazemNetto and RazemBrutto are the only totals summed by DodajDoDokumenu, keyed on
        ''' DataSprzedazy and FormaPlat; the VAT and *Wal totals keep the first document's values.
        ''' </summary>
        Public RazemNetto As Double
        Public RazemVAT As Double
        Public RazemBrutto As Double
        Public RazemNettoWal As Double
        Public RazemVATWal As Double
        Public RazemBruttoWal As Double
        Public Uwagi As String

        Public TypNB As Integer
        Public Mag_Symbol As String
        Public NR_Podstawy As String

    End Structure
    Structure _Pozycja

        Public TwrID As Integer
        Public KodTowaru As String
        Public Nazwa As String
        Public Ilosc As Double
        Public Cena_Netto As Double
        Public Cena_Brutto As Double
        Public Wartosc_Netto As Double
        Public Wartosc_Brutto As Double
        Public Wartosc_VAT As Double
        Public StawkaVAT As Double

        Public Opis As String
        Public EAN As String

    End Structure
    Structure _Towar

        Public ID_ARTYKULU As Integer
        Public NAZWA_ARTYKULU As String
        Public KOD_KRESKOWY As String
        Public RODZAJ_ARTYKULU As String
        Public INDEKS_KATALOGOWY As String
        Public INDEKS_HANDLOWY As String
        Public ID_KATEGORII As String
        Public NAZWA_KATEGORII As String

    End Structure

End Module
