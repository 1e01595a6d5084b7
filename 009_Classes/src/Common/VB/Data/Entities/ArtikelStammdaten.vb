' Keeps one article's master data as a set of independent properties, each backed by a private
' field and announced to listeners through the inherited OnPropertyChanged. The constructor seeds
' every field directly. After that, each write goes through that property's setter, which is the
' only path that notifies. String properties come in two kinds: bounded ones, cut to a public
' MaxLen constant, and unbounded text fields such as Langtext and Notizen, which only replace
' Nothing with an empty string. No setter reads or writes another property, so the order in which
' a caller fills an instance does not change the stored result, only the order of the events it
' raises.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Article master record. Every property setter follows the same pattern: normalise the value,
''' return early if it equals the stored one, store it, then raise PropertyChanged with the matching
''' PropertyName constant.
''' </summary>
Public Class ArtikelStammdaten
    Inherits PropertyChangedBase

    ''' <summary>
    ''' Backing fields are assigned directly, so constructing an instance raises no PropertyChanged
    ''' events and skips the setters' truncation. Every String field starts as "", so no String
    ''' getter returns Nothing until a setter runs.
    ''' </summary>
    Public Sub New()
        ' String fields get "" here because a String field left alone starts as Nothing. The
        ' value-type assignments that follow only restate the defaults those types already have,
        ' so removing one of them changes nothing, while removing a String one would let its
        ' getter return Nothing.
        _Alternativ_Artikelnummer = ""
        _Anbindungsnummer = ""
        ' Nothing on a Nullable(Of DateTime) means "no value". This differs from the Integer,
        ' Byte, Boolean and Double fields below, where Nothing becomes 0, 0.0 or False.
        _AngelegtWann = Nothing
        _AngelegtWer = ""
        _ArtikelNr = ""
        ' Nothing assigned to an Integer field is 0, so ArtikelProKarton starts at 0, not unset.
        _ArtikelProKarton = Nothing
        _BewegungWann = Nothing
        _BezugsKosten = 0.0
        _Dimensionstext = ""
        _EANNummer = ""
        _EAN_Nummer = ""
        _EmpfVK = 0.0
        _Erlöskonto = ""
        _Erstellerkürzel = ""
        _Festpreis = 0.0
        _GeändertWann = Nothing
        _GeändertWer = ""
        _GewichtProEinheit = 0.0
        _Hilfsmittel = 0.0
        _Inventurkennzeichen = Nothing
        _Inventurmenge = 0.0
        _KartonsProPalette = 0
        _Katalogseite = ""
        _KiloPreis = 0.0
        ' The literal 0 is a constant within Byte's range, so it converts to the Byte field with
        ' no runtime check. The same holds for Kupfer_Gewichtsmerker further down.
        _Kostenart = 0
        _Kupfer_Gewicht = 0.0
        _Kupfer_Gewichtsmerker = 0
        _Kupfer_Kennzahl = 0
        _Kurztext = ""
        _Lagerpreis = 0.0
        _Langtext = ""
        _Lieferkennzeichen = ""
        _ListenPreis = ""
        _Lohngruppe = Nothing
        _Lohnminuten = 0.0
        _LVNr = ""
        _MatchCode = ""
        _Materialauflistung = ""
        _Materialgruppe = Nothing
        _Mengeneinheit = ""
        _MitZuschnitt = Nothing
        _MWSt = ""
        _NettoEK = 0.0
        _Notizen = ""
        _Preiseinheit = 0
        _PreiseinheitAlt = 0
        _Provision = ""
        _Qualitätstext = ""
        _Rabatt = 0.0
        _Rabattgruppe = ""
        _RabattNichtPflegen = Nothing
        _Rechnungstext = ""
        ' RecordNr starts at 0, and 0 is also a value its setter accepts. A caller therefore
        ' cannot tell an unassigned RecordNr from one explicitly set to 0, and setting 0 on a
        ' fresh instance raises no event.
        _RecordNr = Nothing
        _Reverenznummer = ""
        _Streckenpreis = 0.0
        _Umsatz = 0.0
        ' Nothing assigned to a Double gives 0.0, so UmsatzVorjahr starts at the same value as
        ' Umsatz.
        _UmsatzVorjahr = Nothing
        _Verpackungsmenge = 0
        _Verschnitt = 0.0
        _VerschnittBezeichnung = ""
        _Verwaltung = ""
        _DatanormSatzArt = ""
        _Warengruppe = ""
        _WDMKennzeichen = Nothing
        _W_Gruppe = ""
        ' After this constructor, the three Nullable(Of DateTime) properties are the only ones
        ' that can read as having no value. Every other property returns a concrete value: "", 0,
        ' 0.0 or False.
        _ZuAbKalkulation = ""
    End Sub
    ''' <summary>
    ''' MaxLen constants have no As clause, so they take Integer from their literal. Each is the
    ''' single source of its setter's cut length, and being Public, outside code can read the same
    ''' limit the setter applies.
    ''' </summary>
    Public Const Alternativ_ArtikelnummerMaxLen = 15
    ''' <summary>
    ''' Each PropertyName string must equal the property's own name exactly, because listeners match
    ''' the changed property by this text.
    ''' </summary>
    Public Const Alternativ_ArtikelnummerPropertyName As String = "Alternativ_Artikelnummer"
    ''' <summary>
    ''' Holds at most 15 characters at all times, because the constructor writes "" and every later
    ''' write goes through Left with Alternativ_ArtikelnummerMaxLen.
    ''' </summary>
    Private _Alternativ_Artikelnummer As String
    Public Property Alternativ_Artikelnummer() As String
        Get
            ' Never returns Nothing. The constructor stores "" and the setter turns Nothing into
            ' "" before storing, so callers can use the result without a Nothing check.
            Return _Alternativ_Artikelnummer
        End Get
        Set(ByVal value As String)
            ' A Nothing value becomes "" before cutting, so the field never holds Nothing. Left
            ' keeps at most 15 characters and returns shorter strings unchanged. For example, a
            ' 20-character input keeps characters 1 to 15.
            Dim newLeft = Left(If(value, ""), Alternativ_ArtikelnummerMaxLen)
            ' Comparing after truncation means that re-setting a long value whose first 15
            ' characters match the stored text raises no event. String.Equals is ordinal and
            ' case-sensitive, so "ab" replacing "AB" does raise one.
            If String.Equals(newLeft, _Alternativ_Artikelnummer) Then Return
            ' The field is stored before notifying, so a handler that reads the property back sees
            ' the new value.
            _Alternativ_Artikelnummer = newLeft

            ' Passing the constant instead of a literal keeps the notified name in one place per
            ' property, so the text listeners compare against cannot drift between setters.
            OnPropertyChanged(Alternativ_ArtikelnummerPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' For example, an input of "ABCDEFGHIJKLMN" (14 characters) is stored as "ABCDEFGHIJKL", its
    ''' first 12.
    ''' </summary>
    Public Const AnbindungsnummerMaxLen = 12
    Public Const AnbindungsnummerPropertyName As String = "Anbindungsnummer"
    Private _Anbindungsnummer As String
    Public Property Anbindungsnummer() As String
        Get
            Return _Anbindungsnummer
        End Get
        Set(ByVal value As String)
            ' This setter cuts by the constant itself, so changing AnbindungsnummerMaxLen changes
            ' the stored length too.
            Dim newLeft = Left(If(value, ""), AnbindungsnummerMaxLen)
            ' Leading and trailing spaces are kept, not trimmed, so "A1 " and "A1" count as
            ' different values, and replacing one with the other stores the new text and raises an
            ' event.
            If String.Equals(newLeft, _Anbindungsnummer) Then Return
            _Anbindungsnummer = newLeft

            OnPropertyChanged(AnbindungsnummerPropertyName)
        End Set
    End Property

    Public Const AngelegtWannPropertyName As String = "AngelegtWann"
    Private _AngelegtWann As Nullable(Of DateTime)
    Public Property AngelegtWann() As Nullable(Of DateTime)
        Get
            Return _AngelegtWann
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' With Nullable operands, = yields Nothing when either side has no value, and If
            ' treats that as False. Setting Nothing therefore always stores and raises the event,
            ' even when the field already holds no value.
            If value = _AngelegtWann Then Return
            ' When both sides hold values, DateTime equality compares ticks only and ignores Kind.
            ' Replacing a local time with a UTC value of the same ticks is therefore treated as no
            ' change: the old Kind stays stored and no event is raised.
            _AngelegtWann = value

            OnPropertyChanged(AngelegtWannPropertyName)
        End Set
    End Property

    Public Const AngelegtWerMaxLen = 50
    Public Const AngelegtWerPropertyName As String = "AngelegtWer"
    Private _AngelegtWer As String
    Public Property AngelegtWer() As String
        Get
            Return _AngelegtWer
        End Get
        Set(ByVal value As String)
            ' For example, a 60-character name keeps its first 50, while a name of exactly 50
            ' characters is stored unchanged.
            Dim newLeft = Left(If(value, ""), AngelegtWerMaxLen)
            If String.Equals(newLeft, _AngelegtWer) Then Return
            _AngelegtWer = newLeft

            OnPropertyChanged(AngelegtWerPropertyName)
        End Set
    End Property

    Public Const ArtikelNrMaxLen = 20
    Public Const ArtikelNrPropertyName As String = "ArtikelNr"
    Private _ArtikelNr As String
    Public Property ArtikelNr() As String
        Get
            Return _ArtikelNr
        End Get
        Set(ByVal value As String)
            ' For example, a 24-character article number is stored as its first 20 characters.
            Dim newLeft = Left(If(value, ""), ArtikelNrMaxLen)
            If String.Equals(newLeft, _ArtikelNr) Then Return
            _ArtikelNr = newLeft

            OnPropertyChanged(ArtikelNrPropertyName)
        End Set
    End Property

    Public Const ArtikelProKartonPropertyName As String = "ArtikelProKarton"
    ''' <summary>
    ''' No range check applies: negative counts and very large ones are stored as given, so any
    ''' limit on this value has to be enforced by whoever calls the setter.
    ''' </summary>
    Private _ArtikelProKarton As Integer
    Public Property ArtikelProKarton() As Integer
        Get
            Return _ArtikelProKarton
        End Get
        Set(ByVal value As Integer)
            ' Integer comparison is exact, so only a different number raises the event. Setting 0
            ' on a new instance raises nothing.
            If value = _ArtikelProKarton Then Return
            _ArtikelProKarton = value

            OnPropertyChanged(ArtikelProKartonPropertyName)
        End Set
    End Property

    Public Const BewegungWannPropertyName As String = "BewegungWann"
    Private _BewegungWann As Nullable(Of DateTime)
    Public Property BewegungWann() As Nullable(Of DateTime)
        Get
            Return _BewegungWann
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            ' Follows the same Nullable rules as AngelegtWann. Setting the same date twice raises
            ' one event, while setting Nothing twice on an empty field raises two, because each
            ' comparison with Nothing counts as unequal.
            If value = _BewegungWann Then Return
            _BewegungWann = value

            OnPropertyChanged(BewegungWannPropertyName)
        End Set
    End Property

    Public Const BezugsKostenPropertyName As String = "BezugsKosten"
    Private _BezugsKosten As Double
    Public Property BezugsKosten() As Double
        Get
            Return _BezugsKosten
        End Get
        Set(ByVal value As Double)
            ' Double comparison is exact. Any bit-level difference, such as 0.1 + 0.2 against 0.3,
            ' counts as a change and raises the event. NaN never equals itself, so assigning NaN
            ' always raises it.
            If value = _BezugsKosten Then Return
            _BezugsKosten = value

            ' One event is raised per accepted change, so a caller that steps a value through 1.0,
            ' 2.0 and 3.0 causes three notifications, even if only the last value matters to it.
            OnPropertyChanged(BezugsKostenPropertyName)
        End Set
    End Property

    Public Const DimensionstextPropertyName As String = "Dimensionstext"
    Private _Dimensionstext As String
    Public Property Dimensionstext() As String
        Get
            Return _Dimensionstext
        End Get
        Set(ByVal value As String)
            ' No length limit applies here. Only Nothing is turned into "", so text of any length
            ' is kept whole.
            Dim newLeft = If(value, "")
            If String.Equals(newLeft, _Dimensionstext) Then Return
            _Dimensionstext = newLeft

            OnPropertyChanged(DimensionstextPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' For example, a 13-character input fits whole, while a 25-character one loses its last 5
    ''' characters.
    ''' </summary>
    Public Const EANNummerMaxLen = 20
    Public Const EANNummerPropertyName As String = "EANNummer"
    Private _EANNummer As String
    Public Property EANNummer() As String
        Get
            Return _EANNummer
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), EANNummerMaxLen)
            If String.Equals(newLeft, _EANNummer) Then Return
            _EANNummer = newLeft

            OnPropertyChanged(EANNummerPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' For example, an input of "12345" is stored as "123". This limit is unrelated to
    ''' EANNummerMaxLen, so the same text can fit one field whole and be cut in the other.
    ''' </summary>
    Public Const EAN_NummerMaxLen = 3
    Public Const EAN_NummerPropertyName As String = "EAN_Nummer"
    Private _EAN_Nummer As String
    Public Property EAN_Nummer() As String
        Get
            Return _EAN_Nummer
        End Get
        Set(ByVal value As String)
            ' EAN_Nummer is a separate field from EANNummer, holding at most 3 characters.
            Dim newLeft = Left(If(value, ""), EAN_NummerMaxLen)
            If String.Equals(newLeft, _EAN_Nummer) Then Return
            _EAN_Nummer = newLeft

            OnPropertyChanged(EAN_NummerPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' The constant's name starts in lower case, but its text "EmpfVK" matches the property name.
    ''' Listeners use the text.
    ''' </summary>
    Public Const empfVKPropertyName As String = "EmpfVK"
    ''' <summary>
    ''' Starts at 0.0 like the other Double fields. Setting -0.0 compares equal to 0.0, so it raises
    ''' no event and the stored value keeps its positive sign.
    ''' </summary>
    Private _EmpfVK As Double
    Public Property EmpfVK() As Double
        Get
            Return _EmpfVK
        End Get
        Set(ByVal value As Double)
            If value = _EmpfVK Then Return
            _EmpfVK = value

            OnPropertyChanged(empfVKPropertyName)
        End Set
    End Property

    Public Const ErlöskontoMaxLen = 50
    Public Const ErlöskontoPropertyName As String = "Erlöskonto"
    ''' <summary>
    ''' Held as text, so leading zeros such as those in "0815" are kept exactly, and up to 50
    ''' characters of it are stored.
    ''' </summary>
    Private _Erlöskonto As String
    Public Property Erlöskonto() As String
        Get
            Return _Erlöskonto
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), ErlöskontoMaxLen)
            If String.Equals(newLeft, _Erlöskonto) Then Return
            _Erlöskonto = newLeft

            OnPropertyChanged(ErlöskontoPropertyName)
        End Set
    End Property

    Public Const ErstellerkürzelMaxLen = 4
    Public Const ErstellerkürzelPropertyName As String = "Erstellerkürzel"
    Private _Erstellerkürzel As String
    Public Property Erstellerkürzel() As String
        Get
            Return _Erstellerkürzel
        End Get
        Set(ByVal value As String)
            ' For example, a 6-character input keeps characters 1 to 4.
            Dim newLeft = Left(If(value, ""), ErstellerkürzelMaxLen)
            ' Left counts UTF-16 code units, so a character outside the Basic Multilingual Plane,
            ' such as an emoji, uses two of the four places, and a cut at the limit can keep only
            ' half of such a pair.
            If String.Equals(newLeft, _Erstellerkürzel) Then Return
            _Erstellerkürzel = newLeft

            OnPropertyChanged(ErstellerkürzelPropertyName)
        End Set
    End Property

    Public Const FestpreisPropertyName As String = "Festpreis"
    Private _Festpreis As Double
    Public Property Festpreis() As Double
        Get
            Return _Festpreis
        End Get
        Set(ByVal value As Double)
            ' Uses the same exact comparison as BezugsKosten, so a recalculated price that differs
            ' only in its last bit still counts as a change and notifies listeners.
            If value = _Festpreis Then Return
            _Festpreis = value

            OnPropertyChanged(FestpreisPropertyName)
        End Set
    End Property

    Public Const GeändertWannPropertyName As String = "GeändertWann"
    Private _GeändertWann As Nullable(Of DateTime)
    Public Property GeändertWann() As Nullable(Of DateTime)
        Get
            Return _GeändertWann
        End Get
        Set(ByVal value As Nullable(Of DateTime))
            If value = _GeändertWann Then Return
            ' This setter updates neither AngelegtWann nor GeändertWer. Keeping the change time
            ' and the name of whoever made the change in step is left entirely to callers.
            _GeändertWann = value

            OnPropertyChanged(GeändertWannPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Uses the same 50-character limit as AngelegtWer, so a value copied from AngelegtWer into
    ''' GeändertWer is never cut any further.
    ''' </summary>
    Public Const GeändertWerMaxLen = 50
    Public Const GeändertWerPropertyName As String = "GeändertWer"
    Private _GeändertWer As String
    Public Property GeändertWer() As String
        Get
            Return _GeändertWer
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), GeändertWerMaxLen)
            If String.Equals(newLeft, _GeändertWer) Then Return
            _GeändertWer = newLeft

            OnPropertyChanged(GeändertWerPropertyName)
        End Set
    End Property

    Public Const GewichtProEinheitPropertyName As String = "GewichtProEinheit"
    ''' <summary>
    ''' No unit conversion or range check is done, so negative or zero weights are stored exactly as
    ''' given.
    ''' </summary>
    Private _GewichtProEinheit As Double
    Public Property GewichtProEinheit() As Double
        Get
            Return _GewichtProEinheit
        End Get
        Set(ByVal value As Double)
            If value = _GewichtProEinheit Then Return
            _GewichtProEinheit = value

            OnPropertyChanged(GewichtProEinheitPropertyName)
        End Set
    End Property

    Public Const HilfsmittelPropertyName As String = "Hilfsmittel"
    Private _Hilfsmittel As Double
    Public Property Hilfsmittel() As Double
        Get
            Return _Hilfsmittel
        End Get
        Set(ByVal value As Double)
            If value = _Hilfsmittel Then Return
            _Hilfsmittel = value

            OnPropertyChanged(HilfsmittelPropertyName)
        End Set
    End Property

    Public Const InventurkennzeichenPropertyName As String = "Inventurkennzeichen"
    Private _Inventurkennzeichen As Boolean
    Public Property Inventurkennzeichen() As Boolean
        Get
            Return _Inventurkennzeichen
        End Get
        Set(ByVal value As Boolean)
            ' Boolean comparison means only a real flip between True and False raises the event.
            If value = _Inventurkennzeichen Then Return
            _Inventurkennzeichen = value

            OnPropertyChanged(InventurkennzeichenPropertyName)
        End Set
    End Property

    Public Const InventurmengePropertyName As String = "Inventurmenge"
    Private _Inventurmenge As Double
    Public Property Inventurmenge() As Double
        Get
            Return _Inventurmenge
        End Get
        Set(ByVal value As Double)
            If value = _Inventurmenge Then Return
            _Inventurmenge = value

            OnPropertyChanged(InventurmengePropertyName)
        End Set
    End Property

    Public Const KartonsProPalettePropertyName As String = "KartonsProPalette"
    ''' <summary>
    ''' Independent of ArtikelProKarton: setting either one neither reads nor updates the other, and
    ''' no member of this class combines the two numbers.
    ''' </summary>
    Private _KartonsProPalette As Integer
    Public Property KartonsProPalette() As Integer
        Get
            Return _KartonsProPalette
        End Get
        Set(ByVal value As Integer)
            If value = _KartonsProPalette Then Return
            _KartonsProPalette = value

            OnPropertyChanged(KartonsProPalettePropertyName)
        End Set
    End Property

    ''' <summary>
    ''' For example, the input "S. 123-125" (10 characters) is stored as "S. 123-1", its first 8
    ''' characters.
    ''' </summary>
    Public Const KatalogseiteMaxLen = 8
    Public Const KatalogseitePropertyName As String = "Katalogseite"
    Private _Katalogseite As String
    Public Property Katalogseite() As String
        Get
            Return _Katalogseite
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), KatalogseiteMaxLen)
            If String.Equals(newLeft, _Katalogseite) Then Return
            _Katalogseite = newLeft

            OnPropertyChanged(KatalogseitePropertyName)
        End Set
    End Property

    Public Const KiloPreisPropertyName As String = "KiloPreis"
    Private _KiloPreis As Double
    Public Property KiloPreis() As Double
        Get
            Return _KiloPreis
        End Get
        Set(ByVal value As Double)
            If value = _KiloPreis Then Return
            _KiloPreis = value

            OnPropertyChanged(KiloPreisPropertyName)
        End Set
    End Property

    Public Const KostenartPropertyName As String = "Kostenart"
    ''' <summary>
    ''' Byte holds 0 to 255. A wider value has to be converted by the caller before it reaches this
    ''' setter, and VB's default checked conversion throws OverflowException outside that range.
    ''' </summary>
    Private _Kostenart As Byte
    Public Property Kostenart() As Byte
        Get
            Return _Kostenart
        End Get
        Set(ByVal value As Byte)
            If value = _Kostenart Then Return
            _Kostenart = value

            OnPropertyChanged(KostenartPropertyName)
        End Set
    End Property

    Public Const Kupfer_GewichtPropertyName As String = "Kupfer_Gewicht"
    Private _Kupfer_Gewicht As Double
    Public Property Kupfer_Gewicht() As Double
        Get
            Return _Kupfer_Gewicht
        End Get
        Set(ByVal value As Double)
            If value = _Kupfer_Gewicht Then Return
            ' Kept apart from GewichtProEinheit. The two weights are stored and reported
            ' separately, and changing one raises no event for the other.
            _Kupfer_Gewicht = value

            OnPropertyChanged(Kupfer_GewichtPropertyName)
        End Set
    End Property

    Public Const Kupfer_GewichtsmerkerPropertyName As String = "Kupfer_Gewichtsmerker"
    ''' <summary>
    ''' Same 0 to 255 range as Kostenart.
    ''' </summary>
    Private _Kupfer_Gewichtsmerker As Byte
    Public Property Kupfer_Gewichtsmerker() As Byte
        Get
            Return _Kupfer_Gewichtsmerker
        End Get
        Set(ByVal value As Byte)
            If value = _Kupfer_Gewichtsmerker Then Return
            _Kupfer_Gewichtsmerker = value

            OnPropertyChanged(Kupfer_GewichtsmerkerPropertyName)
        End Set
    End Property

    Public Const Kupfer_KennzahlPropertyName As String = "Kupfer_Kennzahl"
    ''' <summary>
    ''' An Integer, unlike the Byte Kupfer_Gewichtsmerker beside it, so it accepts negative numbers
    ''' and values above 255 without any conversion.
    ''' </summary>
    Private _Kupfer_Kennzahl As Integer
    Public Property Kupfer_Kennzahl() As Integer
        Get
            Return _Kupfer_Kennzahl
        End Get
        Set(ByVal value As Integer)
            If value = _Kupfer_Kennzahl Then Return
            _Kupfer_Kennzahl = value

            OnPropertyChanged(Kupfer_KennzahlPropertyName)
        End Set
    End Property

    Public Const KurztextMaxLen = 80
    Public Const KurztextPropertyName As String = "Kurztext"
    Private _Kurztext As String
    Public Property Kurztext() As String
        Get
            Return _Kurztext
        End Get
        Set(ByVal value As String)
            ' This setter cuts by KurztextMaxLen directly. For example, a 100-character text keeps
            ' its first 80.
            Dim newLeft = Left(If(value, ""), KurztextMaxLen)
            If String.Equals(newLeft, _Kurztext) Then Return
            _Kurztext = newLeft

            OnPropertyChanged(KurztextPropertyName)
        End Set
    End Property

    Public Const LagerpreisPropertyName As String = "Lagerpreis"
    Private _Lagerpreis As Double
    Public Property Lagerpreis() As Double
        Get
            Return _Lagerpreis
        End Get
        Set(ByVal value As Double)
            If value = _Lagerpreis Then Return
            _Lagerpreis = value

            OnPropertyChanged(LagerpreisPropertyName)
        End Set
    End Property

    Public Const LangtextPropertyName As String = "Langtext"
    Private _Langtext As String
    Public Property Langtext() As String
        Get
            Return _Langtext
        End Get
        Set(ByVal value As String)
            ' This field is stored uncut and may be any length.
            Dim newLeft = If(value, "")
            ' String.Equals first compares lengths, and only when they match does it compare the
            ' characters one by one. Re-setting an unchanged long text therefore costs a full scan
            ' but raises nothing.
            If String.Equals(newLeft, _Langtext) Then Return
            _Langtext = newLeft

            OnPropertyChanged(LangtextPropertyName)
        End Set
    End Property

    Public Const LieferkennzeichenMaxLen = 1
    Public Const LieferkennzeichenPropertyName As String = "Lieferkennzeichen"
    Private _Lieferkennzeichen As String
    Public Property Lieferkennzeichen() As String
        Get
            Return _Lieferkennzeichen
        End Get
        Set(ByVal value As String)
            ' A one-character field. Any longer input keeps only its first character, and "" stays
            ' "".
            Dim newLeft = Left(If(value, ""), LieferkennzeichenMaxLen)
            If String.Equals(newLeft, _Lieferkennzeichen) Then Return
            _Lieferkennzeichen = newLeft

            OnPropertyChanged(LieferkennzeichenPropertyName)
        End Set
    End Property

    Public Const ListenPreisMaxLen = 1
    Public Const ListenPreisPropertyName As String = "ListenPreis"
    Private _ListenPreis As String
    Public Property ListenPreis() As String
        Get
            Return _ListenPreis
        End Get
        Set(ByVal value As String)
            ' ListenPreis is a one-character String, not a number.
            Dim newLeft = Left(If(value, ""), ListenPreisMaxLen)
            If String.Equals(newLeft, _ListenPreis) Then Return
            _ListenPreis = newLeft

            OnPropertyChanged(ListenPreisPropertyName)
        End Set
    End Property

    Public Const LohngruppePropertyName As String = "Lohngruppe"
    ''' <summary>
    ''' As with RecordNr, 0 is both the starting value and a storable value, so it cannot mark a
    ''' group as unset.
    ''' </summary>
    Private _Lohngruppe As Integer
    Public Property Lohngruppe() As Integer
        Get
            Return _Lohngruppe
        End Get
        Set(ByVal value As Integer)
            If value = _Lohngruppe Then Return
            _Lohngruppe = value

            OnPropertyChanged(LohngruppePropertyName)
        End Set
    End Property

    Public Const LohnminutenPropertyName As String = "Lohnminuten"
    Private _Lohnminuten As Double
    Public Property Lohnminuten() As Double
        Get
            Return _Lohnminuten
        End Get
        Set(ByVal value As Double)
            If value = _Lohnminuten Then Return
            _Lohnminuten = value

            OnPropertyChanged(LohnminutenPropertyName)
        End Set
    End Property

    Public Const LVNrMaxLen = 3
    Public Const LVNrPropertyName As String = "LVNr"
    Private _LVNr As String
    Public Property LVNr() As String
        Get
            Return _LVNr
        End Get
        Set(ByVal value As String)
            ' For example, an input of "0042" keeps "004". A fourth character is silently dropped
            ' rather than rejected.
            Dim newLeft = Left(If(value, ""), LVNrMaxLen)
            If String.Equals(newLeft, _LVNr) Then Return
            _LVNr = newLeft

            OnPropertyChanged(LVNrPropertyName)
        End Set
    End Property

    Public Const MatchCodeMaxLen = 15
    Public Const MatchCodePropertyName As String = "MatchCode"
    Private _MatchCode As String
    Public Property MatchCode() As String
        Get
            Return _MatchCode
        End Get
        Set(ByVal value As String)
            ' Same 15-character limit as Alternativ_Artikelnummer, applied the same way. Text that
            ' differs only after the 15th character therefore compares equal once cut and raises
            ' no event.
            Dim newLeft = Left(If(value, ""), MatchCodeMaxLen)
            If String.Equals(newLeft, _MatchCode) Then Return
            _MatchCode = newLeft

            OnPropertyChanged(MatchCodePropertyName)
        End Set
    End Property

    Public Const MaterialauflistungMaxLen = 1
    Public Const MaterialauflistungPropertyName As String = "Materialauflistung"
    Private _Materialauflistung As String
    Public Property Materialauflistung() As String
        Get
            Return _Materialauflistung
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), MaterialauflistungMaxLen)
            If String.Equals(newLeft, _Materialauflistung) Then Return
            _Materialauflistung = newLeft

            OnPropertyChanged(MaterialauflistungPropertyName)
        End Set
    End Property

    Public Const MaterialgruppePropertyName As String = "Materialgruppe"
    Private _Materialgruppe As Integer
    Public Property Materialgruppe() As Integer
        Get
            Return _Materialgruppe
        End Get
        Set(ByVal value As Integer)
            If value = _Materialgruppe Then Return
            _Materialgruppe = value

            OnPropertyChanged(MaterialgruppePropertyName)
        End Set
    End Property

    Public Const MengeneinheitMaxLen = 10
    Public Const MengeneinheitPropertyName As String = "Mengeneinheit"
    Private _Mengeneinheit As String
    Public Property Mengeneinheit() As String
        Get
            Return _Mengeneinheit
        End Get
        Set(ByVal value As String)
            ' For example, the input "Quadratmeter" (12 characters) is stored as "Quadratmet", its
            ' first 10.
            Dim newLeft = Left(If(value, ""), MengeneinheitMaxLen)
            If String.Equals(newLeft, _Mengeneinheit) Then Return
            _Mengeneinheit = newLeft

            OnPropertyChanged(MengeneinheitPropertyName)
        End Set
    End Property

    Public Const MitZuschnittPropertyName As String = "MitZuschnitt"
    Private _MitZuschnitt As Boolean
    Public Property MitZuschnitt() As Boolean
        Get
            Return _MitZuschnitt
        End Get
        Set(ByVal value As Boolean)
            If value = _MitZuschnitt Then Return
            _MitZuschnitt = value

            OnPropertyChanged(MitZuschnittPropertyName)
        End Set
    End Property

    Public Const MWStMaxLen = 1
    Public Const MWStPropertyName As String = "MWSt"
    Private _MWSt As String
    Public Property MWSt() As String
        Get
            Return _MWSt
        End Get
        Set(ByVal value As String)
            ' A one-character String.
            Dim newLeft = Left(If(value, ""), MWStMaxLen)
            If String.Equals(newLeft, _MWSt) Then Return
            _MWSt = newLeft

            OnPropertyChanged(MWStPropertyName)
        End Set
    End Property

    Public Const NettoEKPropertyName As String = "NettoEK"
    Private _NettoEK As Double
    Public Property NettoEK() As Double
        Get
            Return _NettoEK
        End Get
        Set(ByVal value As Double)
            ' NettoEK is not linked to Rabatt, Lagerpreis or any other price. Each price setter
            ' writes only its own field and raises only its own event, so derived prices are never
            ' recalculated here.
            If value = _NettoEK Then Return
            _NettoEK = value

            OnPropertyChanged(NettoEKPropertyName)
        End Set
    End Property

    Public Const NotizenPropertyName As String = "Notizen"
    Private _Notizen As String
    Public Property Notizen() As String
        Get
            Return _Notizen
        End Get
        Set(ByVal value As String)
            ' This field is stored uncut and may be any length.
            Dim newLeft = If(value, "")
            If String.Equals(newLeft, _Notizen) Then Return
            _Notizen = newLeft

            OnPropertyChanged(NotizenPropertyName)
        End Set
    End Property

    Public Const PreiseinheitPropertyName As String = "Preiseinheit"
    Private _Preiseinheit As Integer
    Public Property Preiseinheit() As Integer
        Get
            Return _Preiseinheit
        End Get
        Set(ByVal value As Integer)
            ' Preiseinheit and PreiseinheitAlt are independent fields. Changing one neither
            ' updates the other nor raises its event.
            If value = _Preiseinheit Then Return
            _Preiseinheit = value

            OnPropertyChanged(PreiseinheitPropertyName)
        End Set
    End Property

    Public Const PreiseinheitAltPropertyName As String = "PreiseinheitAlt"
    Private _PreiseinheitAlt As Integer
    Public Property PreiseinheitAlt() As Integer
        Get
            Return _PreiseinheitAlt
        End Get
        Set(ByVal value As Integer)
            If value = _PreiseinheitAlt Then Return
            _PreiseinheitAlt = value

            OnPropertyChanged(PreiseinheitAltPropertyName)
        End Set
    End Property

    Public Const ProvisionMaxLen = 1
    Public Const ProvisionPropertyName As String = "Provision"
    Private _Provision As String
    Public Property Provision() As String
        Get
            Return _Provision
        End Get
        Set(ByVal value As String)
            ' A one-character String, so an input such as "10" keeps only "1", and a value that is
            ' already one character is stored as given.
            Dim newLeft = Left(If(value, ""), ProvisionMaxLen)
            If String.Equals(newLeft, _Provision) Then Return
            _Provision = newLeft

            OnPropertyChanged(ProvisionPropertyName)
        End Set
    End Property

    Public Const QualitätstextPropertyName As String = "Qualitätstext"
    Private _Qualitätstext As String
    Public Property Qualitätstext() As String
        Get
            Return _Qualitätstext
        End Get
        Set(ByVal value As String)
            ' This field is stored uncut and may be any length.
            Dim newLeft = If(value, "")
            If String.Equals(newLeft, _Qualitätstext) Then Return
            _Qualitätstext = newLeft

            OnPropertyChanged(QualitätstextPropertyName)
        End Set
    End Property

    Public Const RabattPropertyName As String = "Rabatt"
    Private _Rabatt As Double
    Public Property Rabatt() As Double
        Get
            Return _Rabatt
        End Get
        Set(ByVal value As Double)
            ' No range check: a negative or very large value is stored as given, and only an exact
            ' repeat of the current value is ignored.
            If value = _Rabatt Then Return
            _Rabatt = value

            OnPropertyChanged(RabattPropertyName)
        End Set
    End Property

    Public Const RabattgruppeMaxLen = 5
    Public Const RabattgruppePropertyName As String = "Rabattgruppe"
    Private _Rabattgruppe As String
    Public Property Rabattgruppe() As String
        Get
            Return _Rabattgruppe
        End Get
        Set(ByVal value As String)
            ' For example, the input "AB-1234" (7 characters) is stored as "AB-12", its first 5.
            Dim newLeft = Left(If(value, ""), RabattgruppeMaxLen)
            If String.Equals(newLeft, _Rabattgruppe) Then Return
            _Rabattgruppe = newLeft

            OnPropertyChanged(RabattgruppePropertyName)
        End Set
    End Property

    Public Const RabattNichtPflegenPropertyName As String = "RabattNichtPflegen"
    Private _RabattNichtPflegen As Boolean
    Public Property RabattNichtPflegen() As Boolean
        Get
            Return _RabattNichtPflegen
        End Get
        Set(ByVal value As Boolean)
            If value = _RabattNichtPflegen Then Return
            _RabattNichtPflegen = value

            OnPropertyChanged(RabattNichtPflegenPropertyName)
        End Set
    End Property

    Public Const RechnungstextPropertyName As String = "Rechnungstext"
    Private _Rechnungstext As String
    Public Property Rechnungstext() As String
        Get
            Return _Rechnungstext
        End Get
        Set(ByVal value As String)
            ' This field is stored uncut and may be any length.
            Dim newLeft = If(value, "")
            If String.Equals(newLeft, _Rechnungstext) Then Return
            _Rechnungstext = newLeft

            OnPropertyChanged(RechnungstextPropertyName)
        End Set
    End Property

    Public Const RecordNrPropertyName As String = "RecordNr"
    Private _RecordNr As Integer
    Public Property RecordNr() As Integer
        Get
            Return _RecordNr
        End Get
        Set(ByVal value As Integer)
            If value = _RecordNr Then Return
            _RecordNr = value

            OnPropertyChanged(RecordNrPropertyName)
        End Set
    End Property

    Public Const ReverenznummerMaxLen = 17
    Public Const ReverenznummerPropertyName As String = "Reverenznummer"
    Private _Reverenznummer As String
    Public Property Reverenznummer() As String
        Get
            Return _Reverenznummer
        End Get
        Set(ByVal value As String)
            ' This setter cuts by ReverenznummerMaxLen directly, so changing that constant changes
            ' the stored length.
            Dim newLeft = Left(If(value, ""), ReverenznummerMaxLen)
            If String.Equals(newLeft, _Reverenznummer) Then Return
            _Reverenznummer = newLeft

            OnPropertyChanged(ReverenznummerPropertyName)
        End Set
    End Property

    Public Const StreckenpreisPropertyName As String = "Streckenpreis"
    Private _Streckenpreis As Double
    Public Property Streckenpreis() As Double
        Get
            Return _Streckenpreis
        End Get
        Set(ByVal value As Double)
            If value = _Streckenpreis Then Return
            _Streckenpreis = value

            OnPropertyChanged(StreckenpreisPropertyName)
        End Set
    End Property

    Public Const UmsatzPropertyName As String = "Umsatz"
    Private _Umsatz As Double
    Public Property Umsatz() As Double
        Get
            Return _Umsatz
        End Get
        Set(ByVal value As Double)
            ' Setting Umsatz does not move the previous value into UmsatzVorjahr. Each of the two
            ' fields changes only through its own setter.
            If value = _Umsatz Then Return
            _Umsatz = value

            OnPropertyChanged(UmsatzPropertyName)
        End Set
    End Property

    Public Const UmsatzVorjahrPropertyName As String = "UmsatzVorjahr"
    Private _UmsatzVorjahr As Double
    Public Property UmsatzVorjahr() As Double
        Get
            Return _UmsatzVorjahr
        End Get
        Set(ByVal value As Double)
            If value = _UmsatzVorjahr Then Return
            _UmsatzVorjahr = value

            OnPropertyChanged(UmsatzVorjahrPropertyName)
        End Set
    End Property

    Public Const VerpackungsmengePropertyName As String = "Verpackungsmenge"
    Private _Verpackungsmenge As Integer
    Public Property Verpackungsmenge() As Integer
        Get
            Return _Verpackungsmenge
        End Get
        Set(ByVal value As Integer)
            If value = _Verpackungsmenge Then Return
            _Verpackungsmenge = value

            OnPropertyChanged(VerpackungsmengePropertyName)
        End Set
    End Property

    Public Const VerschnittPropertyName As String = "Verschnitt"
    Private _Verschnitt As Double
    Public Property Verschnitt() As Double
        Get
            Return _Verschnitt
        End Get
        Set(ByVal value As Double)
            If value = _Verschnitt Then Return
            _Verschnitt = value

            OnPropertyChanged(VerschnittPropertyName)
        End Set
    End Property

    Public Const VerschnittBezeichnungMaxLen = 20
    Public Const VerschnittBezeichnungPropertyName As String = "VerschnittBezeichnung"
    Private _VerschnittBezeichnung As String
    Public Property VerschnittBezeichnung() As String
        Get
            Return _VerschnittBezeichnung
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), VerschnittBezeichnungMaxLen)
            If String.Equals(newLeft, _VerschnittBezeichnung) Then Return
            _VerschnittBezeichnung = newLeft

            OnPropertyChanged(VerschnittBezeichnungPropertyName)
        End Set
    End Property

    Public Const VerwaltungMaxLen = 1
    Public Const VerwaltungPropertyName As String = "Verwaltung"
    Private _Verwaltung As String
    Public Property Verwaltung() As String
        Get
            Return _Verwaltung
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), VerwaltungMaxLen)
            If String.Equals(newLeft, _Verwaltung) Then Return
            _Verwaltung = newLeft

            OnPropertyChanged(VerwaltungPropertyName)
        End Set
    End Property

    Public Const DatanormSatzArtMaxLen = 1
    Public Const DatanormSatzArtPropertyName As String = "DatanormSatzArt"
    Private _DatanormSatzArt As String
    Public Property DatanormSatzArt() As String
        Get
            Return _DatanormSatzArt
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), DatanormSatzArtMaxLen)
            If String.Equals(newLeft, _DatanormSatzArt) Then Return
            _DatanormSatzArt = newLeft

            OnPropertyChanged(DatanormSatzArtPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Warengruppe and W_Gruppe are separate fields with different limits, 10 and 20. A
    ''' 15-character value fits W_Gruppe whole but loses its last 5 characters here.
    ''' </summary>
    Public Const WarengruppeMaxLen = 10
    Public Const WarengruppePropertyName As String = "Warengruppe"
    Private _Warengruppe As String
    Public Property Warengruppe() As String
        Get
            Return _Warengruppe
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), WarengruppeMaxLen)
            If String.Equals(newLeft, _Warengruppe) Then Return
            _Warengruppe = newLeft

            OnPropertyChanged(WarengruppePropertyName)
        End Set
    End Property

    Public Const WDMKennzeichenPropertyName As String = "WDMKennzeichen"
    Private _WDMKennzeichen As Boolean
    Public Property WDMKennzeichen() As Boolean
        Get
            Return _WDMKennzeichen
        End Get
        Set(ByVal value As Boolean)
            If value = _WDMKennzeichen Then Return
            _WDMKennzeichen = value

            OnPropertyChanged(WDMKennzeichenPropertyName)
        End Set
    End Property

    Public Const W_GruppeMaxLen = 20
    Public Const W_GruppePropertyName As String = "W_Gruppe"
    Private _W_Gruppe As String
    Public Property W_Gruppe() As String
        Get
            Return _W_Gruppe
        End Get
        Set(ByVal value As String)
            Dim newLeft = Left(If(value, ""), W_GruppeMaxLen)
            If String.Equals(newLeft, _W_Gruppe) Then Return
            _W_Gruppe = newLeft

            OnPropertyChanged(W_GruppePropertyName)
        End Set
    End Property

    Public Const ZuAbKalkulationMaxLen = 1
    Public Const ZuAbKalkulationPropertyName As String = "ZuAbKalkulation"
    Private _ZuAbKalkulation As String
    Public Property ZuAbKalkulation() As String
        Get
            Return _ZuAbKalkulation
        End Get
        Set(ByVal value As String)
            ' One character only, so an input of "AB" keeps "A". Setting "A" again afterwards
            ' raises no event, because the comparison runs on the cut value.
            Dim newLeft = Left(If(value, ""), ZuAbKalkulationMaxLen)
            If String.Equals(newLeft, _ZuAbKalkulation) Then Return
            _ZuAbKalkulation = newLeft

            OnPropertyChanged(ZuAbKalkulationPropertyName)
        End Set
    End Property

End Class
End Namespace
