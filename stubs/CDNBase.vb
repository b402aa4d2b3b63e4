' STAND-IN for Optima's CDNBase COM objects (Optima is not rebuilt here). Each company is one XML file
' in the folder named by the environment variable OPTIMA_FIRMY; a session reads that file and Save
' writes what the session added or changed back into it.
Namespace CDNBase

    Public Class Application

        Private ReadOnly Folder As String = Environment.GetEnvironmentVariable("OPTIMA_FIRMY")
        Private Zalogowany As Login

        Public Sub New()
            If Not IO.Directory.Exists(Folder & "") Then Throw New IO.DirectoryNotFoundException("Optima nie odpowiada: brak folderu firm (OPTIMA_FIRMY): " & Folder)
        End Sub

        Private Function Pliki() As String()
            Dim lista = IO.Directory.GetFiles(Folder, "*.xml")
            Array.Sort(lista, StringComparer.Ordinal)
            Return lista
        End Function

        ''' <summary>The companies that Optima holds: name and database name.</summary>
        Public Function Firmy() As Dictionary(Of String, String)
            Dim lista As New Dictionary(Of String, String)
            For Each plik In Pliki()
                Dim firma = XDocument.Load(plik).Root
                lista(firma.@Nazwa) = firma.@Baza
            Next
            Return lista
        End Function

        Public Function Login(ByVal Firma As String, ByVal Moduly As String) As Login
            For Each plik In Pliki()
                If XDocument.Load(plik).Root.@Nazwa = Firma Then
                    Zalogowany = New Login(plik)
                    Return Zalogowany
                End If
            Next
            Throw New ArgumentException("Nie znaleziono firmy: " & Firma)
        End Function

        Public Sub Logout()
            If Zalogowany IsNot Nothing Then Zalogowany.Wylogowany = True
        End Sub

    End Class

    Public Class Login

        Friend ReadOnly Plik As String
        Friend Wylogowany As Boolean

        Friend Sub New(ByVal Plik As String)
            Me.Plik = Plik
        End Sub

        Public Function CreateSession() As AdoSession
            If Wylogowany Then Throw New InvalidOperationException("Wylogowano z Optimy.")
            Return New AdoSession(Plik)
        End Function

    End Class

    Public Class AdoSession

        Private ReadOnly Plik As String
        Friend ReadOnly Rekordy As New List(Of Rekord)

        Friend Sub New(ByVal Plik As String)
            Me.Plik = Plik
        End Sub

        ''' <summary>The company as it is in its file now.</summary>
        Friend Function Dane() As XDocument
            Return XDocument.Load(Plik)
        End Function

        Public Function CreateObject(ByVal ProgId As String) As Object
            Select Case ProgId
                Case "CDN.Kontrahenci" : Return New CDNHeal.Kontrahenci With {.Sesja = Me}
                Case "CDN.FormyPlatnosci" : Return New CDNHeal.FormyPlatnosci With {.Sesja = Me}
                Case "CDN.RejestryVat" : Return New CDNRVAT.RejestryVat With {.Sesja = Me}
                Case "CDN.EwidencjeDodatkowe" : Return New CDNRVAT.EwidencjeDodatkowe With {.Sesja = Me}
            End Select
            Throw New ArgumentException("Nieznany obiekt: " & ProgId)
        End Function

        ''' <summary>Writes the records that the session added or changed; when one is refused, none is written.</summary>
        Public Sub Save()
            Dim firma = Dane()
            Dim zmienione = Rekordy.Where(Function(r) r.Oryginal Is Nothing OrElse Not XNode.DeepEquals(r.Oryginal, r.DoXml())).ToList
            For Each r In zmienione
                r.Zapisz(firma)
            Next
            firma.Save(Plik)
            For Each r In zmienione
                r.Oryginal = r.DoXml()
            Next
        End Sub

    End Class

    ''' <summary>A record of a session: its values are kept as attributes of one XML element.</summary>
    Public MustInherit Class Rekord

        Friend Sesja As AdoSession
        ''' <summary>The record as it was read or last saved; Nothing while it is new.</summary>
        Friend Oryginal As XElement

        Friend Sub New(ByVal Sesja As AdoSession)
            Me.Sesja = Sesja
            If Sesja IsNot Nothing Then Sesja.Rekordy.Add(Me)
        End Sub

        Friend MustOverride Function DoXml() As XElement
        Friend MustOverride Sub Zapisz(ByVal Dane As XDocument)

        ''' <summary>Writes the public text and number properties of an object as attributes.</summary>
        Friend Shared Sub Pola_Do_Xml(ByVal Obiekt As Object, ByVal Element As XElement)
            For Each p In Obiekt.GetType.GetProperties
                If p.PropertyType.IsValueType OrElse p.PropertyType Is GetType(String) Then Element.SetAttributeValue(p.Name, p.GetValue(Obiekt, Nothing))
            Next
        End Sub

        Friend Shared Sub Pola_Z_Xml(ByVal Obiekt As Object, ByVal Element As XElement)
            For Each p In Obiekt.GetType.GetProperties
                Dim a = Element.Attribute(p.Name)
                If a IsNot Nothing AndAlso p.CanWrite Then p.SetValue(Obiekt, Convert.ChangeType(a.Value, p.PropertyType, Globalization.CultureInfo.InvariantCulture), Nothing)
            Next
        End Sub

        ''' <summary>The first element that a filter such as "Knt_Kod = 'A''B'" or "Knt_KntID = 1" matches; an error when none does.</summary>
        Friend Shared Function Znajdz(ByVal Elementy As IEnumerable(Of XElement), ByVal Filtr As String) As XElement
            Dim m = Text.RegularExpressions.Regex.Match(Filtr, "^\s*(\w+)\s*=\s*(?:'((?:[^']|'')*)'|(\S+))\s*$")
            If Not m.Success Then Throw New ArgumentException("Błędny filtr: " & Filtr)
            Dim wartosc = If(m.Groups(2).Success, m.Groups(2).Value.Replace("''", "'"), m.Groups(3).Value)
            For Each e In Elementy
                Dim pole As String
                Select Case m.Groups(1).Value
                    Case "Knt_Kod" : pole = e.@Akronim
                    Case "Knt_GLN" : pole = e.@GLN
                    Case "Knt_Nip" : pole = e.@NIPKraj & e.@NipE
                    Case "Knt_KntID" : pole = e.@ID
                    Case "FPl_Nazwa" : pole = e.@Nazwa
                    Case Else : Throw New ArgumentException("Nieznane pole: " & m.Groups(1).Value)
                End Select
                If pole = wartosc Then Return e
            Next
            Throw New ArgumentException("Nie znaleziono rekordu: " & Filtr)
        End Function

    End Class

End Namespace
