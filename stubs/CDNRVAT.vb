' STAND-IN for Optima's CDNRVAT COM objects: VAT records and additional records, saved into the
' company file by CDNBase's session with their contractor as it is at that moment.
Namespace CDNRVAT

    Public Class RejestryVat

        Friend Sesja As CDNBase.AdoSession

        Public Function AddNew() As VAT
            Return New VAT(Sesja)
        End Function

    End Class

    Public Class VAT
        Inherits CDNBase.Rekord

        Public Property Podmiot As CDNHeal.Kontrahent
        Public Property NipE As String = ""
        Public Property JPK_FA As Integer
        Public Property Dokument As String = ""
        Public Property Typ As Integer
        Public Property Rejestr As String = ""
        Public Property DataZap As Date
        Public Property DataOpe As Date
        Public Property DataWys As Date
        Public Property FormaPlatnosci As CDNHeal.FormaPlatnosci
        Public Property Korekta As Integer
        Public Property KorektaDo As String = ""
        Public ReadOnly Property Elementy As New VATElementy
        ''' <summary>The due date.</summary>
        Private Termin As Date

        Friend Sub New(ByVal Sesja As CDNBase.AdoSession)
            MyBase.New(Sesja)
        End Sub

        ''' <summary>Works out again what depends on the changed field: the due date from the payment form's days.</summary>
        Public Sub PrzeliczPoZmianieWaluty(ByVal Pole As String)
            Termin = DataWys.AddDays(FormaPlatnosci.Termin)
        End Sub

        ''' <summary>"" when no saved record of the same register has the same document number and contractor, else their numbers.</summary>
        Public Function SprawdzDuplikatVATEx(ByVal Tryb As Integer) As String
            Return String.Join(", ", From r In Sesja.Dane.Root.<RejestryVat>.<VAT>
                                     Where r.@Rejestr = Rejestr AndAlso r.@Dokument = Dokument AndAlso r.<Podmiot>.@Akronim = Podmiot.Akronim
                                     Select r.@Dokument)
        End Function

        Friend Overrides Function DoXml() As XElement
            DoXml = New XElement("VAT", New XAttribute("Termin", Termin), New XAttribute("FormaPlatnosci", FormaPlatnosci.Nazwa), Podmiot_Do_Xml(Podmiot))
            Pola_Do_Xml(Me, DoXml)
            For Each el In Elementy.Lista
                Dim x As New XElement("Element")
                Pola_Do_Xml(el, x)
                DoXml.Add(x)
            Next
        End Function

        Friend Overrides Sub Zapisz(ByVal Dane As XDocument)
            Dane.Root.<RejestryVat>.Single.Add(DoXml())
        End Sub

        Friend Shared Function Podmiot_Do_Xml(ByVal Podmiot As CDNHeal.Kontrahent) As XElement
            Podmiot_Do_Xml = Podmiot.DoXml()
            Podmiot_Do_Xml.Name = "Podmiot"
        End Function

    End Class

    Public Class VATElementy

        Friend ReadOnly Lista As New List(Of VATElement)

        Public Function AddNew() As VATElement
            AddNew = New VATElement
            Lista.Add(AddNew)
        End Function

    End Class

    Public Class VATElement
        Public Property Stawka As Double
        Public Property Flaga As Integer
        Public Property Odliczenia As Integer
        Public Property Netto As Double
        Public Property VAT As Double
    End Class

    Public Class EwidencjeDodatkowe

        Friend Sesja As CDNBase.AdoSession

        Public Function AddNew() As EwidencjaDodatkowa
            Return New EwidencjaDodatkowa(Sesja)
        End Function

        ''' <summary>Drops a record from the session, so its Save does not write it.</summary>
        Public Sub Delete(ByVal Rekord As EwidencjaDodatkowa)
            Sesja.Rekordy.Remove(Rekord)
        End Sub

    End Class

    Public Class EwidencjaDodatkowa
        Inherits CDNBase.Rekord

        Public Property Podmiot As CDNHeal.Kontrahent
        Public Property NumerObcy As String = ""
        Public Property Typ As Integer
        Public Property Rejestr As String = ""
        Public Property DataDok As Date
        Public Property DataOpe As Date
        Public Property DataWys As Date
        Public Property Platnosci As Integer
        Public Property Lp As Integer
        Public Property KwotaRazem As Double
        Private _MagazynZrodlowy As String = ""

        Friend Sub New(ByVal Sesja As CDNBase.AdoSession)
            MyBase.New(Sesja)
        End Sub

        ''' <summary>The source warehouse, by its symbol; an error when the company has no such warehouse.</summary>
        Public Property MagazynZrodlowy As String
            Get
                Return _MagazynZrodlowy
            End Get
            Set(ByVal value As String)
                If Not Sesja.Dane.Root.<Magazyny>.<Magazyn>.Any(Function(m) m.@Symbol = value) Then Throw New ArgumentException("Nie znaleziono magazynu: " & value)
                _MagazynZrodlowy = value
            End Set
        End Property

        Friend Overrides Function DoXml() As XElement
            DoXml = New XElement("EwidencjaDodatkowa", VAT.Podmiot_Do_Xml(Podmiot))
            Pola_Do_Xml(Me, DoXml)
        End Function

        Friend Overrides Sub Zapisz(ByVal Dane As XDocument)
            Dane.Root.<EwidencjeDodatkowe>.Single.Add(DoXml())
        End Sub

    End Class

End Namespace
