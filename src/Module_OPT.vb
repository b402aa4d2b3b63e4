' Creates a contractor record through a session from JK_OPT_Login, falling back to the shared
' placeholder contractor coded !NIEOKREŚLONY! whenever a real record cannot be made.
' JK_OPT_Dodaj_KNT chooses the path and reports each outcome to the status form.
' JK_OPT_Uzyj_KNT_Nieokreslony loads the placeholder once, caches it in JK_OPT_Nieokreslony, and
' overwrites its tax number, name and address on every call.
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.Module_Form_Status

Public Module Module_OPT

    Public Function JK_OPT_Uzyj_KNT_Nieokreslony(ByVal _czy_Dodatkowe As Boolean, ByVal _Dodatkowe As String, ByVal _NIP As String, ByVal _Nazwa As String, ByVal _KodPocztowy As String, ByVal _Miasto As String, ByVal _Ulica As String) As Object

        ' The placeholder is fetched only on the first call; later calls reuse and mutate the same
        ' object, so fields not set now keep the previous caller's values.
        If IsNothing(JK_OPT_Nieokreslony) Then
            Dim Sesja = JK_OPT_Login.CreateSession
            JK_OPT_Nieokreslony = Sesja.CreateObject("CDN.Kontrahenci").Item("Knt_Kod='!NIEOKREŚLONY!'")
        End If

        JK_OPT_Uzyj_KNT_Nieokreslony = JK_OPT_Nieokreslony

        ' Spaces and hyphens are stripped, e.g. "12-34 5" becomes "12345".
        JK_OPT_Uzyj_KNT_Nieokreslony.NipE = _NIP.Replace(" ", "").Replace("-", "").Trim
        ' The trimmed name is split into three 50-character parts: a 120-character name yields 50,
        ' 50 and 20 characters, and anything past 150 is dropped.
        JK_OPT_Uzyj_KNT_Nieokreslony.Nazwa1 = Mid(_Nazwa.Trim, 1, 50)
        JK_OPT_Uzyj_KNT_Nieokreslony.Nazwa2 = Mid(_Nazwa.Trim, 51, 50)
        JK_OPT_Uzyj_KNT_Nieokreslony.Nazwa3 = Mid(_Nazwa.Trim, 101, 50)

        ' Either the single free-text address field or the street, postal code and city are set in
        ' one call, depending on the flag.
        If _czy_Dodatkowe = True Then
            JK_OPT_Uzyj_KNT_Nieokreslony.Adres.Dodatkowe = _Dodatkowe.Trim
        Else
            JK_OPT_Uzyj_KNT_Nieokreslony.Adres.Ulica = _Ulica.Trim
            JK_OPT_Uzyj_KNT_Nieokreslony.Adres.KodPocztowyZKreska = _KodPocztowy.Trim
            JK_OPT_Uzyj_KNT_Nieokreslony.Adres.Miasto = _Miasto.Trim
        End If

    End Function
    Public Function JK_OPT_Dodaj_KNT(ByVal _czy_Nieokreslony As Boolean, ByVal _czy_Dodatkowe As Boolean, ByVal _Dodatkowe As String, ByVal _NIP As String, ByVal _Nazwa As String, ByVal _KodPocztowy As String, ByVal _Miasto As String, ByVal _Ulica As String) As Object

        If _czy_Nieokreslony Then

            Form_Status_Dodaj_Opis("#PUżyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

            JK_OPT_Dodaj_KNT = JK_OPT_Uzyj_KNT_Nieokreslony(_czy_Dodatkowe, _Dodatkowe, _NIP, _Nazwa, _KodPocztowy, _Miasto, _Ulica)
        Else

            ' The normalised NIP serves both for validation and as the new record's acronym.
            Dim _NIP_T As String = _NIP.Replace(" ", "").Replace("-", "").Trim

            If _NIP_T <> "" Then
                Try
                    Dim _Sesja = JK_OPT_Login.CreateSession
                    Dim _Kontrahenci = _Sesja.CreateObject("CDN.Kontrahenci")

                    JK_OPT_Dodaj_KNT = _Kontrahenci.addNew

                    ' A result of 0 from SprawdzNIP is treated as an invalid NIP and sends the
                    ' call to the placeholder.
                    If JK_OPT_Dodaj_KNT.NumerNIP.SprawdzNIP("", _NIP_T) = 0 Then

                        Form_Status_Dodaj_Opis("#PBłędny NIP: " & _NIP_T & " !|Akronimem kontrahenta będzie: !NIEOKREŚLONY!", False, "", False, False)

                        _NIP_T = ""

                        JK_OPT_Dodaj_KNT = JK_OPT_Uzyj_KNT_Nieokreslony(_czy_Dodatkowe, _Dodatkowe, _NIP, _Nazwa, _KodPocztowy, _Miasto, _Ulica)

                    Else

                        ' The acronym equals the normalised NIP, which is also the Knt_Kod used
                        ' below to read the record back.
                        JK_OPT_Dodaj_KNT.Akronim = _NIP_T
                        JK_OPT_Dodaj_KNT.NipE = _NIP_T
                        JK_OPT_Dodaj_KNT.Finalny = 0

                        JK_OPT_Dodaj_KNT.Nazwa1 = Mid(_Nazwa.Trim, 1, 50)
                        JK_OPT_Dodaj_KNT.Nazwa2 = Mid(_Nazwa.Trim, 51, 50)
                        JK_OPT_Dodaj_KNT.Nazwa3 = Mid(_Nazwa.Trim, 101, 50)

                        If _czy_Dodatkowe = True Then
                            JK_OPT_Dodaj_KNT.Adres.Dodatkowe = _Dodatkowe.Trim
                        Else
                            JK_OPT_Dodaj_KNT.Adres.Ulica = _Ulica.Trim
                            JK_OPT_Dodaj_KNT.Adres.KodPocztowyZKreska = _KodPocztowy.Trim
                            JK_OPT_Dodaj_KNT.Adres.Miasto = _Miasto.Trim
                        End If

                        _Sesja.Save()

                        Form_Status_Dodaj_Opis("#PDodano kontrahenta: " & _Nazwa.Trim & " , NIP: " & _NIP_T, False, "", False, False)

                        ' After saving, the record is reloaded by its code, so the caller gets the
                        ' stored version rather than the object created by addNew.
                        JK_OPT_Dodaj_KNT = _Sesja.CreateObject("CDN.Kontrahenci") _
                            .Item("Knt_Kod='" & JK_OPT_Dodaj_KNT.Akronim & "'")

                    End If

                Catch ex As Exception

                    ' Any exception while creating, validating or saving falls back to the
                    ' placeholder instead of propagating to the caller.
                    Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta: " & _Nazwa.Trim & " , NIP: " & _NIP_T _
                                           & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

                    JK_OPT_Dodaj_KNT = JK_OPT_Uzyj_KNT_Nieokreslony(_czy_Dodatkowe, _Dodatkowe, _NIP, _Nazwa, _KodPocztowy, _Miasto, _Ulica)

                End Try

            Else

                ' An empty NIP after normalisation skips record creation entirely.
                Form_Status_Dodaj_Opis("#PBłąd dodawania kontrahenta (brak NIP-u): " & _Nazwa.Trim & "|Użyję kontrahenta: !NIEOKREŚLONY!", False, "", False, False)

                JK_OPT_Dodaj_KNT = JK_OPT_Uzyj_KNT_Nieokreslony(_czy_Dodatkowe, _Dodatkowe, _NIP, _Nazwa, _KodPocztowy, _Miasto, _Ulica)

            End If

        End If

    End Function

End Module
