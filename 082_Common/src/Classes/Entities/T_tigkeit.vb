' Holds the data of one record whose string properties are cut to fixed maximum lengths when
' assigned, so stored values stay within the limits of the MaxLen constants. The record's category
' is not stored but derived from Titel: InterneKategorie compares the title against the prefixes
' that the shared GetKategorieTitelPrefix returns for each category. The category constructor uses
' the same prefix list and writes its first prefix into Tätigkeit. Creation and recognition
' therefore share one mapping, and a change to the prefixes affects both.
Imports System.Data.SqlClient
Imports Classes.SqlConnection
Imports Classes.CSharedFunctions
Imports Classes.UserSettings
Namespace Classes.Entities

  Public Class Tätigkeit

    ''' <summary>
    ''' Maximum lengths applied by the matching property setters. A longer value is cut without
    ''' error; for example, a 10-character KundenNr is stored as its first 7 characters.
    ''' </summary>
    Public Const AnsprechAbteilungMaxLen As Integer = 20
    Public Const AnsprechNameMaxLen As Integer = 50
    Public Const BaustellenSuchwortMaxLen As Integer = 50
    Public Const DateiNameMaxLen As Integer = 255
    Public Const DateiNameAltMaxLen As Integer = 255
    Public Const DokuQuelleMaxLen As Integer = 1
    Public Const KundenArtMaxLen As Integer = 1
    Public Const KundenNrMaxLen As Integer = 7
    Public Const MitarbeiterMaxLen As Integer = 50
    Public Const ProjektNrMaxLen As Integer = 8
    Public Const ProjektSuchwortMaxLen As Integer = 50
    Public Const ReparaturNrMaxLen As Integer = 8
    Public Const ReparaturSuchwortMaxLen As Integer = 50
    Public Const TitelMaxLen As Integer = 50


    ''' <summary>
    ''' Backing fields start as empty strings, zero, False or Nothing, so a record from the
    ''' parameterless constructor has these values until something is assigned.
    ''' </summary>
    Private _AnsprechAbteilung As String = ""
    Private _AnsprechName As String = ""
    Private _AnsprechNr As Integer = 0
    Private _BaustellenAdr As String = ""
    Private _BaustellenNr As Integer = 0
    Private _BaustellenSuchwort As String = ""
    Private _DateiName As String = ""
    Private _DateiNameAlt As String = ""
    ''' <summary>
    ''' Datum and Uhrzeit are nullable, so Nothing means not set rather than a default date or time.
    ''' </summary>
    Private _Datum As Date? = Nothing
    Private _Direktdruck As Boolean = False
    Private _DokuQuelle As String = ""
    Private _KeinZeitstempel As Boolean = False
    Private _KundenAdr As String = ""
    Private _KundenArt As String = ""
    Private _KundenNr As String = ""
    Private _LfdNr As Integer = 0
    Private _Mitarbeiter As String = ""
    Private _ProjektNr As String = ""
    Private _ProjektSuchwort As String = ""
    Private _RecordNr As Integer = 0
    Private _RecordNrVorUmstellung As Integer = 0
    Private _ReparaturNr As String = ""
    Private _ReparaturSuchwort As String = ""
    Private _Tätigkeit As String = ""
    Private _Titel As String = ""
    Private _Uhrzeit As Date? = Nothing

    Public Property AnsprechAbteilung As String
      Get
        Return _AnsprechAbteilung
      End Get
      Set(ByVal Value As String)
        ' Left keeps at most AnsprechAbteilungMaxLen characters, and shorter values pass
        ' unchanged. The other truncating setters below follow the same pattern with their own
        ' constant.
        _AnsprechAbteilung = Left(Value, AnsprechAbteilungMaxLen)
      End Set
    End Property
    Public Property AnsprechName As String
      Get
        Return _AnsprechName
      End Get
      Set(ByVal Value As String)
        _AnsprechName = Left(Value, AnsprechNameMaxLen)
      End Set
    End Property
    Public Property AnsprechNr As Integer
      Get
        Return _AnsprechNr
      End Get
      Set(ByVal Value As Integer)
        _AnsprechNr = Value
      End Set
    End Property
    Public Property BaustellenAdr As String
      Get
        Return _BaustellenAdr
      End Get
      Set(ByVal Value As String)
        ' Addresses are stored as given, with no length limit.
        _BaustellenAdr = Value
      End Set
    End Property
    Public Property BaustellenNr As Integer
      Get
        Return _BaustellenNr
      End Get
      Set(ByVal Value As Integer)
        _BaustellenNr = Value
      End Set
    End Property
    Public Property BaustellenSuchwort As String
      Get
        Return _BaustellenSuchwort
      End Get
      Set(ByVal Value As String)
        _BaustellenSuchwort = Left(Value, BaustellenSuchwortMaxLen)
      End Set
    End Property
    Public Property DateiName As String
      Get
        Return _DateiName
      End Get
      Set(ByVal Value As String)
        _DateiName = Left(Value, DateiNameMaxLen)
      End Set
    End Property
    Public Property DateiNameAlt As String
      Get
        Return _DateiNameAlt
      End Get
      Set(ByVal Value As String)
        _DateiNameAlt = Left(Value, DateiNameAltMaxLen)
      End Set
    End Property
    Public Property Datum As Date?
      Get
        Return _Datum
      End Get
      Set(ByVal Value As Date?)
        _Datum = Value
      End Set
    End Property
    Public Property Direktdruck As Boolean
      Get
        Return _Direktdruck
      End Get
      Set(ByVal Value As Boolean)
        _Direktdruck = Value
      End Set
    End Property
    Public Property DokuQuelle As String
      Get
        Return _DokuQuelle
      End Get
      Set(ByVal Value As String)
        _DokuQuelle = Left(Value, DokuQuelleMaxLen)
      End Set
    End Property
    ''' <summary>
    ''' Derived on each read from Titel, so changing Titel changes the category. The result is Keine
    ''' when no prefix matches.
    ''' </summary>
    Public ReadOnly Property InterneKategorie As ArchivKategorie.EnumInterneKategorie
      Get

        ' Uppercasing both the title and each prefix makes the comparison ignore case, and the If
        ' turns a Nothing title into an empty one.
        Dim strTitle = If(Titel, String.Empty).ToUpper
        ' Keine is left out because its prefix list is empty and it serves as the fallback result.
        Dim enuKategorie = [Enum].GetValues(GetType(ArchivKategorie.EnumInterneKategorie)).Cast(Of ArchivKategorie.EnumInterneKategorie).ToList.Where(Function(k) k <> ArchivKategorie.EnumInterneKategorie.Keine).ToList

        ' zuerst wird geprüft, ob ArchivKategorie exact übereinstimmt
        For Each penuKat In enuKategorie
          ' Spezialfall ScanPreview:
          ' Scans werden mit Kategorie=Scan und Titel=Scan vom ScanFenster abgelegt
          ' wird der Titel mehrfach geändert, wird diese Schicht mit Kategorie=ScanPreview kopiert
          ' und der Titel in "Preview von Vorblatt" geändert.
          ' Problem: Somit wird die ScanPreview-Schicht als Scan erkannt und es wird eine neue Scan-Schicht angelegt
          ' also  ScanPreview darf nur an den Anfang des Prefix gesetzt werden, siehe DokumentenBrowser LayerEigenschaftenDlgViewModel
          If Not IsNothing(GetKategorieTitelPrefix(penuKat).FirstOrDefault(Function(strPrefix) (strTitle & " ").StartsWith(strPrefix.ToUpper & " "))) Then
            ' A prefix matches only as a whole leading word, because a space is appended to both
            ' sides. "Projekt-Rechnung 12" matches "Projekt-Rechnung", but "Projekt-Rechnungen"
            ' does not. The first category in Enum.GetValues order that has a matching prefix is
            ' returned.
            Return penuKat
          End If

        Next
        ' Reached for an empty title or for one that starts with no known prefix.
        Return ArchivKategorie.EnumInterneKategorie.Keine

      End Get
    End Property
    Public Property KeinZeitstempel As Boolean
      Get
        Return _KeinZeitstempel
      End Get
      Set(ByVal Value As Boolean)
        _KeinZeitstempel = Value
      End Set
    End Property
    Public Property KundenAdr As String
      Get
        Return _KundenAdr
      End Get
      Set(ByVal Value As String)
        _KundenAdr = Value
      End Set
    End Property
    Public Property KundenArt As String
      Get
        Return _KundenArt
      End Get
      Set(ByVal Value As String)
        _KundenArt = Left(Value, KundenArtMaxLen)
      End Set
    End Property
    Public Property KundenNr As String
      Get
        Return _KundenNr
      End Get
      Set(ByVal Value As String)
        _KundenNr = Left(Value, KundenNrMaxLen)
      End Set
    End Property
    Public Property LfdNr As Integer
      Get
        Return _LfdNr
      End Get
      Set(ByVal Value As Integer)
        _LfdNr = Value
      End Set
    End Property
    ''' <summary>
    ''' Auto-implemented and not limited in length, unlike most string properties here.
    ''' </summary>
    Public Property MachineName As String
    Public Property Mitarbeiter As String
      Get
        Return _Mitarbeiter
      End Get
      Set(ByVal Value As String)
        _Mitarbeiter = Left(Value, MitarbeiterMaxLen)
      End Set
    End Property
    Public Property ProjektNr As String
      Get
        Return _ProjektNr
      End Get
      Set(ByVal Value As String)
        _ProjektNr = Left(Value, ProjektNrMaxLen)
      End Set
    End Property
    Public Property ProjektSuchwort As String
      Get
        Return _ProjektSuchwort
      End Get
      Set(ByVal Value As String)
        _ProjektSuchwort = Left(Value, ProjektSuchwortMaxLen)
      End Set
    End Property
    Public Property RecordNr As Integer
      Get
        Return _RecordNr
      End Get
      Set(ByVal Value As Integer)
        _RecordNr = Value
      End Set
    End Property
    Public Property RecordNrVorUmstellung As Integer
      Get
        Return _RecordNrVorUmstellung
      End Get
      Set(ByVal Value As Integer)
        _RecordNrVorUmstellung = Value
      End Set
    End Property
    Public Property ReparaturNr As String
      Get
        Return _ReparaturNr
      End Get
      Set(ByVal Value As String)
        _ReparaturNr = Left(Value, ReparaturNrMaxLen)
      End Set
    End Property
    Public Property ReparaturSuchwort As String
      Get
        Return _ReparaturSuchwort
      End Get
      Set(ByVal Value As String)
        _ReparaturSuchwort = Left(Value, ReparaturSuchwortMaxLen)
      End Set
    End Property

    ''' <summary>
    ''' Inhalt Feld Tätigkeit 
    ''' Kategorieinterne Bezeichnung für Niederlassung Stralsund: Dokumentenkategorie
    ''' In Niederlassung Lübeck werden die Kategorien dem Titel vorangestellt, analog Layer Titel des Dokumentenbauken
    ''' </summary>
    Public Property Tätigkeit As String
      Get
        Return _Tätigkeit
      End Get
      Set(ByVal Value As String)
        ' Stored without truncation. The category constructor writes a prefix here and can also
        ' write Nothing.
        _Tätigkeit = Value
      End Set
    End Property
    Public Property Titel As String
      Get
        Return _Titel
      End Get
      Set(ByVal Value As String)
        ' Truncation to TitelMaxLen happens before InterneKategorie reads the title. The literal
        ' prefixes listed below are well under 50 characters, so they survive the cut.
        _Titel = Left(Value, TitelMaxLen)
      End Set
    End Property
    Public Property Uhrzeit As Date?
      Get
        Return _Uhrzeit
      End Get
      Set(ByVal Value As Date?)
        _Uhrzeit = Value
      End Set
    End Property

    ''' <summary>
    ''' Leaves every field at its initial value.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByVal penuKategorie As ArchivKategorie.EnumInterneKategorie)
      ' Rechnung gives "Projekt-Rechnung" and Telefonnotiz gives "Telefonat". For Keine the list
      ' is empty, so FirstOrDefault yields Nothing and Tätigkeit becomes Nothing. Titel is not set
      ' here, so InterneKategorie of the new record still returns Keine.
      Me.Tätigkeit = GetKategorieTitelPrefix(penuKategorie).FirstOrDefault
    End Sub

    ''' <summary>
    ''' Returns the title prefixes recognised for a category, in order of preference; the first one
    ''' is used when a record is created from a category. A new list is built on each call, so
    ''' callers may modify it without affecting later results.
    ''' </summary>
    Public Shared Function GetKategorieTitelPrefix(ByVal penuKategorie As ArchivKategorie.EnumInterneKategorie) As List(Of String)
      Dim result As New List(Of String)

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
           ArchivKategorie.EnumInterneKategorie.Subunternehmer,
           ArchivKategorie.EnumInterneKategorie.Kalkulation,
           ArchivKategorie.EnumInterneKategorie.Deckungsbeitrag
          ' These kinds exist for both project and repair, so Angebot yields "Projekt-Angebot" and
          ' "Reparatur-Angebot". The enum member name is used as text, so renaming a member
          ' changes the prefix and stops older titles from matching.
          result.Add("Projekt-" & penuKategorie.ToString)
          result.Add("Reparatur-" & penuKategorie.ToString)
        Case ArchivKategorie.EnumInterneKategorie.EFBPreisblatt
          ' Several spellings of the EFB price sheet all map to this one category, but only
          ' "Projekt-EFBPreisblatt" is written by the constructor.
          result.Add("Projekt-EFBPreisblatt")
          result.Add("Projekt-EFB221-Preisblatt")
          result.Add("Projekt-EFB222-Preisblatt")
          result.Add("Projekt-EFB223-Preisblatt")
        Case ArchivKategorie.EnumInterneKategorie.Telefonnotiz
          result.Add("Telefonat")
        Case ArchivKategorie.EnumInterneKategorie.OPMahnung
          result.Add("OP-Mahnung")
        Case ArchivKategorie.EnumInterneKategorie.Bestellung
          ' Titles starting with "Anfrage" are also recognised as Bestellung, while new records
          ' get the member name.
          result.Add(penuKategorie.ToString)
          result.Add("Anfrage")
        ' Keine gets no prefix, so it never matches a title and its constructor call yields
        ' Nothing.
        Case ArchivKategorie.EnumInterneKategorie.Keine
        Case Else
          ' All other categories use their enum member name alone as the prefix; for
          ' Telefonat-style renames an explicit Case above is needed.
          result.Add(penuKategorie.ToString)
      End Select

      Return result

    End Function

  End Class
End Namespace
