' Holds one project position as a change-notifying data object: each public property wraps a
' private field and, through OnPropertyChanged inherited from PropertyChangedBase, announces a
' change only when the stored value actually differs from the new one. String setters turn Nothing
' into an empty string, and most of them also cut the text to a matching MaxLen constant before
' comparing, so the stored text never exceeds that limit. Each notification passes one of the
' PropertyName constants, whose text equals the name of the property it belongs to. The position
' type is kept as a one-character code in PosArt and exposed as EnumPosArt through the shared
' GetPosArtEnum, which PosArtEnum calls on every read. No setter changes the value of any other
' property, so properties can be assigned in any order.
Imports Common.VB.Classes

Namespace Common.VB.Data.Entities
''' <summary>
''' Hauptdaten und Infos für Positionen dienen zur Übersicht und ermöglichen das schnelle Einfügen an der
''' richtigen Stelle. Außerdem sollen die Anforderungen der Auftraggeber abgebildet werden können.
''' </summary>
''' <remarks>
'''    SQL:
'''       ALTER TABLE ProjektPos ADD Bemerkung VARCHAR(255) NULL
'''       
''' 
'''       ALTER TABLE Projpos ADD Bildpfad VARCHAR(255) NULL
'''       ALTER TABLE Projpos ADD BildpfadAufmaßBer VARCHAR(255) NULL
''' </remarks>
Public Class ProjektPosition
   Inherits PropertyChangedBase

   ''' <summary>
   ''' Each PropertyName constant holds exactly the name of its property and is the argument that
   ''' property's setter passes to OnPropertyChanged, so listeners can compare against these
   ''' constants instead of literals. Renaming a property without its constant would leave listeners
   ''' receiving the old name. The MaxLen constants listed among them are the lengths the string
   ''' setters cut to with Left.
   ''' </summary>
   Public Const ArbeitsminutenPropertyName As String = "Arbeitsminuten"
   Public Const BauphaseBezMaxLen As Integer = 100
   Public Const BauphaseBezPropertyName As String = "BauphaseBez"
   Public Const BauphasePropertyName As String = "Bauphase"
   Public Const BearbeitetAmPropertyName As String = "BearbeitetAm"
   Public Const BearbeitetVonMaxLen As Integer = 100
   Public Const BearbeitetVonPropertyName As String = "BearbeitetVon"
   Public Const BemerkungPropertyName As String = "Bemerkung"
   Public Const BereichBisPropertyName As String = "BereichBis"
   Public Const BereichVonPropertyName As String = "BereichVon"
   Public Const BezeichnungMaxLen As Integer = 80
   Public Const BezeichnungPropertyName As String = "Bezeichnung"
   Public Const BildDruckPropertyName As String = "BildDruck"
   Public Const BildPfadAufmaßBerMaxLen As Integer = 255
   Public Const BildPfadAufmaßBerPropertyName As String = "BildPfadAufmaßBer"
   Public Const BildPfadMaxLen As Integer = 255
   Public Const BildPfadPropertyName As String = "BildPfad"
   Public Const CollapsePropertyName As String = "Collapse"
   Public Const DatumBisPropertyName As String = "DatumBis"
   Public Const DatumVonPropertyName As String = "DatumVon"
   Public Const EHPreisPropertyName As String = "EHPreis"
   Public Const ErstelltAmPropertyName As String = "ErstelltAm"
   Public Const ErstelltVonMaxLen As Integer = 100
   Public Const ErstelltVonPropertyName As String = "ErstelltVon"
   Public Const FertigstellungsgradPropertyName As String = "Fertigstellungsgrad"
   Public Const FestpreisPropertyName As String = "Festpreis"
   Public Const FremdGemeinkostenSatzPropertyName As String = "FremdGemeinkostenSatz"
   Public Const FremdGewinnSatzPropertyName As String = "FremdGewinnSatz"
   Public Const FremdgruppePropertyName As String = "Fremdgruppe"
   Public Const FremdKostenPropertyName As String = "FremdKosten"
   Public Const GewinnVerrechnungstypPropertyName As String = "GewinnVerrechnungstyp"
   Public Const HauptpositionsArtPropertyName As String = "HauptpositionsArt"
   Public Const HerkunftPropertyName As String = "Herkunft"
   Public Const IntervallPropertyName As String = "Intervall"
   Public Const IstMengenTextPropertyName As String = "IstMengenText"
   Public Const IstMengePropertyName As String = "IstMenge"
   Public Const LfdNrPropertyName As String = "LfdNr"
   Public Const LieferantenNrMaxLen As Integer = 7
   Public Const LieferantenNrPropertyName As String = "LieferantenNr"
   Public Const LohnBezahltPropertyName As String = "LohnBezahlt"
   Public Const LohnGemeinkostenSatzPropertyName As String = "LohnGemeinkostenSatz"
   Public Const LohnGewinnSatzPropertyName As String = "LohnGewinnSatz"
   Public Const LohngruppePropertyName As String = "Lohngruppe"
   Public Const LohnminutenFertigungPropertyName As String = "LohnminutenFertigung"
   Public Const LohnminutenPropertyName As String = "Lohnminuten"
   Public Const LohnwertPropertyName As String = "Lohnwert"
   Public Const MaterialGemeinkostenSatzPropertyName As String = "MaterialGemeinkostenSatz"
   Public Const MaterialGewinnSatzPropertyName As String = "MaterialGewinnSatz"
   Public Const MaterialgruppePropertyName As String = "Materialgruppe"
   Public Const MaterialKostenPropertyName As String = "MaterialKosten"
   Public Const MaterialwertPropertyName As String = "Materialwert"
   Public Const MengeneinheitMaxLen As Integer = 10
   Public Const MengeneinheitPropertyName As String = "Mengeneinheit"
   Public Const NachtragstypPropertyName As String = "Nachtragstyp"
   Public Const NettoMengePropertyName As String = "NettoMenge"
   Public Const NrMaxLen As Integer = 50
   Public Const NrPropertyName As String = "Nr"
   Public Const NrStammLeistMaxLen As Integer = 255
   Public Const NrStammLeistPropertyName As String = "NrStammLeist"
   Public Const NrStammMaxLen As Integer = 50
   Public Const NrStammPropertyName As String = "NrStamm"
   ''' <summary>
   ''' PosArtEnum has no backing field, no setter and no MaxLen; this name is raised from inside the
   ''' PosArt setter so that anything bound to PosArtEnum re-reads the derived value whenever the
   ''' stored code character changes.
   ''' </summary>
   Public Const PosArtEnumPropertyName As String = "PosArtEnum"
   ''' <summary>
   ''' PosArt keeps a single character, which is also all GetPosArtEnum ever reads, so longer input
   ''' is cut on assignment; for example "AB" is stored as "A", and assigning "AX" while "A" is
   ''' stored raises no notification.
   ''' </summary>
   Public Const PosArtMaxLen As Integer = 1
   Public Const PosArtPropertyName As String = "PosArt"
   Public Const PosNrMaxLen As Integer = 50
   Public Const PosNrPropertyName As String = "PosNr"
   Public Const PreiseinheitPropertyName As String = "Preiseinheit"
   Public Const PrjNrMaxLen As Integer = 8
   Public Const PrjNrPropertyName As String = "PrjNr"
   Public Const ProjspezPropertyName As String = "Projspez"
   Public Const RabattPropertyName As String = "Rabatt"
   Public Const RapportPropertyName As String = "Rapport"
   ''' <summary>
   ''' RecordNrPropertyName is raised like every other name; RecordNr itself gets no special
   ''' treatment in this class, such as a uniqueness or read-only rule.
   ''' </summary>
   Public Const RecordNrPropertyName As String = "RecordNr"
   Public Const ReservePropertyName As String = "Reserve"
   Public Const SchaetzArbZeitMannPropertyName As String = "SchaetzArbZeitMann"
   Public Const SchaetzArbZeitStundenPropertyName As String = "SchaetzArbZeitStunden"
   Public Const SchaetzArbZeitTagePropertyName As String = "SchaetzArbZeitTage"
   Public Const SchluesselMaxLen As Integer = 32
   Public Const SchluesselPropertyName As String = "Schluessel"
   Public Const SollMengePropertyName As String = "SollMenge"
   Public Const SubunternehmerNrMaxLen As Integer = 7
   Public Const SubunternehmerNrPropertyName As String = "SubunternehmerNr"
   Public Const TextPropertyName As String = "Text"
   Public Const UnterArtPropertyName As String = "UnterArt"
   Public Const VariantePropertyName As String = "Variante"
   Public Const VerschnittAufMengePropertyName As String = "VerschnittAufMenge"
   Public Const VerschnittBezeichnungMaxLen As Integer = 20
   Public Const VerschnittBezeichnungPropertyName As String = "VerschnittBezeichnung"
   Public Const ZuAbschlagArtMaxLen As Integer = 1
   Public Const ZuAbschlagArtPropertyName As String = "ZuAbschlagArt"
   Public Const ZuAbschlagAufWasMaxLen As Integer = 1
   Public Const ZuAbschlagAufWasPropertyName As String = "ZuAbschlagAufWas"
   Public Const ZuAbschlagBerücksichtigenPropertyName As String = "ZuAbschlagBerücksichtigen"
   Public Const ZuAbschlagBetragPropertyName As String = "ZuAbschlagBetrag"
   Public Const ZuAbschlagFestpreisPropertyName As String = "ZuAbschlagFestpreis"
   Public Const ZuAbschlagFestpreisSatzPropertyName As String = "ZuAbschlagFestpreisSatz"
   Public Const ZuAbschlagFremdSatzPropertyName As String = "ZuAbschlagFremdSatz"
   Public Const ZuAbschlagLohnSatzPropertyName As String = "ZuAbschlagLohnSatz"
   Public Const ZuAbschlagMaterialSatzPropertyName As String = "ZuAbschlagMaterialSatz"
   Public Const ZuAbschlagProzBetrPropertyName As String = "ZuAbschlagProzBetr"

   ''' <summary>
   ''' Every string field starts as an empty string and every string setter replaces Nothing with
   ''' one, so the string getters never return Nothing. The Date? fields are the only ones that
   ''' start as Nothing and can hold Nothing later.
   ''' </summary>
   Private _Arbeitsminuten As Double = 0.0
   Private _Bauphase As Integer = 0
   Private _BauphaseBez As String = ""
   Private _BearbeitetAm As Date? = Nothing
   Private _BearbeitetVon As String = ""
   Private _Bemerkung As String = ""
   Private _BereichBis As Integer = 0
   Private _BereichVon As Integer = 0
   Private _Bezeichnung As String = ""
   Private _BildDruck As Boolean = False
   Private _BildPfad As String = ""
   Private _BildPfadAufmaßBer As String = ""
   Private _Collapse As Boolean = False
   Private _DatumBis As Date? = Nothing
   Private _DatumVon As Date? = Nothing
   Private _EHPreis As Double = 0.0
   Private _ErstelltAm As Date? = Nothing
   Private _ErstelltVon As String = ""
   Private _Fertigstellungsgrad As Double = 0.0
   Private _Festpreis As Double = 0.0
   Private _FremdGemeinkostenSatz As Double = 0.0
   Private _FremdGewinnSatz As Double = 0.0
   Private _Fremdgruppe As Integer = 0
   Private _FremdKosten As Double = 0.0
   Private _GewinnVerrechnungstyp As Integer = 0
   Private _HauptpositionsArt As Integer = 0
   Private _Herkunft As Integer = 0
   Private _Intervall As Integer = 0
   Private _IstMenge As Double = 0.0
   Private _IstMengenText As String = ""
   Private _LfdNr As Integer = 0
   Private _LieferantenNr As String = ""
   Private _LohnBezahlt As Double = 0.0
   Private _LohnGemeinkostenSatz As Double = 0.0
   Private _LohnGewinnSatz As Double = 0.0
   Private _Lohngruppe As Integer = 0
   Private _Lohnminuten As Double = 0.0
   Private _LohnminutenFertigung As Double = 0.0
   Private _Lohnwert As Double = 0.0
   Private _MaterialGemeinkostenSatz As Double = 0.0
   Private _MaterialGewinnSatz As Double = 0.0
   Private _Materialgruppe As Integer = 0
   Private _MaterialKosten As Double = 0.0
   Private _Materialwert As Double = 0.0
   Private _Mengeneinheit As String = ""
   Private _Nachtragstyp As Integer = 0
   Private _NettoMenge As Double = 0.0
   Private _Nr As String = ""
   Private _NrStamm As String = ""
   Private _NrStammLeist As String = ""
   Private _PosArt As String = ""
   Private _PosNr As String = ""
   ''' <summary>
   ''' _Preiseinheit starts at 1 and is the only numeric field not initialised to zero, so a freshly
   ''' created position already carries 1 here before any assignment.
   ''' </summary>
   Private _Preiseinheit As Integer = 1
   Private _PrjNr As String = ""
   Private _Projspez As Integer = 0
   Private _Rabatt As Double = 0.0
   Private _Rapport As Boolean = False
   Private _RecordNr As Integer = 0
   Private _Reserve As Double = 0.0
   Private _SchaetzArbZeitMann As Double = 0.0
   Private _SchaetzArbZeitStunden As Double = 0.0
   Private _SchaetzArbZeitTage As Double = 0.0
   Private _Schluessel As String = ""
   Private _SollMenge As Double = 0.0
   Private _SubunternehmerNr As String = ""
   Private _Text As String = ""
   Private _UnterArt As Integer = 0
   Private _Variante As Integer = 0
   Private _VerschnittAufMenge As Boolean = False
   Private _VerschnittBezeichnung As String = ""
   Private _ZuAbschlagArt As String = ""
   Private _ZuAbschlagAufWas As String = ""
   Private _ZuAbschlagBerücksichtigen As Boolean = False
   Private _ZuAbschlagBetrag As Double = 0.0
   Private _ZuAbschlagFestpreis As Boolean = False
   Private _ZuAbschlagFestpreisSatz As Double = 0.0
   Private _ZuAbschlagFremdSatz As Double = 0.0
   Private _ZuAbschlagLohnSatz As Double = 0.0
   Private _ZuAbschlagMaterialSatz As Double = 0.0
   Private _ZuAbschlagProzBetr As Boolean = False

   ''' <summary>
   ''' Arbeitsminuten is stored independently of Lohnminuten and LohnminutenFertigung; none of the
   ''' three minute values is computed from the others in this class.
   ''' </summary>
   Public Property Arbeitsminuten As Double
      Get
         Return _Arbeitsminuten
      End Get
      Set(value As Double)
         ' Double comparison with <> is exact: assigning 0.1 + 0.2 over a stored 0.3 counts as a
         ' change and raises, and NaN compares unequal even to itself, so assigning NaN over NaN
         ' raises every time. The same holds for every Double property below.
         If value <> _Arbeitsminuten Then
            _Arbeitsminuten = value
            OnPropertyChanged(ArbeitsminutenPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' The integer Bauphase and the text BauphaseBez are stored separately; changing one neither
   ''' clears nor refreshes the other, so keeping them consistent is up to the caller.
   ''' </summary>
   Public Property Bauphase As Integer
      Get
         Return _Bauphase
      End Get
      Set(value As Integer)
         If value <> _Bauphase Then
            _Bauphase = value
            OnPropertyChanged(BauphasePropertyName)
         End If
      End Set
   End Property

   Public Property BauphaseBez As String
      Get
         Return _BauphaseBez
      End Get
      Set(value As String)
         ' Nothing becomes "" and the text is cut to BauphaseBezMaxLen (100) with Left, which
         ' returns shorter strings unchanged. The comparison runs on the cut text, so a
         ' 120-character value whose first 100 characters equal the stored text raises nothing.
         Dim strWert As String = Left(If(value, ""), BauphaseBezMaxLen)
         ' String.Equals on two strings compares ordinally and case-sensitively, so replacing "a"
         ' with "A" counts as a change and raises; this applies to every string setter in the
         ' class.
         If Not String.Equals(strWert, _BauphaseBez) Then
            _BauphaseBez = strWert
            OnPropertyChanged(BauphaseBezPropertyName)
         End If
      End Set
   End Property

   Public Property BearbeitetAm As Date?
      Get
         Return _BearbeitetAm
      End Get
      Set(value As Date?)
         ' value = _BearbeitetAm is a lifted comparison that yields Nothing when either side is
         ' Nothing; GetValueOrDefault turns that into False and Not makes it True. So assigning
         ' Nothing over Nothing, a date over Nothing, or Nothing over a date always stores and
         ' raises, while two equal dates skip. Example: setting Nothing twice raises the event
         ' twice.
         If Not (value = _BearbeitetAm).GetValueOrDefault() Then
            _BearbeitetAm = value
            OnPropertyChanged(BearbeitetAmPropertyName)
         End If
      End Set
   End Property

   Public Property BearbeitetVon As String
      Get
         Return _BearbeitetVon
      End Get
      Set(value As String)
         ' Cut to BearbeitetVonMaxLen (100) after replacing Nothing with "", so the stored name is
         ' always between 0 and 100 characters long.
         Dim strWert As String = Left(If(value, ""), BearbeitetVonMaxLen)
         If Not String.Equals(strWert, _BearbeitetVon) Then
            _BearbeitetVon = strWert
            OnPropertyChanged(BearbeitetVonPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Bemerkung ist ein Textfeld und unterstützt formatiertes HTML
   ''' </summary>
   ''' <remarks>
   ''' DB-Abgleich: Kann maxmimal 255 Zeichen lang sein
   ''' </remarks>
   ''' <returns></returns>
   Public Property Bemerkung As String
      Get
         Return _Bemerkung
      End Get
      Set(value As String)
         ' Only Nothing is normalised here; unlike the length-limited setters no Left cut is
         ' applied, so text of any length, HTML markup included, is stored and compared whole, and
         ' the 255-character figure above is not applied by this setter.
         Dim strWert As String = If(value, "")
         If Not String.Equals(strWert, _Bemerkung) Then
            _Bemerkung = strWert
            OnPropertyChanged(BemerkungPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' BereichBis and BereichVon are set independently and never checked against each other, so
   ''' BereichVon greater than BereichBis is accepted and stored as given.
   ''' </summary>
   Public Property BereichBis As Integer
      Get
         Return _BereichBis
      End Get
      Set(value As Integer)
         If value <> _BereichBis Then
            _BereichBis = value
            OnPropertyChanged(BereichBisPropertyName)
         End If
      End Set
   End Property

   Public Property BereichVon As Integer
      Get
         Return _BereichVon
      End Get
      Set(value As Integer)
         If value <> _BereichVon Then
            _BereichVon = value
            OnPropertyChanged(BereichVonPropertyName)
         End If
      End Set
   End Property

   Public Property Bezeichnung As String
      Get
         Return _Bezeichnung
      End Get
      Set(value As String)
         ' Cut to BezeichnungMaxLen (80): a 90-character name keeps only its first 80 characters,
         ' and a later assignment of the full 90 again compares equal and raises nothing.
         Dim strWert As String = Left(If(value, ""), BezeichnungMaxLen)
         If Not String.Equals(strWert, _Bezeichnung) Then
            _Bezeichnung = strWert
            OnPropertyChanged(BezeichnungPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Kennzeichnet ob das Bild gedruckt wird.
   ''' </summary>
   ''' <returns></returns>
   Public Property BildDruck As Boolean
      Get
         Return _BildDruck
      End Get
      Set(value As Boolean)
         ' Boolean setters raise only on a real flip: assigning True to a flag that is already
         ' True is silent, so listeners see BildDruck only when it toggles.
         If value <> _BildDruck Then
            _BildDruck = value
            OnPropertyChanged(BildDruckPropertyName)
         End If
      End Set
   End Property

   Public Property BildPfad As String
      Get
         Return _BildPfad
      End Get
      Set(value As String)
         ' The path is stored only as text cut to 255 characters; nothing here checks that it is
         ' well formed or that a file exists, and a path longer than 255 is kept truncated.
         Dim strWert As String = Left(If(value, ""), BildPfadMaxLen)
         If Not String.Equals(strWert, _BildPfad) Then
            _BildPfad = strWert
            OnPropertyChanged(BildPfadPropertyName)
         End If
      End Set
   End Property

   Public Property BildPfadAufmaßBer As String
      Get
         Return _BildPfadAufmaßBer
      End Get
      Set(value As String)
         ' BildPfadAufmaßBer has its own field and its own 255-character cut; setting it does not
         ' touch BildPfad, and the reverse holds as well.
         Dim strWert As String = Left(If(value, ""), BildPfadAufmaßBerMaxLen)
         If Not String.Equals(strWert, _BildPfadAufmaßBer) Then
            _BildPfadAufmaßBer = strWert
            OnPropertyChanged(BildPfadAufmaßBerPropertyName)
         End If
      End Set
   End Property

   Public Property Collapse As Boolean
      Get
         Return _Collapse
      End Get
      Set(value As Boolean)
         ' Collapse has no link to any other property here; toggling it changes nothing but its
         ' own field and its own notification.
         If value <> _Collapse Then
            _Collapse = value
            OnPropertyChanged(CollapsePropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' DatumVon and DatumBis follow the same Nothing rule as BearbeitetAm and are not compared with
   ''' each other, so an end date before the start date is accepted.
   ''' </summary>
   Public Property DatumBis As Date?
      Get
         Return _DatumBis
      End Get
      Set(value As Date?)
         If Not (value = _DatumBis).GetValueOrDefault() Then
            _DatumBis = value
            OnPropertyChanged(DatumBisPropertyName)
         End If
      End Set
   End Property

   Public Property DatumVon As Date?
      Get
         Return _DatumVon
      End Get
      Set(value As Date?)
         ' Because the lifted comparison treats Nothing as unequal to anything, clearing DatumVon
         ' that is already Nothing still stores Nothing again and raises DatumVon.
         If Not (value = _DatumVon).GetValueOrDefault() Then
            _DatumVon = value
            OnPropertyChanged(DatumVonPropertyName)
         End If
      End Set
   End Property

   Public Property EHPreis As Double
      Get
         Return _EHPreis
      End Get
      Set(value As Double)
         ' EHPreis, Festpreis and Rabatt are stored as entered; no price in this class is
         ' recalculated when another changes, so setting Rabatt leaves EHPreis and Festpreis as
         ' they were.
         If value <> _EHPreis Then
            _EHPreis = value
            OnPropertyChanged(EHPreisPropertyName)
         End If
      End Set
   End Property

   Public Property ErstelltAm As Date?
      Get
         Return _ErstelltAm
      End Get
      Set(value As Date?)
         ' Like the other date setters, each assignment of Nothing raises ErstelltAm even when the
         ' field already holds Nothing; two identical non-empty dates are the only case that stays
         ' silent.
         If Not (value = _ErstelltAm).GetValueOrDefault() Then
            _ErstelltAm = value
            OnPropertyChanged(ErstelltAmPropertyName)
         End If
      End Set
   End Property

   Public Property ErstelltVon As String
      Get
         Return _ErstelltVon
      End Get
      Set(value As String)
         ' Cut to ErstelltVonMaxLen (100); a Nothing creator becomes "", so ErstelltVon and
         ' BearbeitetVon are never Nothing.
         Dim strWert As String = Left(If(value, ""), ErstelltVonMaxLen)
         If Not String.Equals(strWert, _ErstelltVon) Then
            _ErstelltVon = strWert
            OnPropertyChanged(ErstelltVonPropertyName)
         End If
      End Set
   End Property

   Public Property Fertigstellungsgrad As Double
      Get
         Return _Fertigstellungsgrad
      End Get
      Set(value As Double)
         ' Any Double is accepted; no range such as 0 to 100 or 0 to 1 is enforced, so negative or
         ' very large values are stored and announced like any other.
         If value <> _Fertigstellungsgrad Then
            _Fertigstellungsgrad = value
            OnPropertyChanged(FertigstellungsgradPropertyName)
         End If
      End Set
   End Property

   Public Property Festpreis As Double
      Get
         Return _Festpreis
      End Get
      Set(value As Double)
         If value <> _Festpreis Then
            _Festpreis = value
            OnPropertyChanged(FestpreisPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' The three cost groups Fremd, Lohn and Material each carry their own Gemeinkosten and Gewinn
   ''' rates; these setters only store the rates and do not adjust FremdKosten, Lohnwert or
   ''' Materialwert.
   ''' </summary>
   Public Property FremdGemeinkostenSatz As Double
      Get
         Return _FremdGemeinkostenSatz
      End Get
      Set(value As Double)
         If value <> _FremdGemeinkostenSatz Then
            _FremdGemeinkostenSatz = value
            OnPropertyChanged(FremdGemeinkostenSatzPropertyName)
         End If
      End Set
   End Property

   Public Property FremdGewinnSatz As Double
      Get
         Return _FremdGewinnSatz
      End Get
      Set(value As Double)
         If value <> _FremdGewinnSatz Then
            _FremdGewinnSatz = value
            OnPropertyChanged(FremdGewinnSatzPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Fremdgruppe, Lohngruppe and Materialgruppe are raw Integer codes with 0 as their starting
   ''' value; none is looked up or validated here.
   ''' </summary>
   Public Property Fremdgruppe As Integer
      Get
         Return _Fremdgruppe
      End Get
      Set(value As Integer)
         If value <> _Fremdgruppe Then
            _Fremdgruppe = value
            OnPropertyChanged(FremdgruppePropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Sofern es eine abweichende Angabe gibt und es ist eine Liste mit reinem Fremdleistungsanteil, so kann sie hier eingetragen werden.
   ''' </summary>
   ''' <returns></returns>
   Public Property FremdKosten As Double
      Get
         Return _FremdKosten
      End Get
      Set(value As Double)
         If value <> _FremdKosten Then
            _FremdKosten = value
            OnPropertyChanged(FremdKostenPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Held as a raw Integer with no conversion to an enum and no check of allowed values, unlike
   ''' PosArt, which is mapped through GetPosArtEnum.
   ''' </summary>
   Public Property GewinnVerrechnungstyp As Integer
      Get
         Return _GewinnVerrechnungstyp
      End Get
      Set(value As Integer)
         If value <> _GewinnVerrechnungstyp Then
            _GewinnVerrechnungstyp = value
            OnPropertyChanged(GewinnVerrechnungstypPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' HauptpositionsArt, Herkunft and Intervall are plain integer codes; any Integer, negative ones
   ''' included, is stored and raised without checking.
   ''' </summary>
   Public Property HauptpositionsArt As Integer
      Get
         Return _HauptpositionsArt
      End Get
      Set(value As Integer)
         If value <> _HauptpositionsArt Then
            _HauptpositionsArt = value
            OnPropertyChanged(HauptpositionsArtPropertyName)
         End If
      End Set
   End Property

   Public Property Herkunft As Integer
      Get
         Return _Herkunft
      End Get
      Set(value As Integer)
         If value <> _Herkunft Then
            _Herkunft = value
            OnPropertyChanged(HerkunftPropertyName)
         End If
      End Set
   End Property

   Public Property Intervall As Integer
      Get
         Return _Intervall
      End Get
      Set(value As Integer)
         If value <> _Intervall Then
            _Intervall = value
            OnPropertyChanged(IntervallPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' IstMenge and IstMengenText are independent; setting the number does not update the text, and
   ''' setting the text does not parse it into IstMenge.
   ''' </summary>
   Public Property IstMenge As Double
      Get
         Return _IstMenge
      End Get
      Set(value As Double)
         If value <> _IstMenge Then
            _IstMenge = value
            OnPropertyChanged(IstMengePropertyName)
         End If
      End Set
   End Property

   Public Property IstMengenText As String
      Get
         Return _IstMengenText
      End Get
      Set(value As String)
         ' Only Nothing is normalised; there is no MaxLen for IstMengenText, so text of any length
         ' is stored whole.
         Dim strWert As String = If(value, "")
         If Not String.Equals(strWert, _IstMengenText) Then
            _IstMengenText = strWert
            OnPropertyChanged(IstMengenTextPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' LfdNr is neither kept unique nor consecutive here; the setter accepts duplicates, gaps and
   ''' negative numbers.
   ''' </summary>
   Public Property LfdNr As Integer
      Get
         Return _LfdNr
      End Get
      Set(value As Integer)
         If value <> _LfdNr Then
            _LfdNr = value
            OnPropertyChanged(LfdNrPropertyName)
         End If
      End Set
   End Property

   Public Property LieferantenNr As String
      Get
         Return _LieferantenNr
      End Get
      Set(value As String)
         ' Cut to LieferantenNrMaxLen (7): "12345678" is stored as "1234567", so two numbers that
         ' differ only after the seventh character end up identical.
         Dim strWert As String = Left(If(value, ""), LieferantenNrMaxLen)
         If Not String.Equals(strWert, _LieferantenNr) Then
            _LieferantenNr = strWert
            OnPropertyChanged(LieferantenNrPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Bereits bezahlter Lohn
   ''' </summary>
   ''' <returns></returns>
   Public Property LohnBezahlt As Double
      Get
         Return _LohnBezahlt
      End Get
      Set(value As Double)
         ' No check against Lohnwert or any other amount takes place, so a paid wage larger than
         ' the wage value is stored as given.
         If value <> _LohnBezahlt Then
            _LohnBezahlt = value
            OnPropertyChanged(LohnBezahltPropertyName)
         End If
      End Set
   End Property

   Public Property LohnGemeinkostenSatz As Double
      Get
         Return _LohnGemeinkostenSatz
      End Get
      Set(value As Double)
         If value <> _LohnGemeinkostenSatz Then
            _LohnGemeinkostenSatz = value
            OnPropertyChanged(LohnGemeinkostenSatzPropertyName)
         End If
      End Set
   End Property

   Public Property LohnGewinnSatz As Double
      Get
         Return _LohnGewinnSatz
      End Get
      Set(value As Double)
         If value <> _LohnGewinnSatz Then
            _LohnGewinnSatz = value
            OnPropertyChanged(LohnGewinnSatzPropertyName)
         End If
      End Set
   End Property

   Public Property Lohngruppe As Integer
      Get
         Return _Lohngruppe
      End Get
      Set(value As Integer)
         If value <> _Lohngruppe Then
            _Lohngruppe = value
            OnPropertyChanged(LohngruppePropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Lohnminuten and LohnminutenFertigung are separate values; neither is a part or sum of the
   ''' other in this class.
   ''' </summary>
   Public Property Lohnminuten As Double
      Get
         Return _Lohnminuten
      End Get
      Set(value As Double)
         If value <> _Lohnminuten Then
            _Lohnminuten = value
            OnPropertyChanged(LohnminutenPropertyName)
         End If
      End Set
   End Property

   Public Property LohnminutenFertigung As Double
      Get
         Return _LohnminutenFertigung
      End Get
      Set(value As Double)
         If value <> _LohnminutenFertigung Then
            _LohnminutenFertigung = value
            OnPropertyChanged(LohnminutenFertigungPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Lohnwert is stored as assigned and is not derived from Lohnminuten, Lohngruppe or the Lohn
   ''' rates inside this class.
   ''' </summary>
   Public Property Lohnwert As Double
      Get
         Return _Lohnwert
      End Get
      Set(value As Double)
         If value <> _Lohnwert Then
            _Lohnwert = value
            OnPropertyChanged(LohnwertPropertyName)
         End If
      End Set
   End Property

   Public Property MaterialGemeinkostenSatz As Double
      Get
         Return _MaterialGemeinkostenSatz
      End Get
      Set(value As Double)
         If value <> _MaterialGemeinkostenSatz Then
            _MaterialGemeinkostenSatz = value
            OnPropertyChanged(MaterialGemeinkostenSatzPropertyName)
         End If
      End Set
   End Property

   Public Property MaterialGewinnSatz As Double
      Get
         Return _MaterialGewinnSatz
      End Get
      Set(value As Double)
         If value <> _MaterialGewinnSatz Then
            _MaterialGewinnSatz = value
            OnPropertyChanged(MaterialGewinnSatzPropertyName)
         End If
      End Set
   End Property

   Public Property Materialgruppe As Integer
      Get
         Return _Materialgruppe
      End Get
      Set(value As Integer)
         If value <> _Materialgruppe Then
            _Materialgruppe = value
            OnPropertyChanged(MaterialgruppePropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Informativ. Sofern eine aktuelle Liste einen abweichenden Wert enthält, so kann er hier eingtragen werden.
   ''' </summary>
   ''' <returns></returns>
   Public Property MaterialKosten As Double
      Get
         ' MaterialKosten is held apart from Materialwert; assigning one leaves the other
         ' unchanged, so both can differ freely.
         Return _MaterialKosten
      End Get
      Set(value As Double)
         If value <> _MaterialKosten Then
            _MaterialKosten = value
            OnPropertyChanged(MaterialKostenPropertyName)
         End If
      End Set
   End Property

   Public Property Materialwert As Double
      Get
         Return _Materialwert
      End Get
      Set(value As Double)
         If value <> _Materialwert Then
            _Materialwert = value
            OnPropertyChanged(MaterialwertPropertyName)
         End If
      End Set
   End Property

   Public Property Mengeneinheit As String
      Get
         Return _Mengeneinheit
      End Get
      Set(value As String)
         ' Cut to MengeneinheitMaxLen (10): "Quadratmeter" has 12 characters and is stored as
         ' "Quadratmet".
         Dim strWert As String = Left(If(value, ""), MengeneinheitMaxLen)
         If Not String.Equals(strWert, _Mengeneinheit) Then
            _Mengeneinheit = strWert
            OnPropertyChanged(MengeneinheitPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Falls es sich um einen Nachtrag handelt, so hat die Position einen Typ
   ''' </summary>
   ''' <returns></returns>
   Public Property Nachtragstyp As Integer
      Get
         Return _Nachtragstyp
      End Get
      Set(value As Integer)
         ' Starts at 0 like the other integer codes; any value is stored without checking against
         ' a list of types.
         If value <> _Nachtragstyp Then
            _Nachtragstyp = value
            OnPropertyChanged(NachtragstypPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' NettoMenge, SollMenge and IstMenge are three independent quantities; none is computed from
   ''' another when one changes.
   ''' </summary>
   Public Property NettoMenge As Double
      Get
         Return _NettoMenge
      End Get
      Set(value As Double)
         If value <> _NettoMenge Then
            _NettoMenge = value
            OnPropertyChanged(NettoMengePropertyName)
         End If
      End Set
   End Property

   Public Property Nr As String
      Get
         Return _Nr
      End Get
      Set(value As String)
         ' Cut to NrMaxLen (50); Nr, NrStamm and PosNr are each limited to 50 characters but are
         ' not checked for uniqueness or format.
         Dim strWert As String = Left(If(value, ""), NrMaxLen)
         If Not String.Equals(strWert, _Nr) Then
            _Nr = strWert
            OnPropertyChanged(NrPropertyName)
         End If
      End Set
   End Property

   Public Property NrStamm As String
      Get
         Return _NrStamm
      End Get
      Set(value As String)
         Dim strWert As String = Left(If(value, ""), NrStammMaxLen)
         If Not String.Equals(strWert, _NrStamm) Then
            _NrStamm = strWert
            OnPropertyChanged(NrStammPropertyName)
         End If
      End Set
   End Property

   Public Property NrStammLeist As String
      Get
         Return _NrStammLeist
      End Get
      Set(value As String)
         ' NrStammLeist allows 255 characters, far more than NrStamm's 50, and the two are stored
         ' without any link.
         Dim strWert As String = Left(If(value, ""), NrStammLeistMaxLen)
         If Not String.Equals(strWert, _NrStammLeist) Then
            _NrStammLeist = strWert
            OnPropertyChanged(NrStammLeistPropertyName)
         End If
      End Set
   End Property

   Public Property PosArt As String
      Get
         Return _PosArt
      End Get
      Set(value As String)
         ' The one-character cut happens before the comparison, so only a change of the first
         ' character ever counts as a change of PosArt.
         Dim strWert As String = Left(If(value, ""), PosArtMaxLen)
         If Not String.Equals(strWert, _PosArt) Then
            _PosArt = strWert
            ' Both names are raised because PosArtEnum is recomputed from PosArt on every read;
            ' without the second call, views bound to PosArtEnum would keep showing the old enum
            ' value.
            OnPropertyChanged(PosArtPropertyName)
            OnPropertyChanged(PosArtEnumPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Reads PosArt through its property and maps it with GetPosArtEnum on each access, so it always
   ''' matches the current code; an empty PosArt yields POSITION_LEER.
   ''' </summary>
   ReadOnly Property PosArtEnum As EnumPosArt
      Get
         Return GetPosArtEnum(PosArt)
      End Get
   End Property

   Public Property PosNr As String
      Get
         Return _PosNr
      End Get
      Set(value As String)
         ' Cut to PosNrMaxLen (50) after replacing Nothing with "", so an unnumbered position
         ' holds "" rather than Nothing.
         Dim strWert As String = Left(If(value, ""), PosNrMaxLen)
         If Not String.Equals(strWert, _PosNr) Then
            _PosNr = strWert
            OnPropertyChanged(PosNrPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Any Integer is accepted, including 0 and negative values; only the initial value of 1 sets
   ''' this property apart.
   ''' </summary>
   Public Property Preiseinheit As Integer
      Get
         Return _Preiseinheit
      End Get
      Set(value As Integer)
         If value <> _Preiseinheit Then
            _Preiseinheit = value
            OnPropertyChanged(PreiseinheitPropertyName)
         End If
      End Set
   End Property

   Public Property PrjNr As String
      Get
         Return _PrjNr
      End Get
      Set(value As String)
         ' Cut to PrjNrMaxLen (8): a 10-character project number keeps its first 8, so two numbers
         ' differing only in the last two characters are stored alike.
         Dim strWert As String = Left(If(value, ""), PrjNrMaxLen)
         If Not String.Equals(strWert, _PrjNr) Then
            _PrjNr = strWert
            OnPropertyChanged(PrjNrPropertyName)
         End If
      End Set
   End Property

   Public Property Projspez As Integer
      Get
         Return _Projspez
      End Get
      Set(value As Integer)
         If value <> _Projspez Then
            _Projspez = value
            OnPropertyChanged(ProjspezPropertyName)
         End If
      End Set
   End Property

   Public Property Rabatt As Double
      Get
         Return _Rabatt
      End Get
      Set(value As Double)
         ' Rabatt takes any Double; no range is enforced, so values above 100 or below zero are
         ' stored unchanged.
         If value <> _Rabatt Then
            _Rabatt = value
            OnPropertyChanged(RabattPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Mehrarbeit die Angefordert wird, wesshalb sie nicht ins Angebot kam
   ''' </summary>
   ''' <remarks>
   ''' DB-Abgleich: Ist numeric!
   ''' </remarks>
   ''' <returns></returns>
   Public Property Rapport As Boolean
      Get
         Return _Rapport
      End Get
      Set(value As Boolean)
         ' Only True or False can be held; the numeric column value noted above has to be turned
         ' into a Boolean before it reaches this setter.
         If value <> _Rapport Then
            _Rapport = value
            OnPropertyChanged(RapportPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Plain Integer with no uniqueness or sign check; 0 is also the starting value, so a fresh
   ''' object and one assigned 0 look the same here.
   ''' </summary>
   Public Property RecordNr As Integer
      Get
         Return _RecordNr
      End Get
      Set(value As Integer)
         If value <> _RecordNr Then
            _RecordNr = value
            OnPropertyChanged(RecordNrPropertyName)
         End If
      End Set
   End Property

   Public Property Reserve As Double
      Get
         Return _Reserve
      End Get
      Set(value As Double)
         If value <> _Reserve Then
            _Reserve = value
            OnPropertyChanged(ReservePropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' SchaetzArbZeitMann, SchaetzArbZeitStunden and SchaetzArbZeitTage are three separate values;
   ''' changing the hours does not recompute the days or the other way round.
   ''' </summary>
   Public Property SchaetzArbZeitMann As Double
      Get
         Return _SchaetzArbZeitMann
      End Get
      Set(value As Double)
         If value <> _SchaetzArbZeitMann Then
            _SchaetzArbZeitMann = value
            OnPropertyChanged(SchaetzArbZeitMannPropertyName)
         End If
      End Set
   End Property

   Public Property SchaetzArbZeitStunden As Double
      Get
         Return _SchaetzArbZeitStunden
      End Get
      Set(value As Double)
         If value <> _SchaetzArbZeitStunden Then
            _SchaetzArbZeitStunden = value
            OnPropertyChanged(SchaetzArbZeitStundenPropertyName)
         End If
      End Set
   End Property

   Public Property SchaetzArbZeitTage As Double
      Get
         Return _SchaetzArbZeitTage
      End Get
      Set(value As Double)
         If value <> _SchaetzArbZeitTage Then
            _SchaetzArbZeitTage = value
            OnPropertyChanged(SchaetzArbZeitTagePropertyName)
         End If
      End Set
   End Property

   Public Property Schluessel As String
      Get
         Return _Schluessel
      End Get
      Set(value As String)
         ' Cut to SchluesselMaxLen (32): a 40-character key keeps its first 32 characters, so keys
         ' that agree in those 32 become equal.
         Dim strWert As String = Left(If(value, ""), SchluesselMaxLen)
         If Not String.Equals(strWert, _Schluessel) Then
            _Schluessel = strWert
            OnPropertyChanged(SchluesselPropertyName)
         End If
      End Set
   End Property

   Public Property SollMenge As Double
      Get
         Return _SollMenge
      End Get
      Set(value As Double)
         If value <> _SollMenge Then
            _SollMenge = value
            OnPropertyChanged(SollMengePropertyName)
         End If
      End Set
   End Property

   Public Property SubunternehmerNr As String
      Get
         Return _SubunternehmerNr
      End Get
      Set(value As String)
         ' SubunternehmerNr shares the 7-character limit of LieferantenNr, but the two are
         ' separate fields and are never copied into each other.
         Dim strWert As String = Left(If(value, ""), SubunternehmerNrMaxLen)
         If Not String.Equals(strWert, _SubunternehmerNr) Then
            _SubunternehmerNr = strWert
            OnPropertyChanged(SubunternehmerNrPropertyName)
         End If
      End Set
   End Property

   Public Property Text As String
      Get
         Return _Text
      End Get
      Set(value As String)
         ' No MaxLen applies to Text; only Nothing is replaced with "", so long descriptive text
         ' is kept whole.
         Dim strWert As String = If(value, "")
         If Not String.Equals(strWert, _Text) Then
            _Text = strWert
            OnPropertyChanged(TextPropertyName)
         End If
      End Set
   End Property

   Public Property UnterArt As Integer
      Get
         Return _UnterArt
      End Get
      Set(value As Integer)
         If value <> _UnterArt Then
            _UnterArt = value
            OnPropertyChanged(UnterArtPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' UnterArt and Variante are stored as plain integers with 0 as default; no combination of them
   ''' is checked.
   ''' </summary>
   Public Property Variante As Integer
      Get
         Return _Variante
      End Get
      Set(value As Integer)
         If value <> _Variante Then
            _Variante = value
            OnPropertyChanged(VariantePropertyName)
         End If
      End Set
   End Property

   Public Property VerschnittAufMenge As Boolean
      Get
         Return _VerschnittAufMenge
      End Get
      Set(value As Boolean)
         If value <> _VerschnittAufMenge Then
            _VerschnittAufMenge = value
            OnPropertyChanged(VerschnittAufMengePropertyName)
         End If
      End Set
   End Property

   Public Property VerschnittBezeichnung As String
      Get
         Return _VerschnittBezeichnung
      End Get
      Set(value As String)
         ' Cut to VerschnittBezeichnungMaxLen (20); the label is stored independently of the
         ' VerschnittAufMenge flag.
         Dim strWert As String = Left(If(value, ""), VerschnittBezeichnungMaxLen)
         If Not String.Equals(strWert, _VerschnittBezeichnung) Then
            _VerschnittBezeichnung = strWert
            OnPropertyChanged(VerschnittBezeichnungPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagArt As String
      Get
         Return _ZuAbschlagArt
      End Get
      Set(value As String)
         ' ZuAbschlagArt and ZuAbschlagAufWas each keep a single character, like PosArt, but
         ' unlike PosArt no enum is derived from them here.
         Dim strWert As String = Left(If(value, ""), ZuAbschlagArtMaxLen)
         If Not String.Equals(strWert, _ZuAbschlagArt) Then
            _ZuAbschlagArt = strWert
            OnPropertyChanged(ZuAbschlagArtPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagAufWas As String
      Get
         Return _ZuAbschlagAufWas
      End Get
      Set(value As String)
         Dim strWert As String = Left(If(value, ""), ZuAbschlagAufWasMaxLen)
         If Not String.Equals(strWert, _ZuAbschlagAufWas) Then
            _ZuAbschlagAufWas = strWert
            OnPropertyChanged(ZuAbschlagAufWasPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' The ZuAbschlag flags and rates are all stored independently; switching
   ''' ZuAbschlagBerücksichtigen or ZuAbschlagFestpreis off does not reset ZuAbschlagBetrag or any
   ''' rate.
   ''' </summary>
   Public Property ZuAbschlagBerücksichtigen As Boolean
      Get
         Return _ZuAbschlagBerücksichtigen
      End Get
      Set(value As Boolean)
         If value <> _ZuAbschlagBerücksichtigen Then
            _ZuAbschlagBerücksichtigen = value
            OnPropertyChanged(ZuAbschlagBerücksichtigenPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagBetrag As Double
      Get
         Return _ZuAbschlagBetrag
      End Get
      Set(value As Double)
         If value <> _ZuAbschlagBetrag Then
            _ZuAbschlagBetrag = value
            OnPropertyChanged(ZuAbschlagBetragPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagFestpreis As Boolean
      Get
         Return _ZuAbschlagFestpreis
      End Get
      Set(value As Boolean)
         If value <> _ZuAbschlagFestpreis Then
            _ZuAbschlagFestpreis = value
            OnPropertyChanged(ZuAbschlagFestpreisPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagFestpreisSatz As Double
      Get
         Return _ZuAbschlagFestpreisSatz
      End Get
      Set(value As Double)
         If value <> _ZuAbschlagFestpreisSatz Then
            _ZuAbschlagFestpreisSatz = value
            OnPropertyChanged(ZuAbschlagFestpreisSatzPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' ZuAbschlagFremdSatz, ZuAbschlagLohnSatz and ZuAbschlagMaterialSatz mirror the three cost
   ''' groups; each accepts any Double and raises only its own name.
   ''' </summary>
   Public Property ZuAbschlagFremdSatz As Double
      Get
         Return _ZuAbschlagFremdSatz
      End Get
      Set(value As Double)
         If value <> _ZuAbschlagFremdSatz Then
            _ZuAbschlagFremdSatz = value
            OnPropertyChanged(ZuAbschlagFremdSatzPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagLohnSatz As Double
      Get
         Return _ZuAbschlagLohnSatz
      End Get
      Set(value As Double)
         If value <> _ZuAbschlagLohnSatz Then
            _ZuAbschlagLohnSatz = value
            OnPropertyChanged(ZuAbschlagLohnSatzPropertyName)
         End If
      End Set
   End Property

   Public Property ZuAbschlagMaterialSatz As Double
      Get
         Return _ZuAbschlagMaterialSatz
      End Get
      Set(value As Double)
         If value <> _ZuAbschlagMaterialSatz Then
            _ZuAbschlagMaterialSatz = value
            OnPropertyChanged(ZuAbschlagMaterialSatzPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' ZuAbschlagProzBetr is a flag of its own; toggling it does not convert ZuAbschlagBetrag
   ''' between a percentage and an amount in this class.
   ''' </summary>
   Public Property ZuAbschlagProzBetr As Boolean
      Get
         Return _ZuAbschlagProzBetr
      End Get
      Set(value As Boolean)
         If value <> _ZuAbschlagProzBetr Then
            _ZuAbschlagProzBetr = value
            OnPropertyChanged(ZuAbschlagProzBetrPropertyName)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Shared, so codes can be mapped without an instance. Nothing or "" gives POSITION_LEER;
   ''' otherwise the character code of the first character is used only if EnumPosArt has a member
   ''' with exactly that value. Example: for "A", Asc gives 65, so the member valued 65 is returned
   ''' if one exists, else POSITION_LEER.
   ''' </summary>
   Public Shared Function GetPosArtEnum(pstrPosArt As String) As EnumPosArt
      Dim PosEnum As EnumPosArt

      ' The emptiness test guards pstrPosArt(0), which would throw on Nothing or on an empty
      ' string.
      If (Not String.IsNullOrEmpty(pstrPosArt)) Then
         ' Erstes Zeichen als Ascii
         Dim intPosArtAscii As Integer = Asc(pstrPosArt(0))
         ' IsDefined guards the cast: without it CType would turn any character code into an enum
         ' value that has no named member.
         If System.Enum.IsDefined(GetType(EnumPosArt), intPosArtAscii) Then
            PosEnum = CType(intPosArtAscii, EnumPosArt)
         Else
            ' The unknown-code fallback gives the same POSITION_LEER as the empty case, so callers
            ' cannot tell an unknown character from a missing one by the result alone.
            PosEnum = EnumPosArt.POSITION_LEER
         End If
      Else
         PosEnum = EnumPosArt.POSITION_LEER
      End If

      Return PosEnum
   End Function

End Class
End Namespace
