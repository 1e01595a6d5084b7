' Holds one Vormaske record as a change-notifying entity. Each stored property has a private
' backing field. Its setter normalises the incoming value: Nothing becomes "" and strings are cut
' to a fixed length. The setter then skips values equal to the stored one, and otherwise stores
' the value and passes a name constant to the inherited OnPropertyChanged. A few properties are
' computed rather than stored. BTelefon and BAdresseOhneTel split the single BAdresse string at
' its first "»". HName1VornameVorNachname reorders HName1 around a comma. Adressgruppe and
' KundenNr read the first character and the rest of HNr. The setters of those source fields also
' raise the computed names, since the computed properties have no field of their own to trigger a
' notification.
Option Explicit On
Option Strict On

Namespace Common.VB.Data.Entities
	''' <summary> Ein Projekt.Vormaske | Element 
	''' </summary>
	Public Class RepVormaske
		Inherits Common.VB.Classes.PropertyChangedBase
		Implements IVormaske

		''' <summary>
		''' The PropertyName constants are the strings handed to OnPropertyChanged, so a listener
		''' matching by name must compare against these values rather than the property identifiers.
		''' The MaxLen constants give the cut-off length each string setter applies. Only the
		''' HAnrede, HNr and Preisbasis setters read their MaxLen constant; the others repeat the
		''' same number as a literal, so changing a constant here alone does not change the
		''' truncation.
		''' </summary>
		Public Const AbnahmeAmPropertyName As String = "AbnahmeAm"
		Public Const AngebotAdressePropertyName As String = "AngebotAdresse"
		''' <summary>
		''' Adressgruppe has no setter; this name is raised by the HNr setter, because the value is
		''' computed from the first character of HNr on every read.
		''' </summary>
		Public Const AdressgruppePropertyName As String = "Adressgruppe"
		''' <summary>
		''' The AngebotMailadresse setter uses the literal 255 rather than this constant, so the two
		''' must be kept equal by hand.
		''' </summary>
		Public Const AngebotMailadresseMaxLen As Int32 = 255
		Public Const AngebotMailadressePropertyName As String = "AngebotMailadresse"
		Public Const AngebotsabgabePropertyName As String = "Angebotsabgabe"
		Public Const AnschreibenPropertyName As String = "Anschreiben"
		Public Const ArbAufDruckDatumPropertyName As String = "ArbAufDruckDatum"
		Public Const AuftragsbestMailadresseMaxLen As Int32 = 255
		Public Const AuftragsbestMailadressePropertyName As String = "AuftragsbestMailadresse"
		Public Const AuftragseingangPropertyName As String = "Auftragseingang"
		Public Const AusführungGeplantBisPropertyName As String = "AusführungGeplantBis"
		Public Const AusführungGeplantVonPropertyName As String = "AusführungGeplantVon"
		Public Const AusführungIstBisPropertyName As String = "AusführungIstBis"
		Public Const AusführungIstVonPropertyName As String = "AusführungIstVon"
		Public Const AuszuführendeArbeitenPropertyName As String = "AuszuführendeArbeiten"
		Public Const AutoNrPropertyName As String = "AutoNr"
		Public Const BAdressePropertyName As String = "BAdresse"
		''' <summary>
		''' Raised together with BTelefonPropertyName by the BAdresse setter. The two split
		''' properties write through BAdresse and have no notification of their own, so their
		''' bindings refresh only through that setter.
		''' </summary>
		Public Const BAdresseOhneTelPropertyName As String = "BAdresseOhneTel"
		Public Const BemerkungPropertyName As String = "Bemerkung"
		Public Const BestellzeichenMaxLen As Int32 = 100
		Public Const BestellzeichenPropertyName As String = "Bestellzeichen"
		Public Const BNrMaxLen As Int32 = 50
		Public Const BNrPropertyName As String = "BNr"
		Public Const BTelefonPropertyName As String = "BTelefon"
		Public Const DruckAufbewahrungPropertyName As String = "DruckAufbewahrung"
		Public Const EndwertPropertyName As String = "Endwert"
		Public Const FahrtpauschalePropertyName As String = "Fahrtpauschale"
		Public Const GutschriftMailadresseMaxLen As Int32 = 255
		Public Const GutschriftMailadressePropertyName As String = "GutschriftMailadresse"
		Public Const GutschriftNrMaxLen As Int32 = 8
		Public Const GutschriftNrPropertyName As String = "GutschriftNr"
		Public Const HAnredeMaxLen As Int32 = 25
		Public Const HAnredePropertyName As String = "HAnrede"
		Public Const HFaxMaxLen As Int32 = 50
		Public Const HFaxPropertyName As String = "HFax"
		Public Const HName1MaxLen As Int32 = 50
		Public Const HName1PropertyName As String = "HName1"
		''' <summary>
		''' Raised by the HName1 setter, because HName1VornameVorNachname is recomputed from HName1
		''' on each read.
		''' </summary>
		Public Const HName1VornameVorNachnamePropertyName As String = "HName1VornameVorNachname"
		Public Const HName2MaxLen As Int32 = 50
		Public Const HName2PropertyName As String = "HName2"
		Public Const HName3MaxLen As Int32 = 50
		Public Const HName3PropertyName As String = "HName3"
		Public Const HName4MaxLen As Int32 = 50
		Public Const HName4PropertyName As String = "HName4"
		Public Const HNrMaxLen As Int32 = 10
		Public Const HNrPropertyName As String = "HNr"
		Public Const HOrtMaxLen As Int32 = 50
		Public Const HOrtPropertyName As String = "HOrt"
		Public Const HPLZMaxLen As Int32 = 5
		Public Const HPLZPropertyName As String = "HPLZ"
		Public Const HStraßeMaxLen As Int32 = 50
		Public Const HStraßePropertyName As String = "HStraße"
		Public Const HTelefonMaxLen As Int32 = 50
		''' <summary>
		''' Used by the HTelefon1 property, so a listener filtering by name must use this constant
		''' to see HTelefon1 change.
		''' </summary>
		Public Const HTelefonPropertyName As String = "HTelefon"
		Public Const IstSynchronisiertPropertyName As String = "IstSynchronisiert"
		''' <summary>
		''' Raised by the HNr setter alongside Adressgruppe, because KundenNr depends both on the
		''' characters after the first one of HNr and on the group read from that first character.
		''' </summary>
		Public Const KundenNrPropertyName As String = "KundenNr"
		Public Const LBedMaxLen As Int32 = 255
		Public Const LBedPropertyName As String = "LBed"
		Public Const LetztenPreisVerwendenPropertyName As String = "LetztenPreisVerwenden"
		''' <summary>
		''' Raised by the LieferDatum property; likewise LieferungTextPropertyName is raised by
		''' Lieferung, so these notified names differ from the public property names.
		''' </summary>
		Public Const LieferungDatumPropertyName As String = "LieferungDatum"
		Public Const LieferungTextMaxLen As Int32 = 50
		Public Const LieferungTextPropertyName As String = "LieferungText"
		Public Const LohnanteilPropertyName As String = "Lohnanteil"
		Public Const MaterialPropertyName As String = "Material"
		Public Const MWStPropertyName As String = "MWSt"
		Public Const PosErhöhenMaxLen As Int32 = 50
		Public Const PosErhöhenPropertyName As String = "PosErhöhen"
		Public Const PosStartMaxLen As Int32 = 50
		Public Const PosStartPropertyName As String = "PosStart"
		Public Const PreisbasisMaxLen As Int32 = 20
		Public Const PreisbasisPropertyName As String = "Preisbasis"
		Public Const ProjektartMaxLen As Int32 = 255
		Public Const ProjektartPropertyName As String = "Projektart"
		Public Const RechnungMailadresseMaxLen As Int32 = 255
		Public Const RechnungMailadressePropertyName As String = "RechnungMailadresse"
		Public Const RechnungsAdressePropertyName As String = "RechnungsAdresse"
		Public Const RechnungsDatumPropertyName As String = "RechnungsDatum"
		Public Const RechnungsNrMaxLen As Int32 = 8
		Public Const RechnungsNrPropertyName As String = "RechnungsNr"
		Public Const RecordNrPropertyName As String = "RecordNr"
		''' <summary>
		''' The Rep constants from here on are the names raised by BDatum, Bezeichnung, BName,
		''' EDatum, EName, PrjRepNr and Suchbegriff respectively, so binding code must filter on
		''' these constants rather than on the property identifiers.
		''' </summary>
		Public Const RepBDatumPropertyName As String = "RepBDatum"
		Public Const RepBezeichnungPropertyName As String = "RepBezeichnung"
		Public Const RepBNameMaxLen As Int32 = 50
		Public Const RepBNamePropertyName As String = "RepBName"
		Public Const RepEDatumPropertyName As String = "RepEDatum"
		Public Const RepENameMaxLen As Int32 = 50
		Public Const RepENamePropertyName As String = "RepEName"
		Public Const RepNrMaxLen As Int32 = 8
		Public Const RepNrPropertyName As String = "RepNr"
		Public Const RepSuchbegriffMaxLen As Int32 = 50
		Public Const RepSuchbegriffPropertyName As String = "RepSuchbegriff"
		Public Const RundungPropertyName As String = "Rundung"
		Public Const SachbearbeiterMaxLen As Int32 = 50
		Public Const SachbearbeiterPropertyName As String = "Sachbearbeiter"
		Public Const SchlußtextPropertyName As String = "Schlußtext"
		Public Const SicherheitsleistungPropertyName As String = "Sicherheitsleistung"
		Public Const StatusMaxLen As Int32 = 50
		Public Const StatusPropertyName As String = "Status"
		Public Const SynchronisierungPropertyName As String = "Synchronisierung"
		Public Const Technischer_LeiterMaxLen As Int32 = 100
		Public Const Technischer_LeiterPropertyName As String = "Technischer_Leiter"
		Public Const TitelErhöhenMaxLen As Int32 = 50
		Public Const TitelErhöhenPropertyName As String = "TitelErhöhen"
		Public Const TitelStartMaxLen As Int32 = 50
		Public Const TitelStartPropertyName As String = "TitelStart"
		Public Const VolumenPropertyName As String = "Volumen"
		Public Const Werbezeilen1PropertyName As String = "Werbezeilen1"
		Public Const Werbezeilen2PropertyName As String = "Werbezeilen2"
		Public Const WetterabhängigPropertyName As String = "Wetterabhängig"
		Public Const WiedervorlagePropertyName As String = "Wiedervorlage"
		Public Const Währung1MaxLen As Int32 = 3
		Public Const Währung1PropertyName As String = "Währung1"
		Public Const Währung2MaxLen As Int32 = 3
		Public Const Währung2PropertyName As String = "Währung2"
		Public Const ZBedFristPropertyName As String = "ZBedFrist"
		Public Const ZBedSkontoPropertyName As String = "ZBedSkonto"
		Public Const ZBedSkontoZeitPropertyName As String = "ZBedSkontoZeit"
		Public Const ZBedTextMaxLen As Int32 = 255
		Public Const ZBedTextPropertyName As String = "ZBedText"
		Public Const ZeitPropertyName As String = "Zeit"
		Public Const ZuAbschlagPropertyName As String = "ZuAbschlag"
		Public Const ZuschlagsfristPropertyName As String = "Zuschlagsfrist"

		''' <summary>
		''' Nullable date properties store the passed value with no range check; assigning Nothing
		''' clears the date.
		''' </summary>
		Public Property AbnahmeAm() As Date? Implements IVormaske.AbnahmeAm
			Get
				Return m_AbnahmeAm
			End Get
			Set
				' With Date? operands the = is lifted. If either side is Nothing the result is
				' Nothing, which If treats as False, so assigning Nothing, or assigning anything
				' while the field holds Nothing, always stores the value and raises the
				' notification. Only two equal non-null dates return early.
				If value = m_AbnahmeAm Then Return
				m_AbnahmeAm = value
				OnPropertyChanged(AbnahmeAmPropertyName)
			End Set
		End Property
		Private m_AbnahmeAm As Date? = Nothing

		''' <summary>Vormaskeadressgruppe (Kunde/Lieferant/Personal)
		''' </summary>
		Public ReadOnly Property Adressgruppe() As EnumAdressgruppe Implements IVormaske.Adressgruppe
			Get
				' Takes the first character of HNr and lets Adresse.GetAdressgruppe map it to a
				' group; Left of an empty HNr gives "". Nothing is cached, so the group always
				' reflects the current HNr, and the HNr setter raises this name when that changes.
				Return Common.VB.Data.Entities.Adresse.GetAdressgruppe(Strings.Left(Me.HNr & "", 1))
			End Get
		End Property

		''' <summary>
		''' String backing fields start as "", and each stored string setter appends "" to its
		''' input, which turns Nothing into "". A stored string is therefore never Nothing, and
		''' getters can be used with IndexOf or Length without a null check.
		''' </summary>
		Private m_AngebotAdresse As String = ""
		Public Property AngebotAdresse() As String Implements IVormaske.AngebotAdresse
			Get
				Return m_AngebotAdresse
			End Get
			Set
				' No truncation here: AngebotAdresse accepts text of any length, unlike the mail
				' address properties.
				Dim newValue As String = value & ""
				If newValue = m_AngebotAdresse Then Return
				m_AngebotAdresse = newValue
				OnPropertyChanged(AngebotAdressePropertyName)
			End Set
		End Property

		''' <summary>
		''' Not listed in IVormaske, like Anschreiben, DruckAufbewahrung, Lohnanteil, Preisbasis and
		''' a few others, so it cannot be reached through an IVormaske reference.
		''' </summary>
		Public Property AngebotMailadresse() As String
			Get
				Return m_AngebotMailadresse
			End Get
			Set
				' Truncation runs before the equality check, so the comparison sees the stored
				' form. With a current value of 255 characters, assigning a longer string whose
				' first 255 characters match changes nothing and raises no notification.
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_AngebotMailadresse Then Return
				m_AngebotMailadresse = newValue
				OnPropertyChanged(AngebotMailadressePropertyName)
			End Set
		End Property
		Private m_AngebotMailadresse As String = ""

		Public Property Angebotsabgabe() As Date? Implements IVormaske.Angebotsabgabe
			Get
				Return m_Angebotsabgabe
			End Get
			Set
				If value = m_Angebotsabgabe Then Return
				m_Angebotsabgabe = value
				OnPropertyChanged(AngebotsabgabePropertyName)
			End Set
		End Property
		Private m_Angebotsabgabe As Date? = Nothing

		Public Property Anschreiben() As String
			Get
				Return m_Anschreiben
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_Anschreiben Then Return
				m_Anschreiben = newValue
				OnPropertyChanged(AnschreibenPropertyName)
			End Set
		End Property
		Private m_Anschreiben As String = ""

		Public Property ArbAufDruckDatum() As Date? Implements IVormaske.ArbAufDruckDatum
			Get
				Return m_ArbAufDruckDatum
			End Get
			Set
				If value = m_ArbAufDruckDatum Then Return
				m_ArbAufDruckDatum = value
				OnPropertyChanged(ArbAufDruckDatumPropertyName)
			End Set
		End Property
		Private m_ArbAufDruckDatum As Date? = Nothing

		Public Property AuftragsbestMailadresse() As String
			Get
				Return m_AuftragsbestMailadresse
			End Get
			Set
				' Same 255-character cut as AngebotMailadresse, applied before the comparison, so
				' overlong input is shortened silently rather than rejected.
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_AuftragsbestMailadresse Then Return
				m_AuftragsbestMailadresse = newValue
				OnPropertyChanged(AuftragsbestMailadressePropertyName)
			End Set
		End Property
		Private m_AuftragsbestMailadresse As String = ""

		Public Property Auftragseingang() As Date? Implements IVormaske.Auftragseingang
			Get
				Return m_Auftragseingang
			End Get
			Set
				If value = m_Auftragseingang Then Return
				m_Auftragseingang = value
				OnPropertyChanged(AuftragseingangPropertyName)
			End Set
		End Property
		Private m_Auftragseingang As Date? = Nothing

		Public Property AusführungGeplantBis() As Date? Implements IVormaske.AusführungGeplantBis
			Get
				Return m_AusführungGeplantBis
			End Get
			Set
				If value = m_AusführungGeplantBis Then Return
				m_AusführungGeplantBis = value
				OnPropertyChanged(AusführungGeplantBisPropertyName)
			End Set
		End Property
		Private m_AusführungGeplantBis As Date? = Nothing

		Public Property AusführungGeplantVon() As Date? Implements IVormaske.AusführungGeplantVon
			Get
				Return m_AusführungGeplantVon
			End Get
			Set
				If value = m_AusführungGeplantVon Then Return
				m_AusführungGeplantVon = value
				OnPropertyChanged(AusführungGeplantVonPropertyName)
			End Set
		End Property
		Private m_AusführungGeplantVon As Date? = Nothing

		Public Property AusführungIstBis() As Date? Implements IVormaske.AusführungIstBis
			Get
				Return m_AusführungIstBis
			End Get
			Set
				If value = m_AusführungIstBis Then Return
				m_AusführungIstBis = value
				OnPropertyChanged(AusführungIstBisPropertyName)
			End Set
		End Property
		Private m_AusführungIstBis As Date? = Nothing

		Public Property AusführungIstVon() As Date? Implements IVormaske.AusführungIstVon
			Get
				Return m_AusführungIstVon
			End Get
			Set
				If value = m_AusführungIstVon Then Return
				m_AusführungIstVon = value
				OnPropertyChanged(AusführungIstVonPropertyName)
			End Set
		End Property
		Private m_AusführungIstVon As Date? = Nothing

		''' <summary>
		''' Free text without truncation, like Anschreiben, Bemerkung, Material and Zeit; only the
		''' Nothing-to-"" normalisation applies.
		''' </summary>
		Public Property AuszuführendeArbeiten() As String Implements IVormaske.AuszuführendeArbeiten
			Get
				Return m_AuszuführendeArbeiten
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_AuszuführendeArbeiten Then Return
				m_AuszuführendeArbeiten = newValue
				OnPropertyChanged(AuszuführendeArbeitenPropertyName)
			End Set
		End Property
		Private m_AuszuführendeArbeiten As String = ""

		''' <summary>
		''' Boolean and Int32 setters compare directly. These types have no null state, so an
		''' unchanged value returns before any notification.
		''' </summary>
		Public Property AutoNr() As Boolean Implements IVormaske.AutoNr
			Get
				Return m_AutoNr
			End Get
			Set
				If value = m_AutoNr Then Return
				m_AutoNr = value
				OnPropertyChanged(AutoNrPropertyName)
			End Set
		End Property
		Private m_AutoNr As Boolean = False

		''' <summary>
		''' BAdresse holds two parts in one string: the telephone text, a "»" separator, then the
		''' address text. BTelefon and BAdresseOhneTel split it on read and rebuild it on write, so
		''' this field is the single store for both.
		''' </summary>
		Public Property BAdresse() As String Implements IVormaske.BAdresse
			Get
				Return m_BAdresse
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_BAdresse Then Return
				m_BAdresse = newValue
				' The two split names are raised here as well, because writes through BTelefon or
				' BAdresseOhneTel end in this setter, which performs the change check for them.
				OnPropertyChanged(BAdressePropertyName)
				OnPropertyChanged(BAdresseOhneTelPropertyName)
				OnPropertyChanged(BTelefonPropertyName)
			End Set
		End Property
		Private m_BAdresse As String = ""

		''' <summary>
		''' Returns the text after the first "»", or the whole BAdresse when there is no separator,
		''' so an address stored without a telephone part reads back unchanged.
		''' </summary>
		Public Property BAdresseOhneTel() As String Implements IVormaske.BAdresseOhneTel
			Get
				If Me.BAdresse.IndexOf("»") < 0 Then
					Return Me.BAdresse
				Else
					' IndexOf is 0-based while Mid is 1-based, hence + 2 to start one character
					' past the separator. For "0123»Main St" IndexOf gives 4 and Mid from 6 yields
					' "Main St"; for "0123»" the start lies past the end and the result is "".
					Return Strings.Mid(Me.BAdresse, Me.BAdresse.IndexOf("»") + 2)
				End If
			End Get
			Set(value As String)
				' Always writes a separator, even when BTelefon is empty. On a BAdresse of "Main
				' St" with no separator, assigning "X" produces "»X", which then reads back as
				' BTelefon "" and BAdresseOhneTel "X".
				Me.BAdresse = Me.BTelefon & "»" & value
			End Set
		End Property

		Public Property Bemerkung() As String Implements IVormaske.Bemerkung
			Get
				Return m_Bemerkung
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_Bemerkung Then Return
				m_Bemerkung = newValue
				OnPropertyChanged(BemerkungPropertyName)
			End Set
		End Property
		Private m_Bemerkung As String = ""

		Public Property Bestellzeichen() As String Implements IVormaske.Bestellzeichen
			Get
				Return m_Bestellzeichen
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 100)
				If newValue = m_Bestellzeichen Then Return
				m_Bestellzeichen = newValue
				OnPropertyChanged(BestellzeichenPropertyName)
			End Set
		End Property
		Private m_Bestellzeichen As String = ""

		Public Property BNr() As String Implements IVormaske.BNr
			Get
				Return m_BNr
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_BNr Then Return
				m_BNr = newValue
				OnPropertyChanged(BNrPropertyName)
			End Set
		End Property
		Private m_BNr As String = ""

		''' <summary>
		''' Returns the text before the first "»", or "" when BAdresse contains no separator, so
		''' plain addresses report no telephone.
		''' </summary>
		Public Property BTelefon() As String Implements IVormaske.BTelefon
			Get
				If Me.BAdresse.IndexOf("»") < 0 Then
					Return String.Empty
				Else
					' Because IndexOf is 0-based, its result equals the number of characters
					' before the separator: "0123»Main St" gives 4, and Left returns "0123".
					Return Strings.Left(Me.BAdresse, Me.BAdresse.IndexOf("»"))
				End If
			End Get
			Set(value As String)
				' Rebuilds BAdresse from the new telephone and the current address part: on "Main
				' St" with no separator, assigning "0123" gives "0123»Main St". A "»" inside the
				' new telephone text becomes the first separator, so setting "a»b" on address
				' "addr" stores "a»b»addr", which reads back as BTelefon "a" and BAdresseOhneTel
				' "b»addr".
				Me.BAdresse = value & "»" & Me.BAdresseOhneTel
			End Set
		End Property

		Public Property DruckAufbewahrung() As Int32
			Get
				Return m_DruckAufbewahrung
			End Get
			Set
				If value = m_DruckAufbewahrung Then Return
				m_DruckAufbewahrung = value
				OnPropertyChanged(DruckAufbewahrungPropertyName)
			End Set
		End Property
		Private m_DruckAufbewahrung As Int32 = 0

		''' <summary>
		''' Double values compare exactly, so any difference, however small, counts as a change. NaN
		''' never equals itself, so assigning NaN stores it and raises the notification every time.
		''' </summary>
		Public Property Endwert() As Double Implements IVormaske.Endwert
			Get
				Return m_Endwert
			End Get
			Set
				If value = m_Endwert Then Return
				m_Endwert = value
				OnPropertyChanged(EndwertPropertyName)
			End Set
		End Property
		Private m_Endwert As Double = 0

		Public Property Fahrtpauschale() As Boolean Implements IVormaske.Fahrtpauschale
			Get
				Return m_Fahrtpauschale
			End Get
			Set
				If value = m_Fahrtpauschale Then Return
				m_Fahrtpauschale = value
				OnPropertyChanged(FahrtpauschalePropertyName)
			End Set
		End Property
		Private m_Fahrtpauschale As Boolean = False

		Public Property GutschriftMailadresse() As String
			Get
				Return m_GutschriftMailadresse
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_GutschriftMailadresse Then Return
				m_GutschriftMailadresse = newValue
				OnPropertyChanged(GutschriftMailadressePropertyName)
			End Set
		End Property
		Private m_GutschriftMailadresse As String = ""

		''' <summary>
		''' Cut to 8 characters, the same length as RechnungsNr and PrjRepNr; longer input is
		''' shortened without any error.
		''' </summary>
		Public Property GutschriftNr() As String Implements IVormaske.GutschriftNr
			Get
				Return m_GutschriftNr
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 8)
				If newValue = m_GutschriftNr Then Return
				m_GutschriftNr = newValue
				OnPropertyChanged(GutschriftNrPropertyName)
			End Set
		End Property
		Private m_GutschriftNr As String = ""

		Public Property HAnrede() As String Implements IVormaske.HAnrede
			Get
				Return m_HAnrede
			End Get
			Set
				' Reads the limit from HAnredeMaxLen (25), so here the constant and the truncation
				' stay in step.
				Dim newValue As String = Strings.Left(value & "", RepVormaske.HAnredeMaxLen)
				If newValue = m_HAnrede Then Return
				m_HAnrede = newValue
				OnPropertyChanged(HAnredePropertyName)
			End Set
		End Property
		Private m_HAnrede As String = ""

		Public Property HFax() As String Implements IVormaske.HFax
			Get
				Return m_HFax
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HFax Then Return
				m_HFax = newValue
				OnPropertyChanged(HFaxPropertyName)
			End Set
		End Property
		Private m_HFax As String = ""

		Public Property HName1() As String Implements IVormaske.HName1
			Get
				Return m_HName1
			End Get
			Set
				' Limited to 50 characters before any reordering, so HName1VornameVorNachname
				' works on the already truncated text.
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HName1 Then Return
				m_HName1 = newValue
				OnPropertyChanged(HName1PropertyName)
				' Raised as well because the reordered name is derived from HName1 on each read
				' and has no setter.
				OnPropertyChanged(HName1VornameVorNachnamePropertyName)
			End Set
		End Property
		Private m_HName1 As String = ""

		''' <summary>
		''' Moves the part before the first comma behind the rest of HName1, joined by one space;
		''' text without a comma is only trimmed. The result is not limited to 50 characters.
		''' </summary>
		Public ReadOnly Property HName1VornameVorNachname() As String Implements IVormaske.HName1VornameVorNachname
			Get
				Dim Result As String
				Dim txt As String = Me.HName1 & ""
				' InStr is 1-based and returns 0 when there is no comma, so x > 0 means a comma
				' exists and x - 1 is the length of the part before it.
				Dim x As Int32 = Strings.InStr(txt, ",")
				If x > 0 Then
					Dim Nachname As String = Trim(Strings.Left(txt, x - 1))
					' Worked through for "Nachname, Vorname": x is 9, the first part is
					' "Nachname", and Mid from 10 trimmed is "Vorname", giving "Vorname Nachname".
					' Only the first comma splits: "A, B, C" becomes "B, C A".
					txt = Trim(Strings.Mid(txt, x + 1)) & " " & Nachname
				End If
				' The final Trim removes the leading space left when nothing follows the comma, so
				' "Nachname," becomes "Nachname"; without a comma it trims HName1 itself.
				Result = Trim(txt)
				Return Result
			End Get
		End Property

		Public Property HName2() As String Implements IVormaske.HName2
			Get
				Return m_HName2
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HName2 Then Return
				m_HName2 = newValue
				OnPropertyChanged(HName2PropertyName)
			End Set
		End Property
		Private m_HName2 As String = ""

		Public Property HName3() As String Implements IVormaske.HName3
			Get
				Return m_HName3
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HName3 Then Return
				m_HName3 = newValue
				OnPropertyChanged(HName3PropertyName)
			End Set
		End Property
		Private m_HName3 As String = ""

		Public Property HName4() As String Implements IVormaske.HName4
			Get
				Return m_HName4
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HName4 Then Return
				m_HName4 = newValue
				OnPropertyChanged(HName4PropertyName)
			End Set
		End Property
		Private m_HName4 As String = ""

		Public Property HNr() As String Implements IVormaske.HNr
			Get
				Return m_HNr
			End Get
			Set
				' Uses HNrMaxLen (10), so KundenNr, which drops the first character, returns at
				' most 9 characters.
				Dim newValue As String = Strings.Left(value & "", HNrMaxLen)
				If newValue = m_HNr Then Return
				m_HNr = newValue
				' Three names are raised because Adressgruppe and KundenNr are both computed from
				' HNr on read and have no setter of their own.
				OnPropertyChanged(HNrPropertyName)
				OnPropertyChanged(AdressgruppePropertyName)
				OnPropertyChanged(KundenNrPropertyName)
			End Set
		End Property
		Private m_HNr As String = ""

		Public Property HOrt() As String Implements IVormaske.HOrt
			Get
				Return m_HOrt
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HOrt Then Return
				m_HOrt = newValue
				OnPropertyChanged(HOrtPropertyName)
			End Set
		End Property
		Private m_HOrt As String = ""

		Public Property HPLZ() As String Implements IVormaske.HPLZ
			Get
				Return m_HPLZ
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 5)
				If newValue = m_HPLZ Then Return
				m_HPLZ = newValue
				OnPropertyChanged(HPLZPropertyName)
			End Set
		End Property
		Private m_HPLZ As String = ""

		Public Property HStraße() As String Implements IVormaske.HStraße
			Get
				Return m_HStraße
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HStraße Then Return
				m_HStraße = newValue
				OnPropertyChanged(HStraßePropertyName)
			End Set
		End Property
		Private m_HStraße As String = ""

		''' <summary>
		''' Named HTelefon1 but stored in m_HTelefon and notified under HTelefonPropertyName. It is
		''' independent of BTelefon, which lives inside BAdresse, so changing one leaves the other
		''' untouched.
		''' </summary>
		Public Property HTelefon1() As String Implements IVormaske.HTelefon1
			Get
				Return m_HTelefon
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_HTelefon Then Return
				m_HTelefon = newValue
				OnPropertyChanged(HTelefonPropertyName)
			End Set
		End Property
		Private m_HTelefon As String = ""

		Public ReadOnly Property IstReparatur() As Boolean Implements IVormaske.IstReparatur
			Get
				' This is always True for this class.
				Return True
			End Get
		End Property

		Public Property IstSynchronisiert() As Boolean Implements IVormaske.IstSynchronisiert
			Get
				Return m_IstSynchronisiert
			End Get
			Set
				If value = m_IstSynchronisiert Then Return
				m_IstSynchronisiert = value
				OnPropertyChanged(IstSynchronisiertPropertyName)
			End Set
		End Property
		Private m_IstSynchronisiert As Boolean = False

		''' <summary>
		''' Returns HNr without its first character unless that character maps to
		''' EnumAdressgruppe.Lieferant, in which case the result is "". Mid from position 2 on an
		''' empty or one-character HNr returns "", so no length check is needed.
		''' </summary>
		Public ReadOnly Property KundenNr() As String Implements IVormaske.KundenNr
			Get
				If Me.Adressgruppe <> EnumAdressgruppe.Lieferant Then
					' For an HNr of "X12345" whose group is not Lieferant, Mid from 2 gives
					' "12345".
					Return Strings.Mid(Me.HNr, 2)
				Else
					Return String.Empty
				End If
			End Get
		End Property

		Public Property LBed() As String Implements IVormaske.LBed
			Get
				Return m_LBed
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_LBed Then Return
				m_LBed = newValue
				OnPropertyChanged(LBedPropertyName)
			End Set
		End Property
		Private m_LBed As String = ""

		Public Property LetztenPreisVerwenden() As Boolean Implements IVormaske.LetztenPreisVerwenden
			Get
				Return m_LetztenPreisVerwenden
			End Get
			Set
				If value = m_LetztenPreisVerwenden Then Return
				m_LetztenPreisVerwenden = value
				OnPropertyChanged(LetztenPreisVerwendenPropertyName)
			End Set
		End Property
		Private m_LetztenPreisVerwenden As Boolean = False

		''' <summary>
		''' Stored in m_LieferungDatum and notified as LieferungDatumPropertyName; like the other
		''' Date? setters, it applies the lifted comparison described at AbnahmeAm.
		''' </summary>
		Public Property LieferDatum() As Date? Implements IVormaske.LieferDatum
			Get
				Return m_LieferungDatum
			End Get
			Set
				If value = m_LieferungDatum Then Return
				m_LieferungDatum = value
				OnPropertyChanged(LieferungDatumPropertyName)
			End Set
		End Property
		Private m_LieferungDatum As Date? = Nothing

		''' <summary>
		''' Stored in m_LieferungText, cut to 50 characters by a literal matching
		''' LieferungTextMaxLen, and notified as LieferungTextPropertyName.
		''' </summary>
		Public Property Lieferung() As String Implements IVormaske.Lieferung
			Get
				Return m_LieferungText
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_LieferungText Then Return
				m_LieferungText = newValue
				OnPropertyChanged(LieferungTextPropertyName)
			End Set
		End Property
		Private m_LieferungText As String = ""

		Public Property Lohnanteil() As Double
			Get
				Return m_Lohnanteil
			End Get
			Set
				If value = m_Lohnanteil Then Return
				m_Lohnanteil = value
				OnPropertyChanged(LohnanteilPropertyName)
			End Set
		End Property
		Private m_Lohnanteil As Double = 0

		Public Property Material() As String Implements IVormaske.Material
			Get
				Return m_Material
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_Material Then Return
				m_Material = newValue
				OnPropertyChanged(MaterialPropertyName)
			End Set
		End Property
		Private m_Material As String = ""

		''' <summary>
		''' Stored exactly as given, with no range check or rounding; as with Endwert, NaN always
		''' counts as a change.
		''' </summary>
		Public Property MWSt() As Double Implements IVormaske.MWSt
			Get
				Return m_MWSt
			End Get
			Set
				If value = m_MWSt Then Return
				m_MWSt = value
				OnPropertyChanged(MWStPropertyName)
			End Set
		End Property
		Private m_MWSt As Double = 0

		Public Property PosErhöhen() As String Implements IVormaske.PosErhöhen
			Get
				Return m_PosErhöhen
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_PosErhöhen Then Return
				m_PosErhöhen = newValue
				OnPropertyChanged(PosErhöhenPropertyName)
			End Set
		End Property
		Private m_PosErhöhen As String = ""

		Public Property PosStart() As String Implements IVormaske.PosStart
			Get
				Return m_PosStart
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_PosStart Then Return
				m_PosStart = newValue
				OnPropertyChanged(PosStartPropertyName)
			End Set
		End Property
		Private m_PosStart As String = ""

		Public Property Preisbasis() As String
			Get
				Return m_Preisbasis
			End Get
			Set
				' One of the few setters that reads its MaxLen constant (20) directly, so editing
				' PreisbasisMaxLen changes the cut here.
				Dim newValue As String = Strings.Left(value & "", RepVormaske.PreisbasisMaxLen)
				If newValue = m_Preisbasis Then Return
				m_Preisbasis = newValue
				OnPropertyChanged(PreisbasisPropertyName)
			End Set
		End Property
		Private m_Preisbasis As String = ""

		Public Property Projektart() As String Implements IVormaske.Projektart
			Get
				Return m_Projektart
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_Projektart Then Return
				m_Projektart = newValue
				OnPropertyChanged(ProjektartPropertyName)
			End Set
		End Property
		Private m_Projektart As String = ""

		Public Property RechnungMailadresse() As String
			Get
				Return m_RechnungMailadresse
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_RechnungMailadresse Then Return
				m_RechnungMailadresse = newValue
				OnPropertyChanged(RechnungMailadressePropertyName)
			End Set
		End Property
		Private m_RechnungMailadresse As String = ""

		Public Property RechnungsAdresse() As String Implements IVormaske.RechnungsAdresse
			Get
				Return m_RechnungsAdresse
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_RechnungsAdresse Then Return
				m_RechnungsAdresse = newValue
				OnPropertyChanged(RechnungsAdressePropertyName)
			End Set
		End Property
		Private m_RechnungsAdresse As String = ""

		Public Property RechnungsDatum() As Date? Implements IVormaske.RechnungsDatum
			Get
				Return m_RechnungsDatum
			End Get
			Set
				If value = m_RechnungsDatum Then Return
				m_RechnungsDatum = value
				OnPropertyChanged(RechnungsDatumPropertyName)
			End Set
		End Property
		Private m_RechnungsDatum As Date? = Nothing

		Public Property RechnungsNr() As String Implements IVormaske.RechnungsNr
			Get
				Return m_RechnungsNr
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 8)
				If newValue = m_RechnungsNr Then Return
				m_RechnungsNr = newValue
				OnPropertyChanged(RechnungsNrPropertyName)
			End Set
		End Property
		Private m_RechnungsNr As String = ""

		''' <summary>
		''' Declared As Int32 while the backing field is declared As Integer; in Visual Basic both
		''' are the same type, so no conversion occurs.
		''' </summary>
		Public Property RecordNr() As Int32 Implements IVormaske.RecordNr
			Get
				Return m_RecordNr
			End Get
			Set
				If value = m_RecordNr Then Return
				m_RecordNr = value
				OnPropertyChanged(RecordNrPropertyName)
			End Set
		End Property
		Private m_RecordNr As Integer = 0

		''' <summary>
		''' Exposed as BDatum but stored in m_RepBDatum and notified under RepBDatumPropertyName.
		''' </summary>
		Public Property BDatum() As Date? Implements IVormaske.BDatum
			Get
				Return m_RepBDatum
			End Get
			Set
				If value = m_RepBDatum Then Return
				m_RepBDatum = value
				OnPropertyChanged(RepBDatumPropertyName)
			End Set
		End Property
		Private m_RepBDatum As Date? = Nothing
		''' <summary>
		''' Unlike the 50-character BName and EName, Bezeichnung is stored without truncation.
		''' </summary>
		Public Property Bezeichnung() As String Implements IVormaske.Bezeichnung
			Get
				Return m_RepBezeichnung
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_RepBezeichnung Then Return
				m_RepBezeichnung = newValue
				OnPropertyChanged(RepBezeichnungPropertyName)
			End Set
		End Property
		Private m_RepBezeichnung As String = ""

		''' <summary>
		''' Cut to 50 characters and notified as RepBNamePropertyName; EName below follows the same
		''' rule with RepENamePropertyName.
		''' </summary>
		Public Property BName() As String Implements IVormaske.BName
			Get
				Return m_RepBName
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_RepBName Then Return
				m_RepBName = newValue
				OnPropertyChanged(RepBNamePropertyName)
			End Set
		End Property
		Private m_RepBName As String = ""

		Public Property EDatum() As Date? Implements IVormaske.EDatum
			Get
				Return m_RepEDatum
			End Get
			Set
				If value = m_RepEDatum Then Return
				m_RepEDatum = value
				OnPropertyChanged(RepEDatumPropertyName)
			End Set
		End Property
		Private m_RepEDatum As Date? = Nothing

		Public Property EName() As String Implements IVormaske.EName
			Get
				Return m_RepEName
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_RepEName Then Return
				m_RepEName = newValue
				OnPropertyChanged(RepENamePropertyName)
			End Set
		End Property
		Private m_RepEName As String = ""

		''' <summary>
		''' Cut to 8 characters and notified under RepNrPropertyName, not under the name PrjRepNr.
		''' </summary>
		Public Property PrjRepNr() As String Implements IVormaske.PrjRepNr
			Get
				Return m_RepNr
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 8)
				If newValue = m_RepNr Then Return
				m_RepNr = newValue
				OnPropertyChanged(RepNrPropertyName)
			End Set
		End Property
		Private m_RepNr As String = ""

		''' <summary>
		''' Cut to 50 characters, matching RepSuchbegriffMaxLen, and notified under
		''' RepSuchbegriffPropertyName.
		''' </summary>
		Public Property Suchbegriff() As String Implements IVormaske.Suchbegriff
			Get
				Return m_RepSuchbegriff
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_RepSuchbegriff Then Return
				m_RepSuchbegriff = newValue
				OnPropertyChanged(RepSuchbegriffPropertyName)
			End Set
		End Property
		Private m_RepSuchbegriff As String = ""

		''' <summary>
		''' Any Int32 is stored, including negative values; the setter applies no range check.
		''' </summary>
		Public Property Rundung() As Int32 Implements IVormaske.Rundung
			Get
				Return m_Rundung
			End Get
			Set
				If value = m_Rundung Then Return
				m_Rundung = value
				OnPropertyChanged(RundungPropertyName)
			End Set
		End Property
		Private m_Rundung As Int32 = 0

		Public Property Sachbearbeiter() As String Implements IVormaske.Sachbearbeiter
			Get
				Return m_Sachbearbeiter
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_Sachbearbeiter Then Return
				m_Sachbearbeiter = newValue
				OnPropertyChanged(SachbearbeiterPropertyName)
			End Set
		End Property
		Private m_Sachbearbeiter As String = ""

		Public Property Schlußtext() As String
			Get
				Return m_Schlußtext
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_Schlußtext Then Return
				m_Schlußtext = newValue
				OnPropertyChanged(SchlußtextPropertyName)
			End Set
		End Property
		Private m_Schlußtext As String = ""

		Public Property Sicherheitsleistung() As Double
			Get
				Return m_Sicherheitsleistung
			End Get
			Set
				If value = m_Sicherheitsleistung Then Return
				m_Sicherheitsleistung = value
				OnPropertyChanged(SicherheitsleistungPropertyName)
			End Set
		End Property
		Private m_Sicherheitsleistung As Double = 0

		Public Property Status() As String Implements IVormaske.Status
			Get
				Return m_Status
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_Status Then Return
				m_Status = newValue
				OnPropertyChanged(StatusPropertyName)
			End Set
		End Property
		Private m_Status As String = ""

		''' <summary>
		''' Kept separately from IstSynchronisiert; setting one flag does not change or notify the
		''' other.
		''' </summary>
		Public Property Synchronisierung() As Boolean Implements IVormaske.Synchronisierung
			Get
				Return m_Synchronisierung
			End Get
			Set
				If value = m_Synchronisierung Then Return
				m_Synchronisierung = value
				OnPropertyChanged(SynchronisierungPropertyName)
			End Set
		End Property
		Private m_Synchronisierung As Boolean = False

		''' <summary>
		''' Cut to 100 characters, the same literal limit as Bestellzeichen.
		''' </summary>
		Public Property Technischer_Leiter() As String Implements IVormaske.Technischer_Leiter
			Get
				Return m_Technischer_Leiter
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 100)
				If newValue = m_Technischer_Leiter Then Return
				m_Technischer_Leiter = newValue
				OnPropertyChanged(Technischer_LeiterPropertyName)
			End Set
		End Property
		Private m_Technischer_Leiter As String = ""

		Public Property TitelErhöhen() As String Implements IVormaske.TitelErhöhen
			Get
				Return m_TitelErhöhen
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_TitelErhöhen Then Return
				m_TitelErhöhen = newValue
				OnPropertyChanged(TitelErhöhenPropertyName)
			End Set
		End Property
		Private m_TitelErhöhen As String = ""

		Public Property TitelStart() As String Implements IVormaske.TitelStart
			Get
				Return m_TitelStart
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 50)
				If newValue = m_TitelStart Then Return
				m_TitelStart = newValue
				OnPropertyChanged(TitelStartPropertyName)
			End Set
		End Property
		Private m_TitelStart As String = ""

		Public Property Volumen() As Double Implements IVormaske.Volumen
			Get
				Return m_Volumen
			End Get
			Set
				If value = m_Volumen Then Return
				m_Volumen = value
				OnPropertyChanged(VolumenPropertyName)
			End Set
		End Property
		Private m_Volumen As Double = 0

		Public Property Werbezeilen1() As Boolean Implements IVormaske.Werbezeilen1
			Get
				Return m_Werbezeilen1
			End Get
			Set
				If value = m_Werbezeilen1 Then Return
				m_Werbezeilen1 = value
				OnPropertyChanged(Werbezeilen1PropertyName)
			End Set
		End Property
		Private m_Werbezeilen1 As Boolean = False

		Public Property Werbezeilen2() As Boolean Implements IVormaske.Werbezeilen2
			Get
				Return m_Werbezeilen2
			End Get
			Set
				If value = m_Werbezeilen2 Then Return
				m_Werbezeilen2 = value
				OnPropertyChanged(Werbezeilen2PropertyName)
			End Set
		End Property
		Private m_Werbezeilen2 As Boolean = False

		Public Property Wetterabhängig() As Int32 Implements IVormaske.Wetterabhängig
			Get
				Return m_Wetterabhängig
			End Get
			Set
				If value = m_Wetterabhängig Then Return
				m_Wetterabhängig = value
				OnPropertyChanged(WetterabhängigPropertyName)
			End Set
		End Property
		Private m_Wetterabhängig As Int32 = 0

		Public Property Wiedervorlage() As Date? Implements IVormaske.Wiedervorlage
			Get
				Return m_Wiedervorlage
			End Get
			Set
				If value = m_Wiedervorlage Then Return
				m_Wiedervorlage = value
				OnPropertyChanged(WiedervorlagePropertyName)
			End Set
		End Property
		Private m_Wiedervorlage As Date? = Nothing

		Public Property Währung1() As String
			Get
				Return m_Währung1
			End Get
			Set
				' Keeps only the first three characters, so a longer input such as a full currency
				' name is shortened to its first three letters.
				Dim newValue As String = Strings.Left(value & "", 3)

				If newValue = m_Währung1 Then Return
				m_Währung1 = newValue
				OnPropertyChanged(Währung1PropertyName)
			End Set
		End Property
		Private m_Währung1 As String = ""

		Public Property Währung2() As String
			Get
				Return m_Währung2
			End Get
			Set
				' Independent of Währung1 but under the same three-character cut and the same
				' early return for unchanged values.
				Dim newValue As String = Strings.Left(value & "", 3)

				If newValue = m_Währung2 Then Return
				m_Währung2 = newValue
				OnPropertyChanged(Währung2PropertyName)
			End Set
		End Property
		Private m_Währung2 As String = ""

		''' <summary>
		''' Stored as any Int32, with no check against ZBedSkontoZeit or against negative values.
		''' </summary>
		Public Property ZBedFrist() As Int32 Implements IVormaske.ZBedFrist
			Get
				Return m_ZBedFrist
			End Get
			Set
				If value = m_ZBedFrist Then Return
				m_ZBedFrist = value
				OnPropertyChanged(ZBedFristPropertyName)
			End Set
		End Property
		Private m_ZBedFrist As Int32 = 0

		''' <summary>
		''' Exact Double comparison as in Endwert; a value differing only in a far decimal place
		''' still raises the notification.
		''' </summary>
		Public Property ZBedSkonto() As Double Implements IVormaske.ZBedSkonto
			Get
				Return m_ZBedSkonto
			End Get
			Set
				If value = m_ZBedSkonto Then Return
				m_ZBedSkonto = value
				OnPropertyChanged(ZBedSkontoPropertyName)
			End Set
		End Property
		Private m_ZBedSkonto As Double = 0

		Public Property ZBedSkontoZeit() As Int32 Implements IVormaske.ZBedSkontoZeit
			Get
				Return m_ZBedSkontoZeit
			End Get
			Set
				If value = m_ZBedSkontoZeit Then Return
				m_ZBedSkontoZeit = value
				OnPropertyChanged(ZBedSkontoZeitPropertyName)
			End Set
		End Property
		Private m_ZBedSkontoZeit As Int32 = 0

		''' <summary>
		''' Cut to 255 characters before the comparison, matching ZBedTextMaxLen.
		''' </summary>
		Public Property ZBedText() As String Implements IVormaske.ZBedText
			Get
				Return m_ZBedText
			End Get
			Set
				Dim newValue As String = Strings.Left(value & "", 255)
				If newValue = m_ZBedText Then Return
				m_ZBedText = newValue
				OnPropertyChanged(ZBedTextPropertyName)
			End Set
		End Property
		Private m_ZBedText As String = ""

		''' <summary>
		''' Held as free text without a length limit; only Nothing is normalised to "".
		''' </summary>
		Public Property Zeit() As String Implements IVormaske.Zeit
			Get
				Return m_Zeit
			End Get
			Set
				Dim newValue As String = value & ""
				If newValue = m_Zeit Then Return
				m_Zeit = newValue
				OnPropertyChanged(ZeitPropertyName)
			End Set
		End Property
		Private m_Zeit As String = ""

		''' <summary>
		''' Not in IVormaske; any Double is stored, positive or negative, with exact comparison.
		''' </summary>
		Public Property ZuAbschlag() As Double
			Get
				Return m_ZuAbschlag
			End Get
			Set
				If value = m_ZuAbschlag Then Return
				m_ZuAbschlag = value
				OnPropertyChanged(ZuAbschlagPropertyName)
			End Set
		End Property
		Private m_ZuAbschlag As Double = 0

		''' <summary>
		''' Like the other Date? properties, assigning Nothing always passes the change check
		''' because of the lifted comparison.
		''' </summary>
		Public Property Zuschlagsfrist() As Date? Implements IVormaske.Zuschlagsfrist
			Get
				Return m_Zuschlagsfrist
			End Get
			Set
				If value = m_Zuschlagsfrist Then Return
				m_Zuschlagsfrist = value
				OnPropertyChanged(ZuschlagsfristPropertyName)
			End Set
		End Property
		Private m_Zuschlagsfrist As Date? = Nothing

	End Class
End Namespace
