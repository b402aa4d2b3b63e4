Imports JK_ImportVAT_WFMAG.Module_OPT

''' <summary>
''' These tests call JK_OPT_Dodaj_KNT directly after logging in, without Form1. They check both the
''' returned contractor and what the company file holds afterwards.
''' </summary>
Public Class Test_Module_OPT

    ''' <summary>Logs in to the sample company as a caller of Module_OPT does.</summary>
    Private Shared Sub Zaloguj()
        Dim Combo As New ComboBox With {.Text = "Firma Demo;CDN_Firma_Demo"}
        ' Assert.True stops the test at once if the login fails, before any contractor call.
        Assert.True(JK_Bibliotekax_4.JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;KP", Combo, New CDNBase.Application, JK_Bibliotekax_4.JK_Module_Optima.JK_OPT_Login, False, Nothing, False))
    End Sub

    <Fact>
    Public Sub Dodaj_KNT_z_poprawnym_NIP_zaklada_kontrahenta()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        Zaloguj()
                        ' The dashes are stripped, and the same digits serve as both Akronim and
                        ' NipE.
                        Dim k As CDNHeal.Kontrahent = JK_OPT_Dodaj_KNT(False, False, "", "123-456-32-18", "Omega", "00-950", "Warszawa", "Prosta 1")

                        Assert.Equal({"1234563218", "1234563218", "Omega", "Prosta 1"}, {k.Akronim, k.NipE, k.Nazwa1, k.Adres.Ulica})
                        Dim Zapisany = XDocument.Load(Firma).Root.<Kontrahenci>.<Kontrahent>.Single(Function(e) e.@Akronim = "1234563218")
                        Assert.Equal({"1234563218", "Omega", "00-950", "Warszawa"}, {Zapisany.@NipE, Zapisany.@Nazwa1, Zapisany.@KodPocztowyZKreska, Zapisany.@Miasto})
                        Assert.Contains("Dodano kontrahenta: Omega , NIP: 1234563218", Status())
                    End Sub)
    End Sub

    <Fact>
    Public Sub Dodaj_KNT_uzywa_nieokreslonego()
        Na_Watku_UI(Sub()
                        Dim Firma = Nowa_Firma()
                        Zaloguj()
                        ' This call creates a contractor with Akronim "1234563218", which the last
                        ' loop case then collides with.
                        JK_OPT_Dodaj_KNT(False, False, "", "1234563218", "Pierwszy", "", "", "")
                        ' The name is 66 characters long: 60 "x" and "Koniec". It is expected to
                        ' be split into the first 50 characters and a 16-character remainder.
                        Dim Nazwa = New String("x"c, 60) & "Koniec"
                        ' An invalid NIP, no NIP, !NIEOKREŚLONY! asked for, a NIP whose Akronim is taken.
                        For Each Przypadek In {(False, "1234567890", "1234567890"), (False, " - ", ""), (True, "5260001246", "5260001246"), (False, "123 456 32 18", "1234563218")}
                            Dim k As CDNHeal.Kontrahent = JK_OPT_Dodaj_KNT(Przypadek.Item1, True, "ul. Krzywa 2, Łódź", Przypadek.Item2, Nazwa, "", "", "")
                            Assert.Equal({"!NIEOKREŚLONY!", Przypadek.Item3, New String("x"c, 50), "xxxxxxxxxxKoniec", "ul. Krzywa 2, Łódź"}, {k.Akronim, k.NipE, k.Nazwa1, k.Nazwa2, k.Adres.Dodatkowe})
                        Next
                        ' The two contractors are the sample's own and "Pierwszy", so none of the
                        ' four loop cases saved a contractor.
                        Assert.Equal(2, XDocument.Load(Firma).Root.<Kontrahenci>.<Kontrahent>.Count)
                        Assert.Contains("Błędny NIP: 1234567890", Status())
                        Assert.Contains("brak NIP-u", Status())
                        Assert.Contains("Błąd dodawania kontrahenta: " & Nazwa & " , NIP: 1234563218", Status())
                    End Sub)
    End Sub

End Class
