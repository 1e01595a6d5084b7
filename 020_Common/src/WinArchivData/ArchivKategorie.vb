' Holds the data of archive entries (Tätigkeit) and archive categories (ArchivKategorie), with
' most string setters cutting values to the lengths given by the public MaxLen constants. The
' internal category enum links the two classes. For an entry it is derived from the start of its
' title, matched against the prefixes from GetKategorieTitelPrefix. For a category it is parsed
' from the digits after a leading "I" in KategorieNr. The Tätigkeit constructor that takes a
' category fills the activity text from the same prefix list.
Namespace WinArchivData
''' <summary>
''' Archive entry record; most string setters turn Nothing into "" and cut the value with Left to
''' the matching MaxLen constant.
''' </summary>
Public Class Tätigkeit
    ''' <summary>
    ''' Maximum lengths applied by the setters below; a longer value is cut without notice, e.g. a
    ''' 60-character title keeps its first 50.
    ''' </summary>
    Public Const DateiNameMaxLen As Integer = 255
    Public Const DokuQuelleMaxLen As Integer = 1
    Public Const KundenArtMaxLen As Integer = 1
    Public Const KundenNrMaxLen As Integer = 7
    Public Const MitarbeiterMaxLen As Integer = 50
    Public Const PrjRepNrMaxLen As Integer = 8
    Public Const TitelMaxLen As Integer = 50

    Private _DateiName As String = ""
    Private _Datum As DateTime
    Private _DokuQuelle As String = ""
    Private _KundenAdr As String = ""
    Private _KundenArt As String = ""
    Private _KundenNr As String = ""
    Private _Mitarbeiter As String = ""
    ''' <summary>
    ''' Unlike the other string fields it has no initial value, so PrjRepNr returns Nothing until
    ''' its setter runs, which stores "" for Nothing.
    ''' </summary>
    Private _PrjRepNr As String
    Private _Projekt As Boolean
    Private _RecordNr As Integer
    Private _Titel As String = ""
    Private _Tätigkeit As String = ""

    Public Sub New()
    End Sub

    ' Read and set by 020's activity dialogs and category counts: description, category name.
    Public Property wr As String = ""
    Public Property Kategorie As String = ""

    ''' <summary>
    ''' Presets the activity text with the first title prefix of the category, e.g. Rechnung gives
    ''' "Projekt-Rechnung" and Telefonnotiz gives "Telefonat". Keine has no prefixes, so
    ''' FirstOrDefault yields Nothing and the setter stores "".
    ''' </summary>
    Public Sub New(ByVal penuKategorie As ArchivKategorie.EnumInterneKategorie)
        Me.Tätigkeit = GetKategorieTitelPrefix(penuKategorie).FirstOrDefault()
    End Sub

    Public Property DateiName() As String
        Get
            Return _DateiName
        End Get
        Set(ByVal value As String)
            _DateiName = Left(If(value, ""), DateiNameMaxLen)
        End Set
    End Property

    Public Property Datum() As DateTime
        Get
            Return _Datum
        End Get
        Set(ByVal value As DateTime)
            _Datum = value
        End Set
    End Property

    Public Property DokuQuelle() As String
        Get
            Return _DokuQuelle
        End Get
        Set(ByVal value As String)
            _DokuQuelle = Left(If(value, ""), DokuQuelleMaxLen)
        End Set
    End Property

    Public ReadOnly Property InterneKategorie As ArchivKategorie.EnumInterneKategorie
        Get
            ' The category is derived from the title each time it is read, not stored, so it
            ' follows every change of Titel.
            Dim strTitel As String = If(Me.Titel, String.Empty).ToUpper()
            ' Values come in ascending order, Preview first, and the first category with a
            ' matching prefix wins; Keine is removed because it has no prefixes and is the
            ' fallback below.
            Dim lstKategorien As List(Of ArchivKategorie.EnumInterneKategorie) = [Enum].GetValues(GetType(ArchivKategorie.EnumInterneKategorie)).Cast(Of ArchivKategorie.EnumInterneKategorie)().ToList()
            lstKategorien = lstKategorien.Where(Function(k) Not k = ArchivKategorie.EnumInterneKategorie.Keine).ToList()
            For Each enuKategorie As ArchivKategorie.EnumInterneKategorie In lstKategorien
                Dim lstPrefix As List(Of String) = GetKategorieTitelPrefix(enuKategorie)
                ' A space is appended to both title and prefix so only a whole leading word
                ' counts. "Projekt-Rechnung 4711" and a bare "Projekt-Rechnung" both match
                ' Rechnung, but "Projekt-Rechnungskopie" does not. Both sides are upper-cased
                ' before comparing.
                If Not IsNothing(lstPrefix.FirstOrDefault(Function(strPrefix) (strTitel & " ").StartsWith(strPrefix.ToUpper() & " "))) Then
                    Return enuKategorie
                End If
            Next
            ' Reached for an empty title or one that starts with no known prefix.
            Return ArchivKategorie.EnumInterneKategorie.Keine
        End Get
    End Property

    Public Property KundenAdr() As String
        Get
            Return _KundenAdr
        End Get
        Set(ByVal value As String)
            ' Stored as given, without the Nothing check or length cut the other setters apply.
            _KundenAdr = value
        End Set
    End Property

    Public Property KundenArt() As String
        Get
            Return _KundenArt
        End Get
        Set(ByVal value As String)
            _KundenArt = Left(If(value, ""), KundenArtMaxLen)
        End Set
    End Property

    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(ByVal value As String)
            _KundenNr = Left(If(value, ""), KundenNrMaxLen)
        End Set
    End Property

    Public Property Mitarbeiter() As String
        Get
            Return _Mitarbeiter
        End Get
        Set(ByVal value As String)
            _Mitarbeiter = Left(If(value, ""), MitarbeiterMaxLen)
        End Set
    End Property

    Public Property PrjRepNr() As String
        Get
            Return _PrjRepNr
        End Get
        Set(ByVal value As String)
            _PrjRepNr = Left(If(value, ""), PrjRepNrMaxLen)
        End Set
    End Property

    Public Property Projekt() As Boolean
        Get
            Return _Projekt
        End Get
        Set(ByVal value As Boolean)
            _Projekt = value
        End Set
    End Property

    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Integer)
            _RecordNr = value
        End Set
    End Property

    Public Property Titel() As String
        Get
            Return _Titel
        End Get
        Set(ByVal value As String)
            _Titel = Left(If(value, ""), TitelMaxLen)
        End Set
    End Property

    Public Property Tätigkeit() As String
        Get
            Return _Tätigkeit
        End Get
        Set(ByVal value As String)
            ' No length limit here; only Nothing is replaced by "".
            _Tätigkeit = If(value, "")
        End Set
    End Property

    Public ReadOnly Property ZusatzInfo As String
        Get
            ' Each part is followed by a "|" except the file name. Trailing separators are then
            ' trimmed and every "|" becomes a line break. Example: Mitarbeiter "MK", empty
            ' Tätigkeit, DateiName "a.pdf" gives "Mitarbeiter: MK", CRLF, "Datei: a.pdf". With
            ' only Mitarbeiter set, "Mitarbeiter: MK|" trims to one line.
            Dim strInfo As String = String.Empty
            If Not String.IsNullOrEmpty(Me.Mitarbeiter) Then
                strInfo = strInfo & "Mitarbeiter: " & Me.Mitarbeiter & "|"
            End If
            If Not String.IsNullOrEmpty(Me.Tätigkeit) Then
                strInfo = strInfo & Me.Tätigkeit & "|"
            End If
            If Not String.IsNullOrEmpty(Me.DateiName) Then
                strInfo = strInfo & "Datei: " & Me.DateiName
            End If
            ' A "|" inside the stored texts themselves is turned into a line break as well.
            Return strInfo.TrimEnd("|"c).Replace("|", vbCrLf)
        End Get
    End Property

    ''' <summary>
    ''' Builds a new list on each call with the title prefixes of a category; InterneKategorie tests
    ''' them in list order and the constructor takes the first one.
    ''' </summary>
    Public Shared Function GetKategorieTitelPrefix(ByVal penuKategorie As ArchivKategorie.EnumInterneKategorie) As List(Of String)
        Dim lstPrefix As New List(Of String)
        Select Case penuKategorie
            Case ArchivKategorie.EnumInterneKategorie.Angebot,
                 ArchivKategorie.EnumInterneKategorie.Auftragsbestätigung,
                 ArchivKategorie.EnumInterneKategorie.Arbeitsauftrag,
                 ArchivKategorie.EnumInterneKategorie.Lieferschein,
                 ArchivKategorie.EnumInterneKategorie.Rechnung,
                 ArchivKategorie.EnumInterneKategorie.Gutschrift,
                 ArchivKategorie.EnumInterneKategorie.Zeitvorgabeliste,
                 ArchivKategorie.EnumInterneKategorie.Materialauszug,
                 ArchivKategorie.EnumInterneKategorie.Einzelmaterialauflistung,
                 ArchivKategorie.EnumInterneKategorie.Aufmaßzählliste,
                 ArchivKategorie.EnumInterneKategorie.Aufmaßergebnis,
                 ArchivKategorie.EnumInterneKategorie.Kalkulation,
                 ArchivKategorie.EnumInterneKategorie.Deckungsbeitrag
                ' Project and repair documents share one category, e.g. Angebot gives
                ' "Projekt-Angebot" and "Reparatur-Angebot".
                lstPrefix.Add("Projekt-" & penuKategorie.ToString())
                lstPrefix.Add("Reparatur-" & penuKategorie.ToString())
            ' Several numbered price-sheet titles all map to this one category.
            Case ArchivKategorie.EnumInterneKategorie.EFBPreisblatt
                lstPrefix.Add("Projekt-EFBPreisblatt")
                lstPrefix.Add("Projekt-EFB221-Preisblatt")
                lstPrefix.Add("Projekt-EFB222-Preisblatt")
                lstPrefix.Add("Projekt-EFB223-Preisblatt")
            Case ArchivKategorie.EnumInterneKategorie.Telefonnotiz
                lstPrefix.Add("Telefonat")
            Case ArchivKategorie.EnumInterneKategorie.OPMahnung
                lstPrefix.Add("OP-Mahnung")
            ' Titles starting with either "Bestellung" or "Anfrage" count as this category.
            Case ArchivKategorie.EnumInterneKategorie.Bestellung
                lstPrefix.Add(penuKategorie.ToString())
                lstPrefix.Add("Anfrage")
            Case ArchivKategorie.EnumInterneKategorie.Subunternehmer
                lstPrefix.Add("Projekt-Subunternehmer-Auftrag")
                lstPrefix.Add("Projekt-Subunternehmer-Anfrage")
            ' Keine gets an empty list, which is why the constructor leaves Tätigkeit empty for
            ' it.
            Case ArchivKategorie.EnumInterneKategorie.Keine
            ' Every other value, including Preview, Beteiligtenliste and the archive values from
            ' 50 on, uses its enum name as the only prefix, e.g. "Notiz" or "Bautagebuch".
            Case Else
                lstPrefix.Add(penuKategorie.ToString())
        End Select
        Return lstPrefix
    End Function
End Class

#Region "Archiv-Kategorie-Konstante"
''' <summary>Interne Kategorien mit fixen Kategorie-IDs (I1, 2, 3 ....) </summary>
Public Class ArchivKategorie
    ''' <summary>
    ''' The numbers equal the digits after "I" in KategorieNr, which InterneKategorie parses, so
    ''' changing a value changes which stored category number maps to it.
    ''' </summary>
    Enum EnumInterneKategorie
        Keine = -1
        Preview = 0
        Angebot = 1
        Auftragsbestätigung = 2
        Arbeitsauftrag = 3
        Lieferschein = 4
        Rechnung = 5
        Gutschrift = 6
        Bestellung = 7
        Zeitvorgabeliste = 8
        Materialauszug = 9
        Einzelmaterialauflistung = 10
        Aufmaßzählliste = 11
        Aufmaßergebnis = 12
        Subunternehmer = 13
        Kalkulation = 14
        EFBPreisblatt = 15
        Deckungsbeitrag = 16
        Beteiligtenliste = 17
        'Archiv: Erst bei 50 beginnen
        Notiz = 50
        Telefonnotiz = 51
        Sprachnotiz = 52
        OPMahnung = 53
        Bild = 54
        Mail = 55
        Brief = 56
        Bautagebuch = 57
        Besuch = 58
        CAD = 59
        DokumentAusDokuApp = 60
    End Enum

    ''' <summary>
    ''' Alle is 3, the bitwise combination of Eigene and Intern; KategorieArt itself only ever
    ''' returns Keine, Eigene or Intern.
    ''' </summary>
    <Flags>
    Enum EnumKategorieArt
        Keine = 0
        Eigene = 1     'Kategorien in ARCHIV\KATEGORIEN\EIGENE
        Intern = 2        'Kategorien in ARCHIV\KATEGORIEN\INTERN\
        Alle = Intern Or Eigene    'Eigene und Interne Kategorien zusammen
    End Enum

    ''' <summary>
    ''' Alle is 3, combining Dokument and Taetigkeit, so a filter value can hold both bits.
    ''' </summary>
    <Flags>
    Public Enum EnumKategorieTyp
        Kein = 0
        Dokument = 1
        Taetigkeit = 2
        Alle = Dokument Or Taetigkeit    'Dokument und Taetigkeit zusammen
    End Enum

    ''' <summary>Tag of the tree item that shows this category (020 Main).</summary>
    Public Property TreeViewItemGUID As String = ""

    ''' <summary>
    ''' Lengths applied by the setters; a category number thus holds the kind letter plus at most
    ''' two digits.
    ''' </summary>
    Public Const KategorieNrMaxLen As Integer = 3
    Public Const TypMaxLen As Integer = 1
    Public Const BezeichnungMaxLen As Integer = 50
    Public Const DateiordnerMaxLen As Integer = 50
    Public Const IconPathMaxLen As Integer = 150

    Private _Ausblenden As Boolean = False
    Private _Bezeichnung As String = ""
    Private _Dateiordner As String = ""
    Private _IconPath As String = ""
    Private _KategorieNr As String = ""
    Private _Reihenfolge As Integer = 0
    Private _SortierungBarcodeDrucken As Integer = 0
    Private _Typ As String = ""

    Public Property Ausblenden() As Boolean
        Get
            Return _Ausblenden
        End Get
        Set(ByVal value As Boolean)
            _Ausblenden = value
        End Set
    End Property

    Public Property Bezeichnung() As String
        Get
            Return _Bezeichnung
        End Get
        Set(ByVal value As String)
            ' Longer names are cut to 50 characters without notice.
            _Bezeichnung = Left(value, BezeichnungMaxLen)
        End Set
    End Property

    Public ReadOnly Property BezeichnungAnzeigeName As String
        Get
            ' Only internal categories lose the "INT_" marker for display: "INT_Rechnung" with
            ' number "I5" shows as "Rechnung", while an own category keeps "INT_" in its name. Mid
            ' starts one past the marker, at character 5.
            If Me.KategorieArt = EnumKategorieArt.Intern AndAlso Me.Bezeichnung.StartsWith("INT_") Then
                BezeichnungAnzeigeName = Mid(Me.Bezeichnung, "INT_".Length + 1)
            Else
                BezeichnungAnzeigeName = Me.Bezeichnung
            End If
        End Get
    End Property

    Public Property Dateiordner() As String
        Get
            Return _Dateiordner
        End Get
        Set(ByVal value As String)
            _Dateiordner = Left(value, DateiordnerMaxLen)
        End Set
    End Property

    Public Property IconPath() As String
        Get
            Return _IconPath
        End Get
        Set(ByVal value As String)
            _IconPath = Left(value, IconPathMaxLen)
        End Set
    End Property

    Public ReadOnly Property InterneKategorie As EnumInterneKategorie
        Get
            ' Own categories, and numbers without a kind letter, always give Keine.
            If Me.KategorieArt = EnumKategorieArt.Intern Then
                Dim intKategorie As Integer = 0
                ' Mid from position 2 drops the leading "I": "I5" parses to 5 (Rechnung) and "I53"
                ' to 53 (OPMahnung). "I99" gives Keine because 99 is not a defined value, and
                ' "IAB" gives Keine because "AB" does not parse.
                If Integer.TryParse(Mid(Me.KategorieNr, 2), intKategorie) Then
                    If [Enum].IsDefined(GetType(EnumInterneKategorie), intKategorie) Then
                        Return CType(intKategorie, EnumInterneKategorie)
                    End If
                End If
            End If
            Return EnumInterneKategorie.Keine
        End Get
    End Property

    Public ReadOnly Property KategorieArt() As EnumKategorieArt
        Get
            ' The kind comes only from the first character of KategorieNr: "I" is internal, "E" is
            ' own, and anything else, including an empty number, gives Keine.
            If Left(Me.KategorieNr, 1) = "I" Then
                Return EnumKategorieArt.Intern
            ElseIf Left(Me.KategorieNr, 1) = "E" Then
                Return EnumKategorieArt.Eigene
            Else
                Return EnumKategorieArt.Keine
            End If
        End Get
    End Property

    Public Property KategorieNr() As String
        Get
            Return _KategorieNr
        End Get
        Set(ByVal value As String)
            _KategorieNr = Left(value, KategorieNrMaxLen)
        End Set
    End Property

    Public ReadOnly Property KategorieTyp() As EnumKategorieTyp
        Get
            ' Any value other than "T" or "D", including "L" from the region heading below, gives
            ' Kein.
            If Me.Typ = "T" Then
                Return EnumKategorieTyp.Taetigkeit
            ElseIf Me.Typ = "D" Then
                Return EnumKategorieTyp.Dokument
            Else : Return EnumKategorieTyp.Kein
            End If
        End Get
    End Property

    Public Property Reihenfolge() As Integer
        Get
            Return _Reihenfolge
        End Get
        Set(ByVal value As Integer)
            _Reihenfolge = value
        End Set
    End Property

    Public Property SortierungBarcodeDrucken() As Integer
        Get
            Return _SortierungBarcodeDrucken
        End Get
        Set(ByVal value As Integer)
            _SortierungBarcodeDrucken = value
        End Set
    End Property

#Region "Typ T = Tätigkeit, D = Dokument, L = Link (Protokoll-Feld Mitarbeiter hat Link)"
    Public Property Typ() As String
        Get
            Return _Typ
        End Get
        Set(ByVal value As String)
            ' Only the first character is kept, so "Dok" is stored as "D".
            _Typ = Left(value, TypMaxLen)
        End Set
    End Property
#End Region

End Class
#End Region

End Namespace
