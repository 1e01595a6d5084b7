' Holds one service or article record as a change-notifying entity and derives a unit price from
' its cost fields and three attached calculation objects. Each scalar setter compares the incoming
' value with the stored one and leaves early when nothing changed; otherwise it stores the value
' and passes the matching name constant to OnPropertyChanged, which is inherited from
' PropertyChangedBase. Most text setters first cut the value to a fixed length with Left.
' MatKosten, Fremdkosten and Lohnminuten, together with the MatKalk, FremdKalk and LohnKalk
' references, feed the read-only MatWertKalkuliert, FremdWertKalkuliert and LohnWertKalkuliert.
' The sum of those three becomes EHPreisKalkuliert unless Festpreis is nonzero, so each input
' setter also raises the names of the derived values that depend on it.
Imports Common.Classes

Namespace Entities

    ''' <summary>
    ''' The derived values are never cached: every read of EHPreisKalkuliert or one of the
    ''' WertKalkuliert getters recomputes from the current fields. The extra OnPropertyChanged calls
    ''' in the input setters are therefore the only signal that tells a bound consumer to read them
    ''' again.
    ''' </summary>
    Public Class Leistung
        Inherits PropertyChangedBase

#Region "Eigenschaften"
#Region "Spalteneigenschaften"
        ''' <summary>
        ''' Each MaxLen constant is the length that a setter cuts its text to. Each PropertyName
        ''' constant is the exact string passed to OnPropertyChanged, so it must stay identical to
        ''' its property's name; otherwise the notification would carry a name that no property has.
        ''' </summary>
        Public Const Alternativ_ArtikelnummerMaxLen As Integer = 15
        Public Const Alternativ_ArtikelnummerPropertyName As String = "Alternativ_Artikelnummer"
        Public Const AnbindungsnummerMaxLen As Integer = 12
        Public Const AnbindungsnummerPropertyName As String = "Anbindungsnummer"
        Public Const AngelegtWannPropertyName As String = "AngelegtWann"
        Public Const AngelegtWerMaxLen As Integer = 50
        Public Const AngelegtWerPropertyName As String = "AngelegtWer"
        Public Const AssistentZeilePropertyName As String = "AssistentZeile"
        Public Const BewegungWannPropertyName As String = "BewegungWann"
        Public Const DimensionstextPropertyName As String = "Dimensionstext"
        Public Const EANNummerMaxLen As Integer = 20
        Public Const EANNummerPropertyName As String = "EANNummer"
        ''' <summary>
        ''' EAN_Nummer, at 3 characters, is a different property from EANNummer, at 20 characters.
        ''' Each has its own field, constant and setter.
        ''' </summary>
        Public Const EAN_NummerMaxLen As Integer = 3
        Public Const EAN_NummerPropertyName As String = "EAN_Nummer"
        ''' <summary>
        ''' EHPreisKalkuliert, FremdWertKalkuliert, LohnWertKalkuliert and MatWertKalkuliert have
        ''' name constants but no backing fields. Their names are raised only from the setters of
        ''' the inputs they read.
        ''' </summary>
        Public Const EHPreisKalkuliertPropertyName As String = "EHPreisKalkuliert"
        Public Const ErlöskontoMaxLen As Integer = 50
        Public Const ErlöskontoPropertyName As String = "Erlöskonto"
        Public Const ErstellerkürzelMaxLen As Integer = 4
        Public Const ErstellerkürzelPropertyName As String = "Erstellerkürzel"
        Public Const FertigungMinutenPropertyName As String = "FertigungMinuten"
        Public Const FestpreisPropertyName As String = "Festpreis"
        Public Const FremdgruppePropertyName As String = "Fremdgruppe"
        Public Const FremdkostenPropertyName As String = "Fremdkosten"
        Public Const FremdminutenPropertyName As String = "Fremdminuten"
        Public Const FremdWertKalkuliertPropertyName As String = "FremdWertKalkuliert"
        Public Const GeändertWannPropertyName As String = "GeändertWann"
        Public Const GeändertWerMaxLen As Integer = 50
        Public Const GeändertWerPropertyName As String = "GeändertWer"
        Public Const InventurkennzeichenMaxLen As Integer = 1
        Public Const InventurkennzeichenPropertyName As String = "Inventurkennzeichen"
        Public Const KatalogseiteMaxLen As Integer = 8
        Public Const KatalogseitePropertyName As String = "Katalogseite"
        Public Const KostenartPropertyName As String = "Kostenart"
        Public Const Kupfer_GewichtPropertyName As String = "Kupfer_Gewicht"
        Public Const Kupfer_GewichtsmerkerPropertyName As String = "Kupfer_Gewichtsmerker"
        Public Const Kupfer_KennzahlPropertyName As String = "Kupfer_Kennzahl"
        Public Const KurztextMaxLen As Integer = 80
        Public Const KurztextPropertyName As String = "Kurztext"
        Public Const LagerpreisPropertyName As String = "Lagerpreis"
        Public Const LangtextPropertyName As String = "Langtext"
        Public Const LeistNrMaxLen As Integer = 29
        Public Const LeistNrPropertyName As String = "LeistNr"
        Public Const LieferkennzeichenMaxLen As Integer = 1
        Public Const LieferkennzeichenPropertyName As String = "Lieferkennzeichen"
        ''' <summary>
        ''' ListenPreis is declared as a String cut to one character, not as a number like the other
        ''' price fields.
        ''' </summary>
        Public Const ListenPreisMaxLen As Integer = 1
        Public Const ListenPreisPropertyName As String = "ListenPreis"
        Public Const LohngruppePropertyName As String = "Lohngruppe"
        Public Const LohnminutenPropertyName As String = "Lohnminuten"
        Public Const LohnWertPropertyName As String = "LohnWert"
        Public Const LohnWertKalkuliertPropertyName As String = "LohnWertKalkuliert"
        Public Const LVNrMaxLen As Integer = 3
        Public Const LVNrPropertyName As String = "LVNr"
        Public Const MatchCodeMaxLen As Integer = 15
        Public Const MatchCodePropertyName As String = "MatchCode"
        Public Const MaterialauflistungMaxLen As Integer = 1
        Public Const MaterialauflistungPropertyName As String = "Materialauflistung"
        Public Const MaterialgruppePropertyName As String = "Materialgruppe"
        Public Const MatKostenPropertyName As String = "MatKosten"
        Public Const MatKostenVKPropertyName As String = "MatKostenVK"
        Public Const MatWertPropertyName As String = "MatWert"
        Public Const MatWertKalkuliertPropertyName As String = "MatWertKalkuliert"
        Public Const MengeneinheitMaxLen As Integer = 10
        Public Const MengeneinheitPropertyName As String = "Mengeneinheit"
        Public Const MWStMaxLen As Integer = 1
        Public Const MWStPropertyName As String = "MWSt"
        Public Const NettoEKPropertyName As String = "NettoEK"
        Public Const NotizenPropertyName As String = "Notizen"
        Public Const PreiseinheitPropertyName As String = "Preiseinheit"
        Public Const ProvisionMaxLen As Integer = 1
        Public Const ProvisionPropertyName As String = "Provision"
        Public Const QualitätstextPropertyName As String = "Qualitätstext"
        Public Const RabattgruppeMaxLen As Integer = 4
        Public Const RabattgruppePropertyName As String = "Rabattgruppe"
        Public Const RechnungstextPropertyName As String = "Rechnungstext"
        Public Const RecordNrPropertyName As String = "RecordNr"
        Public Const ReverenznummerMaxLen As Integer = 17
        Public Const ReverenznummerPropertyName As String = "Reverenznummer"
        Public Const StreckenpreisPropertyName As String = "Streckenpreis"
        Public Const SubunternehmerNrMaxLen As Integer = 7
        Public Const SubunternehmerNrPropertyName As String = "SubunternehmerNr"
        Public Const UmsatzPropertyName As String = "Umsatz"
        Public Const UmsatzVorjahrPropertyName As String = "UmsatzVorjahr"
        Public Const VariantePropertyName As String = "Variante"
        Public Const VerpackungsmengePropertyName As String = "Verpackungsmenge"
        Public Const VerwaltungMaxLen As Integer = 1
        Public Const VerwaltungPropertyName As String = "Verwaltung"
        Public Const WarengruppeMaxLen As Integer = 10
        Public Const WarengruppePropertyName As String = "Warengruppe"
        Public Const W_GruppeMaxLen As Integer = 20
        Public Const W_GruppePropertyName As String = "W_Gruppe"
        Public Const ZuAbKalkulationMaxLen As Integer = 1
        Public Const ZuAbKalkulationPropertyName As String = "ZuAbKalkulation"

        ''' <summary>
        ''' Every String field starts as an empty string. Each Integer, Double and Byte field set to
        ''' Nothing starts at 0, because Nothing assigned to a value type yields its default. A
        ''' setter that receives that default on a fresh object therefore raises nothing.
        ''' </summary>
        Private _Alternativ_Artikelnummer As String = ""
        Private _Anbindungsnummer As String = ""
        ''' <summary>
        ''' The DateTime? fields start with no value and, unlike the value-type fields, can hold
        ''' Nothing.
        ''' </summary>
        Private _AngelegtWann As DateTime? = Nothing
        Private _AngelegtWer As String = ""
        Private _AssistentZeile As Integer = Nothing
        Private _BewegungWann As DateTime? = Nothing
        Private _Dimensionstext As String = ""
        Private _EANNummer As String = ""
        Private _EAN_Nummer As String = ""
        Private _Erlöskonto As String = ""
        Private _Erstellerkürzel As String = ""
        Private _FertigungMinuten As Double = Nothing
        Private _Festpreis As Double = Nothing
        Private _Fremdgruppe As Integer = Nothing
        Private _Fremdkosten As Double = Nothing
        Private _Fremdminuten As Double = Nothing
        Private _GeändertWann As DateTime? = Nothing
        Private _GeändertWer As String = ""
        Private _Inventurkennzeichen As String = ""
        Private _Katalogseite As String = ""
        Private _Kostenart As Byte = Nothing
        Private _Kupfer_Gewicht As Double = Nothing
        Private _Kupfer_Gewichtsmerker As Byte = Nothing
        Private _Kupfer_Kennzahl As Integer = Nothing
        Private _Kurztext As String = ""
        Private _Lagerpreis As Double = Nothing
        Private _Langtext As String = ""
        Private _LeistNr As String = ""
        Private _Lieferkennzeichen As String = ""
        Private _ListenPreis As String = ""
        Private _Lohngruppe As Integer = Nothing
        Private _Lohnminuten As Double = Nothing
        Private _LohnWert As Double = Nothing
        Private _LVNr As String = ""
        Private _MatchCode As String = ""
        Private _Materialauflistung As String = ""
        Private _Materialgruppe As Integer = Nothing
        Private _MatKosten As Double = Nothing
        Private _MatKostenVK As Double = Nothing
        Private _MatWert As Double = Nothing
        Private _Mengeneinheit As String = ""
        Private _MWSt As String = ""
        Private _NettoEK As Double = Nothing
        Private _Notizen As String = ""
        Private _Preiseinheit As Integer = Nothing
        Private _Provision As String = ""
        Private _Qualitätstext As String = ""
        Private _Rabattgruppe As String = ""
        Private _Rechnungstext As String = ""
        Private _RecordNr As Integer = Nothing
        Private _Reverenznummer As String = ""
        Private _Streckenpreis As Double = Nothing
        Private _SubunternehmerNr As String = ""
        Private _Umsatz As Double = Nothing
        Private _UmsatzVorjahr As Double = Nothing
        Private _Variante As Integer = Nothing
        Private _Verpackungsmenge As Integer = Nothing
        Private _Verwaltung As String = ""
        Private _Warengruppe As String = ""
        Private _W_Gruppe As String = ""
        Private _ZuAbKalkulation As String = ""

        ''' <summary>
        ''' Alternativ_Artikelnummer max.15 Zeichen
        ''' </summary>
        Public Property Alternativ_Artikelnummer As String
            Get
                Return _Alternativ_Artikelnummer
            End Get
            Set(value As String)
                ' The literal 15 equals Alternativ_ArtikelnummerMaxLen; keep the two in step. Left
                ' returns an empty string when value is Nothing, so this field never holds
                ' Nothing.
                Dim newValue As String = Left(value, 15)
                ' String.Equals compares ordinally and case-sensitively, so changing only the case
                ' counts as a change. The comparison runs after truncation, so assigning a
                ' 20-character string whose first 15 characters match the stored value raises
                ' nothing.
                If String.Equals(newValue, _Alternativ_Artikelnummer) Then Exit Property
                _Alternativ_Artikelnummer = newValue
                OnPropertyChanged(Alternativ_ArtikelnummerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Anbindungsnummer max.12 Zeichen
        ''' </summary>
        Public Property Anbindungsnummer As String
            Get
                Return _Anbindungsnummer
            End Get
            Set(value As String)
                ' For example, "1234567890ABCD" is cut to "1234567890AB" before the comparison.
                Dim newValue As String = Left(value, AnbindungsnummerMaxLen)
                If String.Equals(newValue, _Anbindungsnummer) Then Exit Property
                _Anbindungsnummer = newValue
                OnPropertyChanged(AnbindungsnummerPropertyName)
            End Set
        End Property

        Public Property AngelegtWann As DateTime?
            Get
                Return _AngelegtWann
            End Get
            Set(value As DateTime?)
                ' Comparing nullable dates yields Nothing when either side is Nothing, and If
                ' treats that as False. Assigning Nothing over Nothing, or any date over an empty
                ' field, therefore always stores the value and notifies.
                If value = _AngelegtWann Then Exit Property
                _AngelegtWann = value
                OnPropertyChanged(AngelegtWannPropertyName)
            End Set
        End Property

        Public Property AngelegtWer As String
            Get
                Return _AngelegtWer
            End Get
            Set(value As String)
                ' The literal 50 matches AngelegtWerMaxLen.
                Dim newValue As String = Left(value, 50)
                If String.Equals(newValue, _AngelegtWer) Then Exit Property
                _AngelegtWer = newValue
                OnPropertyChanged(AngelegtWerPropertyName)
            End Set
        End Property

        Public Property AssistentZeile As Integer
            Get
                Return _AssistentZeile
            End Get
            Set(value As Integer)
                ' This is a plain Integer comparison against a default of 0, so assigning 0 to a
                ' new object raises no notification.
                If value = _AssistentZeile Then Exit Property
                _AssistentZeile = value
                OnPropertyChanged(AssistentZeilePropertyName)
            End Set
        End Property

        Public Property BewegungWann As DateTime?
            Get
                Return _BewegungWann
            End Get
            Set(value As DateTime?)
                ' The nullable comparison behaves as in AngelegtWann: a Nothing on either side
                ' never takes the early exit.
                If value = _BewegungWann Then Exit Property
                _BewegungWann = value
                OnPropertyChanged(BewegungWannPropertyName)
            End Set
        End Property

        Public Property Dimensionstext As String
            Get
                Return _Dimensionstext
            End Get
            Set(value As String)
                ' The VB = operator treats Nothing and "" as equal, so assigning Nothing over an
                ' empty field exits here. Over non-empty text, Nothing is stored as-is, so this
                ' getter can return Nothing, unlike the truncated properties. No length limit
                ' applies.
                If value = _Dimensionstext Then Exit Property
                _Dimensionstext = value
                OnPropertyChanged(DimensionstextPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' EANNummer max.20 Zeichen
        ''' </summary>
        Public Property EANNummer As String
            Get
                Return _EANNummer
            End Get
            Set(value As String)
                ' The literal 20 matches EANNummerMaxLen.
                Dim newValue As String = Left(value, 20)
                If String.Equals(newValue, _EANNummer) Then Exit Property
                _EANNummer = newValue
                OnPropertyChanged(EANNummerPropertyName)
            End Set
        End Property

        Public Property EAN_Nummer As String
            Get
                Return _EAN_Nummer
            End Get
            Set(value As String)
                ' The literal 3 matches EAN_NummerMaxLen.
                Dim newValue As String = Left(value, 3)
                If String.Equals(newValue, _EAN_Nummer) Then Exit Property
                _EAN_Nummer = newValue
                OnPropertyChanged(EAN_NummerPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Returns a unit price that is either fixed or built from three cost parts. Missing
        ''' calculation objects make their part 0, so with no Kalk objects and Festpreis 0 the
        ''' result is 0.
        ''' </summary>
        Public ReadOnly Property EHPreisKalkuliert As Double
            Get
                ' Any nonzero Festpreis, including a negative one, overrides the calculation
                ' entirely. For example, a Festpreis of 12.5 returns 12.5 whatever the costs are.
                If Festpreis <> 0 Then Return Festpreis
                ' For example, LohnWertKalkuliert 33.00 plus MatWertKalkuliert 115.00 plus
                ' FremdWertKalkuliert 0 gives 148.00. Each part is already rounded to two places,
                ' and the sum is not rounded again.
                Return LohnWertKalkuliert + MatWertKalkuliert + FremdWertKalkuliert
            End Get
        End Property

        Public Property Erlöskonto As String
            Get
                Return _Erlöskonto
            End Get
            Set(value As String)
                ' The literal 50 matches ErlöskontoMaxLen.
                Dim newValue As String = Left(value, 50)
                If String.Equals(newValue, _Erlöskonto) Then Exit Property
                _Erlöskonto = newValue
                OnPropertyChanged(ErlöskontoPropertyName)
            End Set
        End Property

        Public Property Erstellerkürzel As String
            Get
                Return _Erstellerkürzel
            End Get
            Set(value As String)
                ' The literal 4 matches ErstellerkürzelMaxLen.
                Dim newValue As String = Left(value, 4)
                If String.Equals(newValue, _Erstellerkürzel) Then Exit Property
                _Erstellerkürzel = newValue
                OnPropertyChanged(ErstellerkürzelPropertyName)
            End Set
        End Property

        Public Property FertigungMinuten As Double
            Get
                Return _FertigungMinuten
            End Get
            Set(value As Double)
                ' Doubles are compared exactly. FertigungMinuten is not read by
                ' LohnWertKalkuliert, which uses Lohnminuten, so no derived name is raised here.
                If value = _FertigungMinuten Then Exit Property
                _FertigungMinuten = value
                OnPropertyChanged(FertigungMinutenPropertyName)
            End Set
        End Property

        Public Property Festpreis As Double
            Get
                Return _Festpreis
            End Get
            Set(value As Double)
                ' Festpreis decides which branch EHPreisKalkuliert takes, so a change here can
                ' switch the result between the fixed price and the calculated sum.
                If value = _Festpreis Then Exit Property
                _Festpreis = value
                OnPropertyChanged(FestpreisPropertyName)
                ' Only EHPreisKalkuliert reads Festpreis, so none of the WertKalkuliert names are
                ' raised.
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property Fremdgruppe As Integer
            Get
                Return _Fremdgruppe
            End Get
            Set(value As Integer)
                ' FremdWertKalkuliert takes its percentages from FremdKalk, not from this group
                ' number, so only Fremdgruppe's own name is raised.
                If value = _Fremdgruppe Then Exit Property
                _Fremdgruppe = value
                OnPropertyChanged(FremdgruppePropertyName)
            End Set
        End Property

        Public Property Fremdkosten As Double
            Get
                Return _Fremdkosten
            End Get
            Set(value As Double)
                ' Fremdkosten is the base amount of FremdWertKalkuliert.
                If value = _Fremdkosten Then Exit Property
                _Fremdkosten = value
                OnPropertyChanged(FremdkostenPropertyName)
                ' The raise order is the property itself, then the derived part, then the total
                ' that sums the parts.
                OnPropertyChanged(FremdWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property Fremdminuten As Double
            Get
                Return _Fremdminuten
            End Get
            Set(value As Double)
                ' Fremdminuten is not read by FremdWertKalkuliert, so unlike Fremdkosten it raises
                ' only its own name.
                If value = _Fremdminuten Then Exit Property
                _Fremdminuten = value
                OnPropertyChanged(FremdminutenPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Turns Fremdkosten into a selling value by adding two percentage surcharges from
        ''' FremdKalk. Each step is rounded to two places with halves going away from zero.
        ''' </summary>
        Public ReadOnly Property FremdWertKalkuliert As Double
            Get
                Dim wert As Double = 0
                ' Without a FremdKalk the result is 0, even when Fremdkosten is set.
                If Not IsNothing(FremdKalk) Then
                    ' The base is rounded first, so both surcharges are computed on the two-place
                    ' amount.
                    wert = Math.Round(Fremdkosten, 2, MidpointRounding.AwayFromZero)
                    ' For example, Fremdkosten 100 with Gemeinkosten 10 adds 10.00, giving 110.00.
                    wert += Math.Round(wert / 100 * FremdKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
                    ' The profit share is applied to the base plus overhead, so the surcharges
                    ' compound. Continuing the example, Gewinn 5 adds 5.50 to 110.00, giving
                    ' 115.50, not 115.00.
                    wert += Math.Round(wert / 100 * FremdKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
                End If
                Return wert
            End Get
        End Property

        Public Property GeändertWann As DateTime?
            Get
                Return _GeändertWann
            End Get
            Set(value As DateTime?)
                ' As with the other nullable dates, assigning Nothing never takes the early exit.
                If value = _GeändertWann Then Exit Property
                _GeändertWann = value
                OnPropertyChanged(GeändertWannPropertyName)
            End Set
        End Property

        Public Property GeändertWer As String
            Get
                Return _GeändertWer
            End Get
            Set(value As String)
                ' The literal 50 matches GeändertWerMaxLen.
                Dim newValue As String = Left(value, 50)
                If String.Equals(newValue, _GeändertWer) Then Exit Property
                _GeändertWer = newValue
                OnPropertyChanged(GeändertWerPropertyName)
            End Set
        End Property

        Public Property Inventurkennzeichen As String
            Get
                Return _Inventurkennzeichen
            End Get
            Set(value As String)
                ' Only the first character is kept, so "JA" is stored as "J", and assigning "JA"
                ' again afterwards raises nothing.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _Inventurkennzeichen) Then Exit Property
                _Inventurkennzeichen = newValue
                OnPropertyChanged(InventurkennzeichenPropertyName)
            End Set
        End Property

        Public Property Katalogseite As String
            Get
                Return _Katalogseite
            End Get
            Set(value As String)
                ' The literal 8 matches KatalogseiteMaxLen.
                Dim newValue As String = Left(value, 8)
                If String.Equals(newValue, _Katalogseite) Then Exit Property
                _Katalogseite = newValue
                OnPropertyChanged(KatalogseitePropertyName)
            End Set
        End Property

        Public Property Kostenart As Byte
            Get
                Return _Kostenart
            End Get
            Set(value As Byte)
                ' Byte starts at 0, so assigning 0 to a new object raises nothing.
                If value = _Kostenart Then Exit Property
                _Kostenart = value
                OnPropertyChanged(KostenartPropertyName)
            End Set
        End Property

        Public Property Kupfer_Gewicht As Double
            Get
                Return _Kupfer_Gewicht
            End Get
            Set(value As Double)
                ' Kupfer_Gewicht is not read by any of the calculated price getters, so only its
                ' own name is raised.
                If value = _Kupfer_Gewicht Then Exit Property
                _Kupfer_Gewicht = value
                OnPropertyChanged(Kupfer_GewichtPropertyName)
            End Set
        End Property

        Public Property Kupfer_Gewichtsmerker As Byte
            Get
                Return _Kupfer_Gewichtsmerker
            End Get
            Set(value As Byte)
                If value = _Kupfer_Gewichtsmerker Then Exit Property
                _Kupfer_Gewichtsmerker = value
                OnPropertyChanged(Kupfer_GewichtsmerkerPropertyName)
            End Set
        End Property

        Public Property Kupfer_Kennzahl As Integer
            Get
                Return _Kupfer_Kennzahl
            End Get
            Set(value As Integer)
                If value = _Kupfer_Kennzahl Then Exit Property
                _Kupfer_Kennzahl = value
                OnPropertyChanged(Kupfer_KennzahlPropertyName)
            End Set
        End Property

        Public Property Kurztext As String
            Get
                Return _Kurztext
            End Get
            Set(value As String)
                ' Text is cut to KurztextMaxLen, 80 characters; the longer texts such as Langtext
                ' have no limit.
                Dim newValue As String = Left(value, KurztextMaxLen)
                If String.Equals(newValue, _Kurztext) Then Exit Property
                _Kurztext = newValue
                OnPropertyChanged(KurztextPropertyName)
            End Set
        End Property

        Public Property Lagerpreis As Double
            Get
                Return _Lagerpreis
            End Get
            Set(value As Double)
                ' Lagerpreis is a stored value only; EHPreisKalkuliert does not read it.
                If value = _Lagerpreis Then Exit Property
                _Lagerpreis = value
                OnPropertyChanged(LagerpreisPropertyName)
            End Set
        End Property

        Public Property Langtext As String
            Get
                Return _Langtext
            End Get
            Set(value As String)
                ' The comparison works as in Dimensionstext: Nothing equals "" here, and the text
                ' is stored untruncated.
                If value = _Langtext Then Exit Property
                _Langtext = value
                OnPropertyChanged(LangtextPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' LeistNr max.29 Zeichen
        ''' </summary>
        Public Property LeistNr As String
            Get
                Return _LeistNr
            End Get
            Set(value As String)
                ' Text is cut to LeistNrMaxLen, 29 characters.
                Dim newValue As String = Left(value, LeistNrMaxLen)
                If String.Equals(newValue, _LeistNr) Then Exit Property
                _LeistNr = newValue
                OnPropertyChanged(LeistNrPropertyName)
            End Set
        End Property

        Public Property Lieferkennzeichen As String
            Get
                Return _Lieferkennzeichen
            End Get
            Set(value As String)
                ' One character is kept, as in Inventurkennzeichen.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _Lieferkennzeichen) Then Exit Property
                _Lieferkennzeichen = newValue
                OnPropertyChanged(LieferkennzeichenPropertyName)
            End Set
        End Property

        Public Property ListenPreis As String
            Get
                Return _ListenPreis
            End Get
            Set(value As String)
                ' One character is kept, so a multi-digit price text is reduced to its first
                ' digit.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _ListenPreis) Then Exit Property
                _ListenPreis = newValue
                OnPropertyChanged(ListenPreisPropertyName)
            End Set
        End Property

        Public Property Lohngruppe As Integer
            Get
                Return _Lohngruppe
            End Get
            Set(value As Integer)
                ' LohnWertKalkuliert takes its rate from LohnKalk, not from this group number, so
                ' no derived name is raised.
                If value = _Lohngruppe Then Exit Property
                _Lohngruppe = value
                OnPropertyChanged(LohngruppePropertyName)
            End Set
        End Property

        Public Property Lohnminuten As Double
            Get
                Return _Lohnminuten
            End Get
            Set(value As Double)
                ' Lohnminuten is the time factor that LohnWertKalkuliert multiplies the per-hour
                ' rate by.
                If value = _Lohnminuten Then Exit Property
                _Lohnminuten = value
                OnPropertyChanged(LohnminutenPropertyName)
                ' The derived part is raised before the total, matching the order used by the
                ' other cost inputs.
                OnPropertyChanged(LohnWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property LohnWert As Double
            Get
                Return _LohnWert
            End Get
            Set(value As Double)
                ' LohnWert is stored separately from LohnWertKalkuliert. EHPreisKalkuliert does
                ' not read it, so setting it leaves the unit price unchanged.
                If value = _LohnWert Then Exit Property
                _LohnWert = value
                OnPropertyChanged(LohnWertPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Builds an hourly rate from LohnKalk and scales it to Lohnminuten. Without a LohnKalk the
        ''' result is 0.
        ''' </summary>
        Public ReadOnly Property LohnWertKalkuliert As Double
            Get
                Dim wert As Double = 0
                If Not IsNothing(LohnKalk) Then
                    ' Unlike MatWertKalkuliert and FremdWertKalkuliert, the base rate is not
                    ' rounded before the surcharges are added.
                    wert = LohnKalk.BezLohn
                    ' For example, BezLohn 40 with Gemeinkosten 50 adds 20.00, giving 60.00.
                    wert += Math.Round(wert / 100 * LohnKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
                    ' The profit share compounds on the rate plus overhead: Gewinn 10 adds 6.00 to
                    ' 60.00, giving 66.00.
                    wert += Math.Round(wert / 100 * LohnKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
                    ' The rate is treated as per 60 minutes and rounded only after scaling. In the
                    ' example, 66.00 / 60 × 30 minutes gives 33.00, and zero Lohnminuten gives 0.
                    wert = Math.Round(wert / 60 * Lohnminuten, 2, MidpointRounding.AwayFromZero)
                End If
                Return wert
            End Get
        End Property

        Public Property LVNr As String
            Get
                Return _LVNr
            End Get
            Set(value As String)
                ' The literal 3 matches LVNrMaxLen.
                Dim newValue As String = Left(value, 3)
                If String.Equals(newValue, _LVNr) Then Exit Property
                _LVNr = newValue
                OnPropertyChanged(LVNrPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' MatchCode max.15 Zeichen
        ''' </summary>
        Public Property MatchCode As String
            Get
                Return _MatchCode
            End Get
            Set(value As String)
                ' The literal 15 matches MatchCodeMaxLen.
                Dim newValue As String = Left(value, 15)
                If String.Equals(newValue, _MatchCode) Then Exit Property
                _MatchCode = newValue
                OnPropertyChanged(MatchCodePropertyName)
            End Set
        End Property

        Public Property Materialauflistung As String
            Get
                Return _Materialauflistung
            End Get
            Set(value As String)
                ' One character is kept.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _Materialauflistung) Then Exit Property
                _Materialauflistung = newValue
                OnPropertyChanged(MaterialauflistungPropertyName)
            End Set
        End Property

        Public Property Materialgruppe As Integer
            Get
                Return _Materialgruppe
            End Get
            Set(value As Integer)
                ' MatWertKalkuliert takes its percentages from MatKalk, not from this group
                ' number.
                If value = _Materialgruppe Then Exit Property
                _Materialgruppe = value
                OnPropertyChanged(MaterialgruppePropertyName)
            End Set
        End Property

        Public Property MatKosten As Double
            Get
                Return _MatKosten
            End Get
            Set(value As Double)
                ' MatKosten is the base amount of MatWertKalkuliert.
                If value = _MatKosten Then Exit Property
                _MatKosten = value
                OnPropertyChanged(MatKostenPropertyName)
                OnPropertyChanged(MatWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property MatKostenVK As Double
            Get
                Return _MatKostenVK
            End Get
            Set(value As Double)
                ' MatKostenVK is not read by MatWertKalkuliert, which uses MatKosten, so no
                ' derived name is raised.
                If value = _MatKostenVK Then Exit Property
                _MatKostenVK = value
                OnPropertyChanged(MatKostenVKPropertyName)
            End Set
        End Property

        Public Property MatWert As Double
            Get
                Return _MatWert
            End Get
            Set(value As Double)
                ' MatWert is stored separately from MatWertKalkuliert and does not feed
                ' EHPreisKalkuliert.
                If value = _MatWert Then Exit Property
                _MatWert = value
                OnPropertyChanged(MatWertPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Uses the same steps as FremdWertKalkuliert, with MatKosten and MatKalk. For example,
        ''' MatKosten 80 with Gemeinkosten 25 gives 100.00, and then Gewinn 15 gives 115.00. Without
        ''' a MatKalk the result is 0.
        ''' </summary>
        Public ReadOnly Property MatWertKalkuliert As Double
            Get
                Dim wert As Double = 0
                If Not IsNothing(MatKalk) Then
                    ' The base is rounded before the surcharges, as in FremdWertKalkuliert.
                    wert = Math.Round(MatKosten, 2, MidpointRounding.AwayFromZero)
                    wert += Math.Round(wert / 100 * MatKalk.Gemeinkosten, 2, MidpointRounding.AwayFromZero)
                    wert += Math.Round(wert / 100 * MatKalk.Gewinn, 2, MidpointRounding.AwayFromZero)
                End If
                Return wert
            End Get
        End Property

        Public Property Mengeneinheit As String
            Get
                Return _Mengeneinheit
            End Get
            Set(value As String)
                ' The literal 10 matches MengeneinheitMaxLen.
                Dim newValue As String = Left(value, 10)
                If String.Equals(newValue, _Mengeneinheit) Then Exit Property
                _Mengeneinheit = newValue
                OnPropertyChanged(MengeneinheitPropertyName)
            End Set
        End Property

        Public Property MWSt As String
            Get
                Return _MWSt
            End Get
            Set(value As String)
                ' Only one character is kept for the tax marker.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _MWSt) Then Exit Property
                _MWSt = newValue
                OnPropertyChanged(MWStPropertyName)
            End Set
        End Property

        Public Property NettoEK As Double
            Get
                Return _NettoEK
            End Get
            Set(value As Double)
                ' NettoEK is a stored value only; none of the calculated getters read it.
                If value = _NettoEK Then Exit Property
                _NettoEK = value
                OnPropertyChanged(NettoEKPropertyName)
            End Set
        End Property

        Public Property Notizen As String
            Get
                Return _Notizen
            End Get
            Set(value As String)
                ' The comparison works as in Dimensionstext: Nothing equals "", and the text is
                ' untruncated.
                If value = _Notizen Then Exit Property
                _Notizen = value
                OnPropertyChanged(NotizenPropertyName)
            End Set
        End Property

        Public Property Preiseinheit As Integer
            Get
                Return _Preiseinheit
            End Get
            Set(value As Integer)
                ' EHPreisKalkuliert does not divide by or otherwise read Preiseinheit.
                If value = _Preiseinheit Then Exit Property
                _Preiseinheit = value
                OnPropertyChanged(PreiseinheitPropertyName)
            End Set
        End Property

        Public Property Provision As String
            Get
                Return _Provision
            End Get
            Set(value As String)
                ' One character is kept.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _Provision) Then Exit Property
                _Provision = newValue
                OnPropertyChanged(ProvisionPropertyName)
            End Set
        End Property

        Public Property Qualitätstext As String
            Get
                Return _Qualitätstext
            End Get
            Set(value As String)
                ' The comparison works as in Dimensionstext, with no length limit.
                If value = _Qualitätstext Then Exit Property
                _Qualitätstext = value
                OnPropertyChanged(QualitätstextPropertyName)
            End Set
        End Property

        Public Property Rabattgruppe As String
            Get
                Return _Rabattgruppe
            End Get
            Set(value As String)
                ' The literal 4 matches RabattgruppeMaxLen.
                Dim newValue As String = Left(value, 4)
                If String.Equals(newValue, _Rabattgruppe) Then Exit Property
                _Rabattgruppe = newValue
                OnPropertyChanged(RabattgruppePropertyName)
            End Set
        End Property

        Public Property Rechnungstext As String
            Get
                Return _Rechnungstext
            End Get
            Set(value As String)
                ' The comparison works as in Dimensionstext, with no length limit.
                If value = _Rechnungstext Then Exit Property
                _Rechnungstext = value
                OnPropertyChanged(RechnungstextPropertyName)
            End Set
        End Property

        Public Property RecordNr As Integer
            Get
                Return _RecordNr
            End Get
            Set(value As Integer)
                ' RecordNr starts at 0, so assigning 0 to a new object raises nothing.
                If value = _RecordNr Then Exit Property
                _RecordNr = value
                OnPropertyChanged(RecordNrPropertyName)
            End Set
        End Property

        Public Property Reverenznummer As String
            Get
                Return _Reverenznummer
            End Get
            Set(value As String)
                ' Text is cut to ReverenznummerMaxLen, 17 characters.
                Dim newValue As String = Left(value, ReverenznummerMaxLen)
                If String.Equals(newValue, _Reverenznummer) Then Exit Property
                _Reverenznummer = newValue
                OnPropertyChanged(ReverenznummerPropertyName)
            End Set
        End Property

        Public Property Streckenpreis As Double
            Get
                Return _Streckenpreis
            End Get
            Set(value As Double)
                ' Streckenpreis is a stored value only; EHPreisKalkuliert does not read it.
                If value = _Streckenpreis Then Exit Property
                _Streckenpreis = value
                OnPropertyChanged(StreckenpreisPropertyName)
            End Set
        End Property

        Public Property SubunternehmerNr As String
            Get
                Return _SubunternehmerNr
            End Get
            Set(value As String)
                ' The literal 7 matches SubunternehmerNrMaxLen.
                Dim newValue As String = Left(value, 7)
                If String.Equals(newValue, _SubunternehmerNr) Then Exit Property
                _SubunternehmerNr = newValue
                OnPropertyChanged(SubunternehmerNrPropertyName)
            End Set
        End Property

        Public Property Umsatz As Double
            Get
                Return _Umsatz
            End Get
            Set(value As Double)
                ' This is an exact Double comparison with no derived names to raise.
                If value = _Umsatz Then Exit Property
                _Umsatz = value
                OnPropertyChanged(UmsatzPropertyName)
            End Set
        End Property

        Public Property UmsatzVorjahr As Double
            Get
                Return _UmsatzVorjahr
            End Get
            Set(value As Double)
                ' This is an exact Double comparison with no derived names to raise.
                If value = _UmsatzVorjahr Then Exit Property
                _UmsatzVorjahr = value
                OnPropertyChanged(UmsatzVorjahrPropertyName)
            End Set
        End Property

        Public Property Variante As Integer
            Get
                Return _Variante
            End Get
            Set(value As Integer)
                ' Variante starts at 0, so assigning 0 to a new object raises nothing.
                If value = _Variante Then Exit Property
                _Variante = value
                OnPropertyChanged(VariantePropertyName)
            End Set
        End Property

        Public Property Verpackungsmenge As Integer
            Get
                Return _Verpackungsmenge
            End Get
            Set(value As Integer)
                ' Verpackungsmenge starts at 0, so assigning 0 to a new object raises nothing.
                If value = _Verpackungsmenge Then Exit Property
                _Verpackungsmenge = value
                OnPropertyChanged(VerpackungsmengePropertyName)
            End Set
        End Property

        Public Property Verwaltung As String
            Get
                Return _Verwaltung
            End Get
            Set(value As String)
                ' One character is kept.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _Verwaltung) Then Exit Property
                _Verwaltung = newValue
                OnPropertyChanged(VerwaltungPropertyName)
            End Set
        End Property

        ''' <summary>
        ''' Warengruppe max.10 Zeichen
        ''' </summary>
        Public Property Warengruppe As String
            Get
                Return _Warengruppe
            End Get
            Set(value As String)
                ' The literal 10 matches WarengruppeMaxLen.
                Dim newValue As String = Left(value, 10)
                If String.Equals(newValue, _Warengruppe) Then Exit Property
                _Warengruppe = newValue
                OnPropertyChanged(WarengruppePropertyName)
            End Set
        End Property

        ''' <summary>
        ''' W_Gruppe max.20 Zeichen
        ''' </summary>
        Public Property W_Gruppe As String
            Get
                Return _W_Gruppe
            End Get
            Set(value As String)
                ' The literal 20 matches W_GruppeMaxLen.
                Dim newValue As String = Left(value, 20)
                If String.Equals(newValue, _W_Gruppe) Then Exit Property
                _W_Gruppe = newValue
                OnPropertyChanged(W_GruppePropertyName)
            End Set
        End Property

        Public Property ZuAbKalkulation As String
            Get
                Return _ZuAbKalkulation
            End Get
            Set(value As String)
                ' One character is kept.
                Dim newValue As String = Left(value, 1)
                If String.Equals(newValue, _ZuAbKalkulation) Then Exit Property
                _ZuAbKalkulation = newValue
                OnPropertyChanged(ZuAbKalkulationPropertyName)
            End Set
        End Property

#End Region
#Region "Navigationseigenschaften"

        ''' <summary>
        ''' These names are raised by the reference setters below, which have no equality check.
        ''' </summary>
        Public Const BilderPropertyName As String = "Bilder"
        Public Const FremdKalkPropertyName As String = "FremdKalk"
        Public Const LohnKalkPropertyName As String = "LohnKalk"
        Public Const MatKalkPropertyName As String = "MatKalk"
        Public Const ReihenfolgePropertyName As String = "Reihenfolge"

        ''' <summary>
        ''' All references start as Nothing. Bilder is Nothing rather than an empty list, so callers
        ''' must check it before iterating.
        ''' </summary>
        Private _Bilder As List(Of LeistungBild) = Nothing
        Private _FremdKalk As FremdKalk = Nothing
        Private _LohnKalk As LohnKalk = Nothing
        Private _MatKalk As MatKalk = Nothing
        Private _Reihenfolge As LeistungReihenfolge = Nothing

        Public Property Bilder As List(Of LeistungBild)
            Get
                Return _Bilder
            End Get
            Set(value As List(Of LeistungBild))
                ' There is no equality check, so assigning the same list again raises the name
                ' again. Adding to or removing from the list raises nothing from this setter.
                _Bilder = value
                OnPropertyChanged(BilderPropertyName)
            End Set
        End Property

        Public Property FremdKalk As FremdKalk
            Get
                Return _FremdKalk
            End Get
            Set(value As FremdKalk)
                ' This setter always notifies, even for the same instance. Assigning Nothing makes
                ' FremdWertKalkuliert return 0.
                _FremdKalk = value
                OnPropertyChanged(FremdKalkPropertyName)
                ' Replacing the calculation object changes the percentages used, so both the part
                ' and the total are raised.
                OnPropertyChanged(FremdWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property LohnKalk As LohnKalk
            Get
                Return _LohnKalk
            End Get
            Set(value As LohnKalk)
                ' Assigning Nothing makes LohnWertKalkuliert return 0, whatever Lohnminuten holds.
                _LohnKalk = value
                OnPropertyChanged(LohnKalkPropertyName)
                OnPropertyChanged(LohnWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property MatKalk As MatKalk
            Get
                Return _MatKalk
            End Get
            Set(value As MatKalk)
                ' Assigning Nothing makes MatWertKalkuliert return 0, whatever MatKosten holds.
                _MatKalk = value
                OnPropertyChanged(MatKalkPropertyName)
                OnPropertyChanged(MatWertKalkuliertPropertyName)
                OnPropertyChanged(EHPreisKalkuliertPropertyName)
            End Set
        End Property

        Public Property Reihenfolge As LeistungReihenfolge
            Get
                Return _Reihenfolge
            End Get
            Set(value As LeistungReihenfolge)
                ' Reihenfolge is not read by any calculated getter, so only its own name is
                ' raised.
                _Reihenfolge = value
                OnPropertyChanged(ReihenfolgePropertyName)
            End Set
        End Property
#End Region
#End Region

    End Class

End Namespace
