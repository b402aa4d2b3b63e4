' STAND-IN for Optima's CDNHeal COM objects: contractors and payment forms of the company file that
' CDNBase's session reads.
Namespace CDNHeal

    Public Class Kontrahenci

        Friend Sesja As CDNBase.AdoSession

        Public Function Item(ByVal Filtr As String) As Kontrahent
            Dim e = CDNBase.Rekord.Znajdz(Sesja.Dane.Root.<Kontrahenci>.<Kontrahent>, Filtr)
            Item = New Kontrahent(Sesja)
            CDNBase.Rekord.Pola_Z_Xml(Item, e)
            CDNBase.Rekord.Pola_Z_Xml(Item.Adres, e)
            CDNBase.Rekord.Pola_Z_Xml(Item.NumerNIP, e)
            Item.ID = CInt(e.@ID)
            Item.Oryginal = Item.DoXml()
        End Function

        Public Function AddNew() As Kontrahent
            Return New Kontrahent(Sesja)
        End Function

    End Class

    Public Class Kontrahent
        Inherits CDNBase.Rekord

        ''' <summary>Knt_KntID; 0 until the contractor is saved.</summary>
        Friend ID As Integer

        Public Property Akronim As String = ""
        Public Property NipE As String = ""
        Public Property GLN As String = ""
        Public Property Export As Integer
        Public Property Finalny As Integer
        Public Property Nazwa1 As String = ""
        Public Property Nazwa2 As String = ""
        Public Property Nazwa3 As String = ""
        Public ReadOnly Property Adres As New Adres
        Public ReadOnly Property NumerNIP As New NumerNIP

        Public Sub New()
            MyBase.New(Nothing)
        End Sub

        Friend Sub New(ByVal Sesja As CDNBase.AdoSession)
            MyBase.New(Sesja)
        End Sub

        Friend Overrides Function DoXml() As XElement
            DoXml = New XElement("Kontrahent", New XAttribute("ID", ID))
            Pola_Do_Xml(Me, DoXml)
            Pola_Do_Xml(Adres, DoXml)
            Pola_Do_Xml(NumerNIP, DoXml)
        End Function

        ''' <summary>Refuses a second contractor with the same Akronim; a new one gets the next Knt_KntID.</summary>
        Friend Overrides Sub Zapisz(ByVal Dane As XDocument)
            Dim lista = Dane.Root.<Kontrahenci>.Single
            If lista.<Kontrahent>.Any(Function(k) k.@Akronim = Akronim AndAlso CInt(k.@ID) <> ID) Then Throw New InvalidOperationException("Kontrahent o akronimie " & Akronim & " już istnieje.")
            Dim stary = lista.<Kontrahent>.FirstOrDefault(Function(k) ID <> 0 AndAlso CInt(k.@ID) = ID)
            If stary Is Nothing Then
                ID = lista.<Kontrahent>.Max(Function(k) CInt(k.@ID)) + 1
                lista.Add(DoXml())
            Else
                stary.ReplaceWith(DoXml())
            End If
        End Sub

    End Class

    Public Class Adres
        Public Property Ulica As String = ""
        Public Property KodPocztowyZKreska As String = ""
        Public Property Miasto As String = ""
        Public Property Dodatkowe As String = ""
    End Class

    Public Class NumerNIP

        Public Property NIPKraj As String = ""

        ''' <summary>Non-zero when the NIP is a Polish NIP with a right check digit, else 0.</summary>
        Public Function SprawdzNIP(ByVal Prefiks As String, ByVal NIP As String) As Integer
            If Not Text.RegularExpressions.Regex.IsMatch(NIP & "", "^\d{10}$") Then Return 0
            Dim wagi = {6, 5, 7, 2, 3, 4, 5, 6, 7}
            Dim suma = 0
            For i = 0 To 8
                suma += wagi(i) * Val(NIP(i))
            Next
            Return If(suma Mod 11 = Val(NIP(9)), 1, 0)
        End Function

    End Class

    Public Class FormyPlatnosci

        Friend Sesja As CDNBase.AdoSession

        Public Function Item(ByVal Filtr As String) As FormaPlatnosci
            Item = New FormaPlatnosci
            CDNBase.Rekord.Pola_Z_Xml(Item, CDNBase.Rekord.Znajdz(Sesja.Dane.Root.<FormyPlatnosci>.<FormaPlatnosci>, Filtr))
        End Function

    End Class

    Public Class FormaPlatnosci
        Public Property Nazwa As String = ""
        ''' <summary>Days to pay.</summary>
        Public Property Termin As Integer
    End Class

End Namespace
