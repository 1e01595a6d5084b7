' Holds one article record as a flat set of properties, each backed by a private field that starts
' as an empty string, zero, False or Nothing. Nearly every setter follows one path: string
' properties that have a MaxLen constant are first cut to that many characters with Left, the
' result is compared with the stored field, and the setter returns early when nothing changed.
' Otherwise it stores the value and calls the inherited OnPropertyChanged with the matching
' PropertyName constant, so that call happens only for a real change. The two object-valued
' properties at the end skip the comparison and always notify. No setter reads or updates another
' property, so they can be assigned in any order.
Namespace Entities
''' <summary>
''' OnPropertyChanged comes from PropertyChangedBase. Each property has a public PropertyName
''' constant holding exactly its name, so code handling a change can compare against the constant
''' instead of a literal string.
''' </summary>
Public Class Artikel
    Inherits Common.Classes.PropertyChangedBase

	''' <summary>
	''' The limit is public so other code can read the same bound. The setter silently cuts longer
	''' input instead of rejecting it.
	''' </summary>
	Public Const Alternativ_ArtikelnummerMaxLen As Integer = 15
	Public Const Alternativ_ArtikelnummerPropertyName As String = "Alternativ_Artikelnummer"
	Private _Alternativ_Artikelnummer As String = ""
	''' <summary>
	''' Worked example: assigning a 17-character string stores only its first 15 characters.
	''' Assigning the same 17-character string again cuts it to the stored text, String.Equals
	''' matches, and no notification follows.
	''' </summary>
	Public Property Alternativ_Artikelnummer As String
		Get
			Return _Alternativ_Artikelnummer
		End Get
		Set(value As String)
			' Truncation must come before the comparison. Otherwise an overlong repeat of the
			' stored text would count as a change and notify again. Strings.Left returns an empty
			' string for Nothing, so this field never holds Nothing. It throws only for a negative
			' length, which the positive constants rule out.
			Value = Left(Value, Alternativ_ArtikelnummerMaxLen)
			' The shared String.Equals compares ordinally and case-sensitively, so changing "abc"
			' to "ABC" counts as a change and notifies.
			If String.Equals(value, _Alternativ_Artikelnummer) Then
				Return
			End If
			_Alternativ_Artikelnummer = Value
			OnPropertyChanged(Alternativ_ArtikelnummerPropertyName)
		End Set
	End Property


	''' <summary>
	''' Longer input keeps only its first 12 characters, by the same truncate-compare-store order as
	''' the properties above.
	''' </summary>
	Public Const AnbindungsnummerMaxLen As Integer = 12
	Public Const AnbindungsnummerPropertyName As String = "Anbindungsnummer"
	Private _Anbindungsnummer As String = ""
	Public Property Anbindungsnummer As String
		Get
			Return _Anbindungsnummer
		End Get
		Set(value As String)
			Value = Left(Value, AnbindungsnummerMaxLen)
			If String.Equals(value, _Anbindungsnummer) Then
				Return
			End If
			_Anbindungsnummer = Value
			OnPropertyChanged(AnbindungsnummerPropertyName)
		End Set
	End Property


	Public Const AngelegtWannPropertyName As String = "AngelegtWann"
	''' <summary>
	''' Nothing means no creation time has been set. That is also the initial state.
	''' </summary>
	Private _AngelegtWann As Date? = Nothing
	Public Property AngelegtWann As Date?
		Get
			Return _AngelegtWann
		End Get
		Set(value As Date?)
			' With Date? operands, = yields Nothing when either side is Nothing, and If treats
			' that as False. So a change to or from Nothing always goes ahead, and assigning
			' Nothing while the field already is Nothing still stores it and notifies. Only two
			' equal non-Nothing dates take the early return.
			If value = _AngelegtWann Then
				Return
			End If
			_AngelegtWann = value
			OnPropertyChanged(AngelegtWannPropertyName)
		End Set
	End Property


	''' <summary>
	''' The same 50-character limit as GeändertWer. Each of the two is cut independently.
	''' </summary>
	Public Const AngelegtWerMaxLen As Integer = 50
	Public Const AngelegtWerPropertyName As String = "AngelegtWer"
	Private _AngelegtWer As String = ""
	Public Property AngelegtWer As String
		Get
			Return _AngelegtWer
		End Get
		Set(value As String)
			Value = Left(Value, AngelegtWerMaxLen)
			If String.Equals(value, _AngelegtWer) Then
				Return
			End If
			_AngelegtWer = Value
			OnPropertyChanged(AngelegtWerPropertyName)
		End Set
	End Property


	''' <summary>
	''' At most 20 characters are kept. A 25-character number keeps only its first 20, so two inputs
	''' that differ only after character 20 end up equal.
	''' </summary>
	Public Const ArtikelNrMaxLen As Integer = 20
	Public Const ArtikelNrPropertyName As String = "ArtikelNr"
	Private _ArtikelNr As String = ""
	Public Property ArtikelNr As String
		Get
			Return _ArtikelNr
		End Get
		Set(value As String)
			Value = Left(Value, ArtikelNrMaxLen)
			If String.Equals(value, _ArtikelNr) Then
				Return
			End If
			_ArtikelNr = Value
			OnPropertyChanged(ArtikelNrPropertyName)
		End Set
	End Property


	Public Const ArtikelProKartonPropertyName As String = "ArtikelProKarton"
	''' <summary>
	''' The value is not range-checked: zero and negative counts are stored as given.
	''' </summary>
	Private _ArtikelProKarton As Integer = 0
	Public Property ArtikelProKarton As Integer
		Get
			Return _ArtikelProKarton
		End Get
		Set(value As Integer)
			If value = _ArtikelProKarton Then
				Return
			End If
			_ArtikelProKarton = value
			OnPropertyChanged(ArtikelProKartonPropertyName)
		End Set
	End Property


	Public Const BewegungWannPropertyName As String = "BewegungWann"
	Private _BewegungWann As Date? = Nothing
	Public Property BewegungWann As Date?
		Get
			Return _BewegungWann
		End Get
		Set(value As Date?)
			' This guard behaves like the AngelegtWann guard: Nothing on either side always passes
			' through to the store and notification.
			If value = _BewegungWann Then
				Return
			End If
			_BewegungWann = value
			OnPropertyChanged(BewegungWannPropertyName)
		End Set
	End Property


	Public Const BezugsKostenPropertyName As String = "BezugsKosten"
	Private _BezugsKosten As Double = 0R
	Public Property BezugsKosten As Double
		Get
			Return _BezugsKosten
		End Get
		Set(value As Double)
			' Doubles are compared exactly. 0.1 + 0.2 is not exactly 0.3, so assigning one after
			' the other notifies. Double.NaN never equals itself, so assigning NaN notifies every
			' time. No rounding or range check is applied.
			If value = _BezugsKosten Then
				Return
			End If
			_BezugsKosten = value
			OnPropertyChanged(BezugsKostenPropertyName)
		End Set
	End Property


	''' <summary>
	''' There is no MaxLen constant here, so text of any length is stored unchanged.
	''' </summary>
	Public Const DimensionstextPropertyName As String = "Dimensionstext"
	Private _Dimensionstext As String = ""
	Public Property Dimensionstext As String
		Get
			Return _Dimensionstext
		End Get
		Set(value As String)
			' VB's string = treats Nothing and "" as equal, so assigning Nothing while the field
			' is "" returns early. If the field holds other text, Nothing is stored as is, and the
			' getter can then return Nothing, unlike the truncated properties.
			If value = _Dimensionstext Then
				Return
			End If
			_Dimensionstext = value
			OnPropertyChanged(DimensionstextPropertyName)
		End Set
	End Property


	''' <summary>
	''' EANNummer keeps up to 20 characters. The separate EAN_Nummer below keeps only 3, so the same
	''' input "1234567890123" is stored whole here but as "123" there.
	''' </summary>
	Public Const EANNummerMaxLen As Integer = 20
	Public Const EANNummerPropertyName As String = "EANNummer"
	Private _EANNummer As String = ""
	Public Property EANNummer As String
		Get
			Return _EANNummer
		End Get
		Set(value As String)
			Value = Left(Value, EANNummerMaxLen)
			If String.Equals(value, _EANNummer) Then
				Return
			End If
			_EANNummer = Value
			OnPropertyChanged(EANNummerPropertyName)
		End Set
	End Property


	''' <summary>
	''' This property is independent of EANNummer. Assigning one never changes the other.
	''' </summary>
	Public Const EAN_NummerMaxLen As Integer = 3
	Public Const EAN_NummerPropertyName As String = "EAN_Nummer"
	Private _EAN_Nummer As String = ""
	Public Property EAN_Nummer As String
		Get
			Return _EAN_Nummer
		End Get
		Set(value As String)
			Value = Left(Value, EAN_NummerMaxLen)
			If String.Equals(value, _EAN_Nummer) Then
				Return
			End If
			_EAN_Nummer = Value
			OnPropertyChanged(EAN_NummerPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to 50 characters before the comparison.
	''' </summary>
	Public Const ErlöskontoMaxLen As Integer = 50
	Public Const ErlöskontoPropertyName As String = "Erlöskonto"
	Private _Erlöskonto As String = ""
	Public Property Erlöskonto As String
		Get
			Return _Erlöskonto
		End Get
		Set(value As String)
			Value = Left(Value, ErlöskontoMaxLen)
			If String.Equals(value, _Erlöskonto) Then
				Return
			End If
			_Erlöskonto = Value
			OnPropertyChanged(ErlöskontoPropertyName)
		End Set
	End Property


	''' <summary>
	''' Worked example: "ABCDE" is stored as "ABCD", and a later assignment of "ABCDX" also cuts to
	''' "ABCD", so it is treated as unchanged.
	''' </summary>
	Public Const ErstellerkürzelMaxLen As Integer = 4
	Public Const ErstellerkürzelPropertyName As String = "Erstellerkürzel"
	Private _Erstellerkürzel As String = ""
	Public Property Erstellerkürzel As String
		Get
			Return _Erstellerkürzel
		End Get
		Set(value As String)
			Value = Left(Value, ErstellerkürzelMaxLen)
			If String.Equals(value, _Erstellerkürzel) Then
				Return
			End If
			_Erstellerkürzel = Value
			OnPropertyChanged(ErstellerkürzelPropertyName)
		End Set
	End Property


	Public Const FestpreisPropertyName As String = "Festpreis"
	Private _Festpreis As Double = 0R
	Public Property Festpreis As Double
		Get
			Return _Festpreis
		End Get
		Set(value As Double)
			' Exact Double comparison applies here too. Repeating the same value is silent, while
			' a tiny rounding difference notifies.
			If value = _Festpreis Then
				Return
			End If
			_Festpreis = value
			OnPropertyChanged(FestpreisPropertyName)
		End Set
	End Property


	Public Const GeändertWannPropertyName As String = "GeändertWann"
	Private _GeändertWann As Date? = Nothing
	Public Property GeändertWann As Date?
		Get
			Return _GeändertWann
		End Get
		Set(value As Date?)
			' Nothing on either side skips the early return, as with the other Date? properties.
			If value = _GeändertWann Then
				Return
			End If
			_GeändertWann = value
			OnPropertyChanged(GeändertWannPropertyName)
		End Set
	End Property


	''' <summary>
	''' The limit matches AngelegtWer's, so the two user fields can hold text of the same maximum
	''' length.
	''' </summary>
	Public Const GeändertWerMaxLen As Integer = 50
	Public Const GeändertWerPropertyName As String = "GeändertWer"
	Private _GeändertWer As String = ""
	Public Property GeändertWer As String
		Get
			Return _GeändertWer
		End Get
		Set(value As String)
			Value = Left(Value, GeändertWerMaxLen)
			If String.Equals(value, _GeändertWer) Then
				Return
			End If
			_GeändertWer = Value
			OnPropertyChanged(GeändertWerPropertyName)
		End Set
	End Property


	Public Const GewichtProEinheitPropertyName As String = "GewichtProEinheit"
	Private _GewichtProEinheit As Double = 0R
	Public Property GewichtProEinheit As Double
		Get
			Return _GewichtProEinheit
		End Get
		Set(value As Double)
			If value = _GewichtProEinheit Then
				Return
			End If
			_GewichtProEinheit = value
			OnPropertyChanged(GewichtProEinheitPropertyName)
		End Set
	End Property


	Public Const HilfsmittelPropertyName As String = "Hilfsmittel"
	Private _Hilfsmittel As Double = 0R
	Public Property Hilfsmittel As Double
		Get
			Return _Hilfsmittel
		End Get
		Set(value As Double)
			If value = _Hilfsmittel Then
				Return
			End If
			_Hilfsmittel = value
			OnPropertyChanged(HilfsmittelPropertyName)
		End Set
	End Property


	Public Const InventurkennzeichenPropertyName As String = "Inventurkennzeichen"
	''' <summary>
	''' A Boolean can only flip, so every assignment either returns early or toggles the flag and
	''' notifies.
	''' </summary>
	Private _Inventurkennzeichen As Boolean = False
	Public Property Inventurkennzeichen As Boolean
		Get
			Return _Inventurkennzeichen
		End Get
		Set(value As Boolean)
			If value = _Inventurkennzeichen Then
				Return
			End If
			_Inventurkennzeichen = value
			OnPropertyChanged(InventurkennzeichenPropertyName)
		End Set
	End Property


	Public Const InventurmengePropertyName As String = "Inventurmenge"
	''' <summary>
	''' The quantity is a Double. Fractional amounts are kept exactly as assigned, and the
	''' comparison is exact.
	''' </summary>
	Private _Inventurmenge As Double = 0R
	Public Property Inventurmenge As Double
		Get
			Return _Inventurmenge
		End Get
		Set(value As Double)
			If value = _Inventurmenge Then
				Return
			End If
			_Inventurmenge = value
			OnPropertyChanged(InventurmengePropertyName)
		End Set
	End Property


	Public Const KartonsProPalettePropertyName As String = "KartonsProPalette"
	''' <summary>
	''' No relation to ArtikelProKarton is enforced or derived. Both are stored independently, and
	''' neither setter recalculates anything.
	''' </summary>
	Private _KartonsProPalette As Integer = 0
	Public Property KartonsProPalette As Integer
		Get
			Return _KartonsProPalette
		End Get
		Set(value As Integer)
			If value = _KartonsProPalette Then
				Return
			End If
			_KartonsProPalette = value
			OnPropertyChanged(KartonsProPalettePropertyName)
		End Set
	End Property


	''' <summary>
	''' At most 8 characters are kept.
	''' </summary>
	Public Const KatalogseiteMaxLen As Integer = 8
	Public Const KatalogseitePropertyName As String = "Katalogseite"
	Private _Katalogseite As String = ""
	Public Property Katalogseite As String
		Get
			Return _Katalogseite
		End Get
		Set(value As String)
			Value = Left(Value, KatalogseiteMaxLen)
			If String.Equals(value, _Katalogseite) Then
				Return
			End If
			_Katalogseite = Value
			OnPropertyChanged(KatalogseitePropertyName)
		End Set
	End Property


	Public Const KiloPreisPropertyName As String = "KiloPreis"
	Private _KiloPreis As Double = 0R
	Public Property KiloPreis As Double
		Get
			Return _KiloPreis
		End Get
		Set(value As Double)
			If value = _KiloPreis Then
				Return
			End If
			_KiloPreis = value
			OnPropertyChanged(KiloPreisPropertyName)
		End Set
	End Property


	Public Const KostenartPropertyName As String = "Kostenart"
	''' <summary>
	''' Byte holds only 0 to 255. A value outside that range fails when the caller converts it to
	''' Byte, before this setter runs.
	''' </summary>
	Private _Kostenart As Byte = 0
	Public Property Kostenart As Byte
		Get
			Return _Kostenart
		End Get
		Set(value As Byte)
			If value = _Kostenart Then
				Return
			End If
			_Kostenart = value
			OnPropertyChanged(KostenartPropertyName)
		End Set
	End Property


	Public Const Kupfer_GewichtPropertyName As String = "Kupfer_Gewicht"
	Private _Kupfer_Gewicht As Double = 0R
	Public Property Kupfer_Gewicht As Double
		Get
			Return _Kupfer_Gewicht
		End Get
		Set(value As Double)
			If value = _Kupfer_Gewicht Then
				Return
			End If
			_Kupfer_Gewicht = value
			OnPropertyChanged(Kupfer_GewichtPropertyName)
		End Set
	End Property


	Public Const Kupfer_GewichtsmerkerPropertyName As String = "Kupfer_Gewichtsmerker"
	''' <summary>
	''' This is also a Byte, so the same 0 to 255 limit and caller-side conversion failure apply.
	''' </summary>
	Private _Kupfer_Gewichtsmerker As Byte = 0
	Public Property Kupfer_Gewichtsmerker As Byte
		Get
			Return _Kupfer_Gewichtsmerker
		End Get
		Set(value As Byte)
			If value = _Kupfer_Gewichtsmerker Then
				Return
			End If
			_Kupfer_Gewichtsmerker = value
			OnPropertyChanged(Kupfer_GewichtsmerkerPropertyName)
		End Set
	End Property


	Public Const Kupfer_KennzahlPropertyName As String = "Kupfer_Kennzahl"
	''' <summary>
	''' A plain Integer with no range check. The default of 0 is indistinguishable from an
	''' explicitly assigned 0.
	''' </summary>
	Private _Kupfer_Kennzahl As Integer = 0
	Public Property Kupfer_Kennzahl As Integer
		Get
			Return _Kupfer_Kennzahl
		End Get
		Set(value As Integer)
			If value = _Kupfer_Kennzahl Then
				Return
			End If
			_Kupfer_Kennzahl = value
			OnPropertyChanged(Kupfer_KennzahlPropertyName)
		End Set
	End Property


	''' <summary>
	''' The longest truncated field. Input beyond 80 characters is dropped without warning.
	''' </summary>
	Public Const KurztextMaxLen As Integer = 80
	Public Const KurztextPropertyName As String = "Kurztext"
	Private _Kurztext As String = ""
	Public Property Kurztext As String
		Get
			Return _Kurztext
		End Get
		Set(value As String)
			Value = Left(Value, KurztextMaxLen)
			If String.Equals(value, _Kurztext) Then
				Return
			End If
			_Kurztext = Value
			OnPropertyChanged(KurztextPropertyName)
		End Set
	End Property


	Public Const LagerpreisPropertyName As String = "Lagerpreis"
	Private _Lagerpreis As Double = 0R
	Public Property Lagerpreis As Double
		Get
			Return _Lagerpreis
		End Get
		Set(value As Double)
			If value = _Lagerpreis Then
				Return
			End If
			_Lagerpreis = value
			OnPropertyChanged(LagerpreisPropertyName)
		End Set
	End Property


	''' <summary>
	''' No MaxLen, so the Nothing-versus-"" behaviour of the = operator described for Dimensionstext
	''' applies here as well.
	''' </summary>
	Public Const LangtextPropertyName As String = "Langtext"
	Private _Langtext As String = ""
	Public Property Langtext As String
		Get
			Return _Langtext
		End Get
		Set(value As String)
			If value = _Langtext Then
				Return
			End If
			_Langtext = value
			OnPropertyChanged(LangtextPropertyName)
		End Set
	End Property


	''' <summary>
	''' With a limit of 1, only the first character survives: "JA" is stored as "J", and assigning
	''' "JN" afterwards is treated as unchanged.
	''' </summary>
	Public Const LieferkennzeichenMaxLen As Integer = 1
	Public Const LieferkennzeichenPropertyName As String = "Lieferkennzeichen"
	Private _Lieferkennzeichen As String = ""
	Public Property Lieferkennzeichen As String
		Get
			Return _Lieferkennzeichen
		End Get
		Set(value As String)
			Value = Left(Value, LieferkennzeichenMaxLen)
			If String.Equals(value, _Lieferkennzeichen) Then
				Return
			End If
			_Lieferkennzeichen = Value
			OnPropertyChanged(LieferkennzeichenPropertyName)
		End Set
	End Property


	''' <summary>
	''' This is a String cut to a single character, not a numeric amount. Assigning "12.50" stores
	''' "1".
	''' </summary>
	Public Const ListenPreisMaxLen As Integer = 1
	Public Const ListenPreisPropertyName As String = "ListenPreis"
	Private _ListenPreis As String = ""
	Public Property ListenPreis As String
		Get
			Return _ListenPreis
		End Get
		Set(value As String)
			Value = Left(Value, ListenPreisMaxLen)
			If String.Equals(value, _ListenPreis) Then
				Return
			End If
			_ListenPreis = Value
			OnPropertyChanged(ListenPreisPropertyName)
		End Set
	End Property


	Public Const LohngruppePropertyName As String = "Lohngruppe"
	Private _Lohngruppe As Integer = 0
	Public Property Lohngruppe As Integer
		Get
			Return _Lohngruppe
		End Get
		Set(value As Integer)
			If value = _Lohngruppe Then
				Return
			End If
			_Lohngruppe = value
			OnPropertyChanged(LohngruppePropertyName)
		End Set
	End Property


	Public Const LohnminutenPropertyName As String = "Lohnminuten"
	''' <summary>
	''' Stored as a Double, so fractional minutes are kept exactly as assigned.
	''' </summary>
	Private _Lohnminuten As Double = 0R
	Public Property Lohnminuten As Double
		Get
			Return _Lohnminuten
		End Get
		Set(value As Double)
			If value = _Lohnminuten Then
				Return
			End If
			_Lohnminuten = value
			OnPropertyChanged(LohnminutenPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to 3 characters: "12345" becomes "123".
	''' </summary>
	Public Const LVNrMaxLen As Integer = 3
	Public Const LVNrPropertyName As String = "LVNr"
	Private _LVNr As String = ""
	Public Property LVNr As String
		Get
			Return _LVNr
		End Get
		Set(value As String)
			Value = Left(Value, LVNrMaxLen)
			If String.Equals(value, _LVNr) Then
				Return
			End If
			_LVNr = Value
			OnPropertyChanged(LVNrPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to 15 characters before the comparison.
	''' </summary>
	Public Const MatchCodeMaxLen As Integer = 15
	Public Const MatchCodePropertyName As String = "MatchCode"
	Private _MatchCode As String = ""
	Public Property MatchCode As String
		Get
			Return _MatchCode
		End Get
		Set(value As String)
			Value = Left(Value, MatchCodeMaxLen)
			If String.Equals(value, _MatchCode) Then
				Return
			End If
			_MatchCode = Value
			OnPropertyChanged(MatchCodePropertyName)
		End Set
	End Property


	''' <summary>
	''' Only the first character is kept, as with the other one-character fields.
	''' </summary>
	Public Const MaterialauflistungMaxLen As Integer = 1
	Public Const MaterialauflistungPropertyName As String = "Materialauflistung"
	Private _Materialauflistung As String = ""
	Public Property Materialauflistung As String
		Get
			Return _Materialauflistung
		End Get
		Set(value As String)
			Value = Left(Value, MaterialauflistungMaxLen)
			If String.Equals(value, _Materialauflistung) Then
				Return
			End If
			_Materialauflistung = Value
			OnPropertyChanged(MaterialauflistungPropertyName)
		End Set
	End Property


	Public Const MaterialgruppePropertyName As String = "Materialgruppe"
	Private _Materialgruppe As Integer = 0
	Public Property Materialgruppe As Integer
		Get
			Return _Materialgruppe
		End Get
		Set(value As Integer)
			If value = _Materialgruppe Then
				Return
			End If
			_Materialgruppe = value
			OnPropertyChanged(MaterialgruppePropertyName)
		End Set
	End Property


	''' <summary>
	''' At most 10 characters are kept.
	''' </summary>
	Public Const MengeneinheitMaxLen As Integer = 10
	Public Const MengeneinheitPropertyName As String = "Mengeneinheit"
	Private _Mengeneinheit As String = ""
	Public Property Mengeneinheit As String
		Get
			Return _Mengeneinheit
		End Get
		Set(value As String)
			Value = Left(Value, MengeneinheitMaxLen)
			If String.Equals(value, _Mengeneinheit) Then
				Return
			End If
			_Mengeneinheit = Value
			OnPropertyChanged(MengeneinheitPropertyName)
		End Set
	End Property


	Public Const MitZuschnittPropertyName As String = "MitZuschnitt"
	Private _MitZuschnitt As Boolean = False
	Public Property MitZuschnitt As Boolean
		Get
			Return _MitZuschnitt
		End Get
		Set(value As Boolean)
			If value = _MitZuschnitt Then
				Return
			End If
			_MitZuschnitt = value
			OnPropertyChanged(MitZuschnittPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to a single character: "19" is stored as "1".
	''' </summary>
	Public Const MWStMaxLen As Integer = 1
	Public Const MWStPropertyName As String = "MWSt"
	Private _MWSt As String = ""
	Public Property MWSt As String
		Get
			Return _MWSt
		End Get
		Set(value As String)
			Value = Left(Value, MWStMaxLen)
			If String.Equals(value, _MWSt) Then
				Return
			End If
			_MWSt = Value
			OnPropertyChanged(MWStPropertyName)
		End Set
	End Property


	Public Const NettoEKPropertyName As String = "NettoEK"
	Private _NettoEK As Double = 0R
	Public Property NettoEK As Double
		Get
			Return _NettoEK
		End Get
		Set(value As Double)
			If value = _NettoEK Then
				Return
			End If
			_NettoEK = value
			OnPropertyChanged(NettoEKPropertyName)
		End Set
	End Property


	Public Const NotizenPropertyName As String = "Notizen"
	Private _Notizen As String = ""
	''' <summary>
	''' No MaxLen, so input is stored at full length, and Nothing can be stored once the field holds
	''' non-empty text.
	''' </summary>
	Public Property Notizen As String
		Get
			Return _Notizen
		End Get
		Set(value As String)
			If value = _Notizen Then
				Return
			End If
			_Notizen = value
			OnPropertyChanged(NotizenPropertyName)
		End Set
	End Property


	Public Const PreiseinheitPropertyName As String = "Preiseinheit"
	Private _Preiseinheit As Integer = 0
	''' <summary>
	''' Zero is both the default and an accepted value. The setter does not guard against it.
	''' </summary>
	Public Property Preiseinheit As Integer
		Get
			Return _Preiseinheit
		End Get
		Set(value As Integer)
			If value = _Preiseinheit Then
				Return
			End If
			_Preiseinheit = value
			OnPropertyChanged(PreiseinheitPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to a single character.
	''' </summary>
	Public Const ProvisionMaxLen As Integer = 1
	Public Const ProvisionPropertyName As String = "Provision"
	Private _Provision As String = ""
	Public Property Provision As String
		Get
			Return _Provision
		End Get
		Set(value As String)
			Value = Left(Value, ProvisionMaxLen)
			If String.Equals(value, _Provision) Then
				Return
			End If
			_Provision = Value
			OnPropertyChanged(ProvisionPropertyName)
		End Set
	End Property


	Public Const QualitätstextPropertyName As String = "Qualitätstext"
	Private _Qualitätstext As String = ""
	''' <summary>
	''' Untruncated text, with the same Nothing handling as the other unlimited string properties.
	''' </summary>
	Public Property Qualitätstext As String
		Get
			Return _Qualitätstext
		End Get
		Set(value As String)
			If value = _Qualitätstext Then
				Return
			End If
			_Qualitätstext = value
			OnPropertyChanged(QualitätstextPropertyName)
		End Set
	End Property


	Public Const RabattPropertyName As String = "Rabatt"
	Private _Rabatt As Double = 0R
	''' <summary>
	''' Exact Double comparison. Any fractional difference notifies.
	''' </summary>
	Public Property Rabatt As Double
		Get
			Return _Rabatt
		End Get
		Set(value As Double)
			If value = _Rabatt Then
				Return
			End If
			_Rabatt = value
			OnPropertyChanged(RabattPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to 5 characters: "ABCDEF" becomes "ABCDE".
	''' </summary>
	Public Const RabattgruppeMaxLen As Integer = 5
	Public Const RabattgruppePropertyName As String = "Rabattgruppe"
	Private _Rabattgruppe As String = ""
	Public Property Rabattgruppe As String
		Get
			Return _Rabattgruppe
		End Get
		Set(value As String)
			Value = Left(Value, RabattgruppeMaxLen)
			If String.Equals(value, _Rabattgruppe) Then
				Return
			End If
			_Rabattgruppe = Value
			OnPropertyChanged(RabattgruppePropertyName)
		End Set
	End Property


	Public Const RechnungstextPropertyName As String = "Rechnungstext"
	Private _Rechnungstext As String = ""
	''' <summary>
	''' Unlimited text, compared with VB's = operator rather than String.Equals.
	''' </summary>
	Public Property Rechnungstext As String
		Get
			Return _Rechnungstext
		End Get
		Set(value As String)
			If value = _Rechnungstext Then
				Return
			End If
			_Rechnungstext = value
			OnPropertyChanged(RechnungstextPropertyName)
		End Set
	End Property


	Public Const RecordNrPropertyName As String = "RecordNr"
	Private _RecordNr As Integer = 0
	''' <summary>
	''' The setter treats this like any other field: it can be reassigned freely, and a change
	''' notifies.
	''' </summary>
	Public Property RecordNr As Integer
		Get
			Return _RecordNr
		End Get
		Set(value As Integer)
			If value = _RecordNr Then
				Return
			End If
			_RecordNr = value
			OnPropertyChanged(RecordNrPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input beyond 17 characters is dropped before the comparison.
	''' </summary>
	Public Const ReverenznummerMaxLen As Integer = 17
	Public Const ReverenznummerPropertyName As String = "Reverenznummer"
	Private _Reverenznummer As String = ""
	Public Property Reverenznummer As String
		Get
			Return _Reverenznummer
		End Get
		Set(value As String)
			Value = Left(Value, ReverenznummerMaxLen)
			If String.Equals(value, _Reverenznummer) Then
				Return
			End If
			_Reverenznummer = Value
			OnPropertyChanged(ReverenznummerPropertyName)
		End Set
	End Property


	Public Const StreckenpreisPropertyName As String = "Streckenpreis"
	Private _Streckenpreis As Double = 0R
	Public Property Streckenpreis As Double
		Get
			Return _Streckenpreis
		End Get
		Set(value As Double)
			If value = _Streckenpreis Then
				Return
			End If
			_Streckenpreis = value
			OnPropertyChanged(StreckenpreisPropertyName)
		End Set
	End Property


	Public Const UmsatzPropertyName As String = "Umsatz"
	Private _Umsatz As Double = 0R
	Public Property Umsatz As Double
		Get
			Return _Umsatz
		End Get
		Set(value As Double)
			If value = _Umsatz Then
				Return
			End If
			_Umsatz = value
			OnPropertyChanged(UmsatzPropertyName)
		End Set
	End Property


	Public Const UmsatzVorjahrPropertyName As String = "UmsatzVorjahr"
	Private _UmsatzVorjahr As Double = 0R
	''' <summary>
	''' Stored separately from Umsatz. Neither setter moves a value into the other.
	''' </summary>
	Public Property UmsatzVorjahr As Double
		Get
			Return _UmsatzVorjahr
		End Get
		Set(value As Double)
			If value = _UmsatzVorjahr Then
				Return
			End If
			_UmsatzVorjahr = value
			OnPropertyChanged(UmsatzVorjahrPropertyName)
		End Set
	End Property


	Public Const VerpackungsmengePropertyName As String = "Verpackungsmenge"
	Private _Verpackungsmenge As Integer = 0
	''' <summary>
	''' An Integer with no range check. Zero and negative values are accepted.
	''' </summary>
	Public Property Verpackungsmenge As Integer
		Get
			Return _Verpackungsmenge
		End Get
		Set(value As Integer)
			If value = _Verpackungsmenge Then
				Return
			End If
			_Verpackungsmenge = value
			OnPropertyChanged(VerpackungsmengePropertyName)
		End Set
	End Property


	Public Const VerschnittPropertyName As String = "Verschnitt"
	Private _Verschnitt As Double = 0R
	Public Property Verschnitt As Double
		Get
			Return _Verschnitt
		End Get
		Set(value As Double)
			If value = _Verschnitt Then
				Return
			End If
			_Verschnitt = value
			OnPropertyChanged(VerschnittPropertyName)
		End Set
	End Property


	''' <summary>
	''' At most 20 characters are kept. This text is not linked to the numeric Verschnitt value.
	''' </summary>
	Public Const VerschnittBezeichnungMaxLen As Integer = 20
	Public Const VerschnittBezeichnungPropertyName As String = "VerschnittBezeichnung"
	Private _VerschnittBezeichnung As String = ""
	Public Property VerschnittBezeichnung As String
		Get
			Return _VerschnittBezeichnung
		End Get
		Set(value As String)
			Value = Left(Value, VerschnittBezeichnungMaxLen)
			If String.Equals(value, _VerschnittBezeichnung) Then
				Return
			End If
			_VerschnittBezeichnung = Value
			OnPropertyChanged(VerschnittBezeichnungPropertyName)
		End Set
	End Property


	''' <summary>
	''' Input is cut to a single character.
	''' </summary>
	Public Const VerwaltungMaxLen As Integer = 1
	Public Const VerwaltungPropertyName As String = "Verwaltung"
	Private _Verwaltung As String = ""
	Public Property Verwaltung As String
		Get
			Return _Verwaltung
		End Get
		Set(value As String)
			Value = Left(Value, VerwaltungMaxLen)
			If String.Equals(value, _Verwaltung) Then
				Return
			End If
			_Verwaltung = Value
			OnPropertyChanged(VerwaltungPropertyName)
		End Set
	End Property


	''' <summary>
	''' Warengruppe keeps 10 characters, while W_Gruppe below keeps 20. They are separate fields,
	''' and neither setter updates the other.
	''' </summary>
	Public Const WarengruppeMaxLen As Integer = 10
	Public Const WarengruppePropertyName As String = "Warengruppe"
	Private _Warengruppe As String = ""
	Public Property Warengruppe As String
		Get
			Return _Warengruppe
		End Get
		Set(value As String)
			Value = Left(Value, WarengruppeMaxLen)
			If String.Equals(value, _Warengruppe) Then
				Return
			End If
			_Warengruppe = Value
			OnPropertyChanged(WarengruppePropertyName)
		End Set
	End Property


	Public Const WDMKennzeichenPropertyName As String = "WDMKennzeichen"
	Private _WDMKennzeichen As Boolean = False
	Public Property WDMKennzeichen As Boolean
		Get
			Return _WDMKennzeichen
		End Get
		Set(value As Boolean)
			If value = _WDMKennzeichen Then
				Return
			End If
			_WDMKennzeichen = value
			OnPropertyChanged(WDMKennzeichenPropertyName)
		End Set
	End Property


	Public Const W_GruppeMaxLen As Integer = 20
	Public Const W_GruppePropertyName As String = "W_Gruppe"
	Private _W_Gruppe As String = ""
	''' <summary>
	''' Input is cut to 20 characters: a 22-character group name keeps its first 20.
	''' </summary>
	Public Property W_Gruppe As String
		Get
			Return _W_Gruppe
		End Get
		Set(value As String)
			Value = Left(Value, W_GruppeMaxLen)
			If String.Equals(value, _W_Gruppe) Then
				Return
			End If
			_W_Gruppe = Value
			OnPropertyChanged(W_GruppePropertyName)
		End Set
	End Property


	Public Const ZuAbKalkulationMaxLen As Integer = 1
	Public Const ZuAbKalkulationPropertyName As String = "ZuAbKalkulation"
	Private _ZuAbKalkulation As String = ""
	''' <summary>
	''' Input is cut to a single character, like the other one-character fields.
	''' </summary>
	Public Property ZuAbKalkulation As String
		Get
			Return _ZuAbKalkulation
		End Get
		Set(value As String)
			Value = Left(Value, ZuAbKalkulationMaxLen)
			If String.Equals(value, _ZuAbKalkulation) Then
				Return
			End If
			_ZuAbKalkulation = Value
			OnPropertyChanged(ZuAbKalkulationPropertyName)
		End Set
	End Property


	Public Const ArtikelBildPropertyName As String = "ArtikelBild"
	Private _ArtikelBild As ArtikelBild = Nothing
	''' <summary>
	''' An object reference rather than a value. The property reports reassignment of the reference,
	''' not changes made inside the ArtikelBild instance.
	''' </summary>
	Public Property ArtikelBild As ArtikelBild
		Get
			Return _ArtikelBild
		End Get
		Set(value As ArtikelBild)
			' There is no equality guard here. Assigning the same instance, or Nothing again,
			' still stores it and notifies every time.
			_ArtikelBild = value
			OnPropertyChanged(ArtikelBildPropertyName)
		End Set
	End Property

	Public Const ReihenfolgePropertyName As String = "Reihenfolge"
	Private _Reihenfolge As ArtikelReihenfolge = Nothing
	''' <summary>
	''' Starts as Nothing until a caller assigns an ArtikelReihenfolge instance.
	''' </summary>
	Public Property Reihenfolge As ArtikelReihenfolge
		Get
			Return _Reihenfolge
		End Get
		Set(value As ArtikelReihenfolge)
			' Like ArtikelBild, this setter always notifies, even for the same reference.
			_Reihenfolge = value
			OnPropertyChanged(ReihenfolgePropertyName)
		End Set
	End Property

End Class
End Namespace
