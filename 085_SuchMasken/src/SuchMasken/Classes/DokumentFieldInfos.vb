' Keeps two flags per column of a search result grid, one for whether the column is shown
' (Anzeigen) and one for whether it is searched (Suchen), and passes each change to a
' FieldInfoHelper built over a list of FieldInfo column definitions. Some pairs keep their own
' Boolean backing fields and only write to the helper. The others keep no state and read and write
' the helper directly. Every Anzeigen setter hands its value on to the matching Suchen setter, so
' one visibility change always ends as two property-change notifications. No setup call is needed:
' the first access to the helper builds the column list through GetFieldInfos, then the helper
' over that list.
Imports System.ComponentModel.Composition
Imports System.Linq.Expressions
Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl

Namespace SuchMasken.Classes
	''' <summary>
	''' Holds the column choices for the document search screen. Each field has an Anzeigen flag
	''' (column shown) and a Suchen flag (field searched). Setting Anzeigen also sets Suchen to the
	''' same value, but setting Suchen leaves visibility alone.
	''' </summary>
	Public Class DokumentFieldInfos
		Inherits PropertyChangedBase

#Region "Public Fields"

		''' <summary>
		''' These strings are passed to OnPropertyChanged and must match the property names exactly,
		''' or bindings waiting for that change will not update.
		''' </summary>
		Public Const AktVarianteAnzeigenPropertyName As String = "AktVarianteAnzeigen"
		Public Const AktVarianteSuchenPropertyName As String = "AktVarianteSuchen"
		Public Const AngebotssummeAnzeigenPropertyName As String = "AngebotssummeAnzeigen"
		Public Const AngebotssummeSuchenPropertyName As String = "AngebotssummeSuchen"

		Public Const AuszuführendeArbeitenAnzeigenPropertyName As String = "AuszuführendeArbeitenAnzeigen"
		Public Const AuszuführendeArbeitenSuchenPropertyName As String = "AuszuführendeArbeitenSuchen"
		Public Const BemerkungAnzeigenPropertyName As String = "BemerkungAnzeigen"
		Public Const BemerkungSuchenPropertyName As String = "BemerkungSuchen"
		Public Const BestellzeichenAnzeigenPropertyName As String = "BestellzeichenAnzeigen"
		Public Const BestellzeichenSuchenPropertyName As String = "BestellzeichenSuchen"
		Public Const EndwertAnzeigenPropertyName As String = "EndwertAnzeigen"
		Public Const EndwertSuchenPropertyName As String = "EndwertSuchen"
		Public Const GutschriftNrAnzeigenPropertyName As String = "GutschriftNrAnzeigen"
		Public Const GutschriftNrSuchenPropertyName As String = "GutschriftNrSuchen"
		Public Const HEMailAnzeigenPropertyName As String = "HEMailAnzeigen"
		Public Const HEMailSuchenPropertyName As String = "HEMailSuchen"
		Public Const HMobil2AnzeigenPropertyName As String = "HMobil2Anzeigen"
		Public Const HMobil2SuchenPropertyName As String = "HMobil2Suchen"
		Public Const HMobilAnzeigenPropertyName As String = "HMobilAnzeigen"
		Public Const HMobilSuchenPropertyName As String = "HMobilSuchen"
		Public Const HName1AnzeigenPropertyName As String = "HName1Anzeigen"
		Public Const HName1SuchenPropertyName As String = "HName1Suchen"
		Public Const HName2AnzeigenPropertyName As String = "HName2Anzeigen"
		Public Const HName2SuchenPropertyName As String = "HName2Suchen"
		Public Const HNrAnzeigenPropertyName As String = "HNrAnzeigen"
		Public Const HNrSuchenPropertyName As String = "HNrSuchen"
		Public Const HOrtAnzeigenPropertyName As String = "HOrtAnzeigen"
		Public Const HOrtSuchenPropertyName As String = "HOrtSuchen"
		Public Const HPLZAnzeigenPropertyName As String = "HPLZAnzeigen"
		Public Const HPLZSuchenPropertyName As String = "HPLZSuchen"
		Public Const HTelefon1AnzeigenPropertyName As String = "HTelefon1Anzeigen"
		Public Const HTelefon1SuchenPropertyName As String = "HTelefon1Suchen"
		Public Const HTelefon2AnzeigenPropertyName As String = "HTelefon2Anzeigen"
		Public Const HTelefon2SuchenPropertyName As String = "HTelefon2Suchen"
		Public Const PrjBDatumAnzeigenPropertyName As String = "PrjBDatumAnzeigen"
		Public Const PrjBDatumSuchenPropertyName As String = "PrjBDatumSuchen"
		Public Const PrjBNameAnzeigenPropertyName As String = "PrjBNameAnzeigen"
		Public Const PrjBNameSuchenPropertyName As String = "PrjBNameSuchen"
		Public Const PrjEDatumAnzeigenPropertyName As String = "PrjEDatumAnzeigen"
		Public Const PrjEDatumSuchenPropertyName As String = "PrjEDatumSuchen"
		Public Const PrjENameAnzeigenPropertyName As String = "PrjENameAnzeigen"
		Public Const PrjENameSuchenPropertyName As String = "PrjENameSuchen"
		Public Const PrjNrAnzeigenPropertyName As String = "PrjNrAnzeigen"
		Public Const PrjNrSuchenPropertyName As String = "PrjNrSuchen"
		Public Const PrjSuchbegriffAnzeigenPropertyName As String = "PrjSuchbegriffAnzeigen"
		Public Const PrjSuchbegriffSuchenPropertyName As String = "PrjSuchbegriffSuchen"
		Public Const RechnungsNrAnzeigenPropertyName As String = "RechnungsNrAnzeigen"
		Public Const RechnungsNrSuchenPropertyName As String = "RechnungsNrSuchen"
		Public Const RechnungssummeAnzeigenPropertyName As String = "RechnungssummeAnzeigen"
		Public Const RechnungssummeSuchenPropertyName As String = "RechnungssummeSuchen"
		Public Const StatusAnzeigenPropertyName As String = "StatusAnzeigen"
		Public Const StatusSuchenPropertyName As String = "StatusSuchen"

#End Region 'Public Fields

#Region "Private Fields"

		''' <summary>
		''' Fields with a backing value start as True, and their getters return this value rather
		''' than the state held in FieldInfoHelper. A change made directly on an entry in FieldInfos
		''' is therefore not reflected by these getters.
		''' </summary>
		Private _AktVarianteAnzeigen As Boolean = True
		Private _AktVarianteSuchen As Boolean = True
		''' <summary>
		''' Nothing copies these starting values into FieldInfoHelper. The helper only learns a
		''' backed pair's value once one of its setters runs, so until then these fields and the
		''' helper can disagree for that key.
		''' </summary>
		Private _AngebotssummeAnzeigen As Boolean = True
		Private _AngebotssummeSuchen As Boolean = True
		''' <summary>
		''' Starts as Nothing and is filled only by the FieldInfoHelper property. Nothing in the
		''' class clears it, so one helper serves the instance for its whole life.
		''' </summary>
		Private _FieldInfoHelper As FieldInfoHelper
		''' <summary>
		''' Filled only by the FieldInfos property through GetFieldInfos. Like the helper field, it
		''' is never reset.
		''' </summary>
		Private _FieldInfos As List(Of FieldInfo)
		Private _HEMailAnzeigen As Boolean = True
		Private _HEMailSuchen As Boolean = True
		Private _HMobil2Anzeigen As Boolean = True
		Private _HMobil2Suchen As Boolean = True
		Private _HMobilAnzeigen As Boolean = True
		Private _HMobilSuchen As Boolean = True
		Private _HTelefon2Anzeigen As Boolean = True
		Private _HTelefon2Suchen As Boolean = True
		Private _RechnungssummeAnzeigen As Boolean = True
		Private _RechnungssummeSuchen As Boolean = True

#End Region 'Private Fields

#Region "Public Properties"

		''' <summary>
		''' Backed properties store the value first, then push it into FieldInfoHelper, then cascade
		''' to Suchen, and raise their own notification last. Listeners therefore see the Suchen
		''' change before the Anzeigen change.
		''' </summary>
		Public Property AktVarianteAnzeigen As Boolean
			Get
				' Reads only the field, so reading this property never builds FieldInfos and never
				' sees visibility set on the FieldInfo entries from elsewhere.
				Return _AktVarianteAnzeigen
			End Get
			Set(value As Boolean)
				_AktVarianteAnzeigen = value
				' The helper receives the value just stored in the field, so from here on the
				' field and the helper hold the same value for this key.
				FieldInfoHelper.SetIsVisible("AktVariante", _AktVarianteAnzeigen)

				' Assigning the property rather than the field also updates the filter state in
				' FieldInfoHelper and raises the Suchen notification. Showing a column again turns
				' its search back on, overwriting a Suchen choice made separately earlier.
				AktVarianteSuchen = value

				' Example: assigning False calls SetIsVisible with False. The Suchen setter then
				' stores False, calls SetIsFilterActive with False and raises AktVarianteSuchen,
				' and only after that is AktVarianteAnzeigen raised. A binding refreshed by the
				' second notification finds both flags already False.
				OnPropertyChanged(AktVarianteAnzeigenPropertyName)
			End Set
		End Property

		Public Property AktVarianteSuchen As Boolean
			Get
				Return _AktVarianteSuchen
			End Get
			Set(value As Boolean)
				' Setting Suchen on its own never touches visibility, so a hidden column can be
				' searched again if this is set to True afterwards.
				_AktVarianteSuchen = value
				FieldInfoHelper.SetIsFilterActive("AktVariante", _AktVarianteSuchen)

				' The setter never compares with the old value. Assigning the value already held
				' still calls the helper and still notifies, so the cascade from Anzeigen always
				' reaches the helper even when Suchen already had that value.
				OnPropertyChanged(AktVarianteSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' Same order of steps as AktVariante, using the key Angebotssumme. If the field is
		''' renamed, the key string and both constants must change together.
		''' </summary>
		Public Property AngebotssummeAnzeigen As Boolean
			Get
				Return _AngebotssummeAnzeigen
			End Get
			Set(value As Boolean)
				_AngebotssummeAnzeigen = value
				FieldInfoHelper.SetIsVisible("Angebotssumme", _AngebotssummeAnzeigen)

				' Hiding the Angebotssumme column therefore also takes it out of the search. To
				' search a hidden column, set AngebotssummeSuchen to True after this setter has
				' run, because this line overwrites any earlier choice.
				AngebotssummeSuchen = value

				OnPropertyChanged(AngebotssummeAnzeigenPropertyName)
			End Set
		End Property

		Public Property AngebotssummeSuchen As Boolean
			Get
				Return _AngebotssummeSuchen
			End Get
			Set(value As Boolean)
				_AngebotssummeSuchen = value
				FieldInfoHelper.SetIsFilterActive("Angebotssumme", _AngebotssummeSuchen)

				OnPropertyChanged(AngebotssummeSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' Helper-backed properties keep no state of their own; the getter asks FieldInfoHelper on
		''' every read, so it follows changes made through FieldInfos. Unlike the backed properties,
		''' they notify for Anzeigen before cascading to Suchen.
		''' </summary>
		Public Property BestellzeichenAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("Bestellzeichen")
			End Get
			Set(value As Boolean)
				' No field is written before this call. If SetIsVisible throws, nothing in this
				' class has changed and no notification is raised. The backed setters, by
				' contrast, have already stored their field at this point.
				FieldInfoHelper.SetIsVisible("Bestellzeichen", value)

				OnPropertyChanged(BestellzeichenAnzeigenPropertyName)

				' This runs after the Anzeigen notification, so a listener reacting to that
				' notification still reads the old Suchen value.
				BestellzeichenSuchen = value
			End Set
		End Property

		''' <summary>
		''' A change made directly on a FieldInfo entry shows up through this getter but raises no
		''' notification from this class. Bound controls keep the old value until something raises
		''' BestellzeichenSuchen.
		''' </summary>
		Public Property BestellzeichenSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("Bestellzeichen")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("Bestellzeichen", value)

				OnPropertyChanged(BestellzeichenSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' Created on first use from FieldInfos, which in turn builds its list on first use. The
		''' first read or write of any helper-backed flag, or any backed setter, creates both.
		''' </summary>
		Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
			Get
				' Reading FieldInfos here runs GetFieldInfos first when needed. The helper is
				' therefore always constructed with the cached list, never with a freshly built
				' one.
				If IsNothing(_FieldInfoHelper) Then _FieldInfoHelper = New FieldInfoHelper(FieldInfos)
				Return _FieldInfoHelper
			End Get
		End Property

		''' <summary>
		''' Built once per instance by GetFieldInfos; later reads return the same list, so changes
		''' to its entries last for the life of this object.
		''' </summary>
		Public ReadOnly Property FieldInfos As List(Of FieldInfo)
			Get
				' GetFieldInfos always returns a new, non-empty list. After this line _FieldInfos
				' is not Nothing again, so later reads skip GetFieldInfos.
				If IsNothing(_FieldInfos) Then _FieldInfos = GetFieldInfos()
				Return _FieldInfos
			End Get
		End Property

		''' <summary>
		''' GutschriftNr uses the helper-backed order: set visibility, raise its own notification,
		''' then cascade to Suchen, which raises a second notification.
		''' </summary>
		Public Property GutschriftNrAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("GutschriftNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("GutschriftNr", value)

				OnPropertyChanged(GutschriftNrAnzeigenPropertyName)

				GutschriftNrSuchen = value
			End Set
		End Property

		Public Property GutschriftNrSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("GutschriftNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("GutschriftNr", value)

				OnPropertyChanged(GutschriftNrSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' Example: setting True after the column was hidden stores True and shows the column
		''' through the helper. It then turns HEMailSuchen back on, raising HEMailSuchen, and
		''' finally raises HEMailAnzeigen. The getter then answers True from _HEMailAnzeigen without
		''' asking the helper.
		''' </summary>
		Public Property HEMailAnzeigen As Boolean
			Get
				Return _HEMailAnzeigen
			End Get
			Set(value As Boolean)
				_HEMailAnzeigen = value
				FieldInfoHelper.SetIsVisible("HEMail", _HEMailAnzeigen)

				HEMailSuchen = value

				OnPropertyChanged(HEMailAnzeigenPropertyName)
			End Set
		End Property

		Public Property HEMailSuchen As Boolean
			Get
				Return _HEMailSuchen
			End Get
			Set(value As Boolean)
				_HEMailSuchen = value
				FieldInfoHelper.SetIsFilterActive("HEMail", _HEMailSuchen)

				OnPropertyChanged(HEMailSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' HMobil2 and HMobil below differ only in their key strings. Each pair must pass its own
		''' key; a block copied without changing the key would make two properties drive the same
		''' helper entry.
		''' </summary>
		Public Property HMobil2Anzeigen As Boolean
			Get
				Return _HMobil2Anzeigen
			End Get
			Set(value As Boolean)
				_HMobil2Anzeigen = value
				FieldInfoHelper.SetIsVisible("HMobil2", _HMobil2Anzeigen)

				HMobil2Suchen = value

				OnPropertyChanged(HMobil2AnzeigenPropertyName)
			End Set
		End Property

		Public Property HMobil2Suchen As Boolean
			Get
				Return _HMobil2Suchen
			End Get
			Set(value As Boolean)
				_HMobil2Suchen = value
				FieldInfoHelper.SetIsFilterActive("HMobil2", _HMobil2Suchen)

				OnPropertyChanged(HMobil2SuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' Keyed HMobil. Changing this pair leaves the HMobil2 entry untouched even though the keys
		''' share a prefix, because the helper is given the whole string.
		''' </summary>
		Public Property HMobilAnzeigen As Boolean
			Get
				Return _HMobilAnzeigen
			End Get
			Set(value As Boolean)
				_HMobilAnzeigen = value
				FieldInfoHelper.SetIsVisible("HMobil", _HMobilAnzeigen)

				HMobilSuchen = value

				OnPropertyChanged(HMobilAnzeigenPropertyName)
			End Set
		End Property

		Public Property HMobilSuchen As Boolean
			Get
				Return _HMobilSuchen
			End Get
			Set(value As Boolean)
				_HMobilSuchen = value
				FieldInfoHelper.SetIsFilterActive("HMobil", _HMobilSuchen)

				OnPropertyChanged(HMobilSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' HName1 is the FieldName of the Name column that GetFieldInfos builds, so this pair works
		''' on one of the default grid columns.
		''' </summary>
		Public Property HName1Anzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HName1")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HName1", value)

				OnPropertyChanged(HName1AnzeigenPropertyName)

				HName1Suchen = value
			End Set
		End Property

		Public Property HName1Suchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HName1")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HName1", value)

				OnPropertyChanged(HName1SuchenPropertyName)
			End Set
		End Property

		Public Property HName2Anzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HName2")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HName2", value)

				OnPropertyChanged(HName2AnzeigenPropertyName)

				HName2Suchen = value
			End Set
		End Property

		Public Property HName2Suchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HName2")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HName2", value)

				OnPropertyChanged(HName2SuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' HNr is the FieldName of the Kunden-Nr. column in the default list.
		''' </summary>
		Public Property HNrAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HNr", value)

				OnPropertyChanged(HNrAnzeigenPropertyName)

				HNrSuchen = value
			End Set
		End Property

		Public Property HNrSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HNr", value)

				OnPropertyChanged(HNrSuchenPropertyName)
			End Set
		End Property

		Public Property HOrtAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HOrt")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HOrt", value)

				OnPropertyChanged(HOrtAnzeigenPropertyName)

				HOrtSuchen = value
			End Set
		End Property

		Public Property HOrtSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HOrt")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HOrt", value)

				OnPropertyChanged(HOrtSuchenPropertyName)
			End Set
		End Property

		Public Property HPLZAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HPLZ")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HPLZ", value)

				OnPropertyChanged(HPLZAnzeigenPropertyName)

				HPLZSuchen = value
			End Set
		End Property

		Public Property HPLZSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HPLZ")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HPLZ", value)

				OnPropertyChanged(HPLZSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' HTelefon1 is helper-backed, while HTelefon2 below keeps its own fields. After an outside
		''' change to FieldInfos, only HTelefon1Anzeigen reflects it, and the two pairs notify in
		''' opposite orders.
		''' </summary>
		Public Property HTelefon1Anzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("HTelefon1")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("HTelefon1", value)

				OnPropertyChanged(HTelefon1AnzeigenPropertyName)

				HTelefon1Suchen = value
			End Set
		End Property

		Public Property HTelefon1Suchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("HTelefon1")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("HTelefon1", value)

				OnPropertyChanged(HTelefon1SuchenPropertyName)
			End Set
		End Property

		Public Property HTelefon2Anzeigen As Boolean
			Get
				Return _HTelefon2Anzeigen
			End Get
			Set(value As Boolean)
				_HTelefon2Anzeigen = value
				FieldInfoHelper.SetIsVisible("HTelefon2", _HTelefon2Anzeigen)

				' This runs before the HTelefon2Anzeigen notification, the reverse of
				' HTelefon1Anzeigen above, where the Anzeigen notification comes first.
				HTelefon2Suchen = value

				OnPropertyChanged(HTelefon2AnzeigenPropertyName)
			End Set
		End Property

		Public Property HTelefon2Suchen As Boolean
			Get
				Return _HTelefon2Suchen
			End Get
			Set(value As Boolean)
				_HTelefon2Suchen = value
				FieldInfoHelper.SetIsFilterActive("HTelefon2", _HTelefon2Suchen)

				OnPropertyChanged(HTelefon2SuchenPropertyName)
			End Set
		End Property

		Public Property PrjBDatumAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjBDatum")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjBDatum", value)

				OnPropertyChanged(PrjBDatumAnzeigenPropertyName)

				PrjBDatumSuchen = value
			End Set
		End Property

		Public Property PrjBDatumSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjBDatum")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjBDatum", value)

				OnPropertyChanged(PrjBDatumSuchenPropertyName)
			End Set
		End Property

		Public Property PrjBNameAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjBName")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjBName", value)

				OnPropertyChanged(PrjBNameAnzeigenPropertyName)

				PrjBNameSuchen = value
			End Set
		End Property

		Public Property PrjBNameSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjBName")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjBName", value)

				OnPropertyChanged(PrjBNameSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' PrjEDatum is the FieldName of the Erf.-Datum column, which is formatted dd.MM.yy. Hiding
		''' it here also switches off its search through the cascade below.
		''' </summary>
		Public Property PrjEDatumAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjEDatum")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjEDatum", value)

				OnPropertyChanged(PrjEDatumAnzeigenPropertyName)

				PrjEDatumSuchen = value
			End Set
		End Property

		Public Property PrjEDatumSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjEDatum")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjEDatum", value)

				OnPropertyChanged(PrjEDatumSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' PrjEName is the FieldName of the Erfasser column, width 103, the last entry in the
		''' default list.
		''' </summary>
		Public Property PrjENameAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjEName")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjEName", value)

				OnPropertyChanged(PrjENameAnzeigenPropertyName)

				PrjENameSuchen = value
			End Set
		End Property

		Public Property PrjENameSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjEName")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjEName", value)

				OnPropertyChanged(PrjENameSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' PrjNr is the first column of the default list, labelled Prj.-Nr. with width 66.
		''' </summary>
		Public Property PrjNrAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjNr", value)

				OnPropertyChanged(PrjNrAnzeigenPropertyName)

				PrjNrSuchen = value
			End Set
		End Property

		Public Property PrjNrSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjNr", value)

				OnPropertyChanged(PrjNrSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' PrjSuchbegriff is the FieldName of the Schlagworte column, which at 294 is the widest in
		''' the default list.
		''' </summary>
		Public Property PrjSuchbegriffAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("PrjSuchbegriff")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("PrjSuchbegriff", value)

				OnPropertyChanged(PrjSuchbegriffAnzeigenPropertyName)

				PrjSuchbegriffSuchen = value
			End Set
		End Property

		Public Property PrjSuchbegriffSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("PrjSuchbegriff")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("PrjSuchbegriff", value)

				OnPropertyChanged(PrjSuchbegriffSuchenPropertyName)
			End Set
		End Property

		''' <summary>
		''' RechnungsNr reads through the helper, while Rechnungssumme below keeps its own fields.
		''' The two pairs therefore differ both in what their getters see and in their notification
		''' order.
		''' </summary>
		Public Property RechnungsNrAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("RechnungsNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("RechnungsNr", value)

				OnPropertyChanged(RechnungsNrAnzeigenPropertyName)

				RechnungsNrSuchen = value
			End Set
		End Property

		Public Property RechnungsNrSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("RechnungsNr")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("RechnungsNr", value)

				OnPropertyChanged(RechnungsNrSuchenPropertyName)
			End Set
		End Property

		Public Property RechnungssummeAnzeigen As Boolean
			Get
				Return _RechnungssummeAnzeigen
			End Get
			Set(value As Boolean)
				_RechnungssummeAnzeigen = value
				FieldInfoHelper.SetIsVisible("Rechnungssumme", _RechnungssummeAnzeigen)

				' Example: assigning False leaves both _RechnungssummeAnzeigen and
				' _RechnungssummeSuchen False. It raises RechnungssummeSuchen and then
				' RechnungssummeAnzeigen, so one assignment produces two notifications.
				RechnungssummeSuchen = value

				OnPropertyChanged(RechnungssummeAnzeigenPropertyName)
			End Set
		End Property

		Public Property RechnungssummeSuchen As Boolean
			Get
				Return _RechnungssummeSuchen
			End Get
			Set(value As Boolean)
				_RechnungssummeSuchen = value
				FieldInfoHelper.SetIsFilterActive("Rechnungssumme", _RechnungssummeSuchen)

				OnPropertyChanged(RechnungssummeSuchenPropertyName)
			End Set
		End Property

		Public Property StatusAnzeigen As Boolean
			Get
				Return FieldInfoHelper.GetIsVisible("Status")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsVisible("Status", value)

				OnPropertyChanged(StatusAnzeigenPropertyName)

				StatusSuchen = value
			End Set
		End Property

		''' <summary>
		''' Like every Suchen setter, this changes only the filter flag and never IsVisible. The
		''' search side can therefore be switched on its own after an Anzeigen change has set it.
		''' </summary>
		Public Property StatusSuchen As Boolean
			Get
				Return FieldInfoHelper.GetIsFilterActive("Status")
			End Get
			Set(value As Boolean)
				FieldInfoHelper.SetIsFilterActive("Status", value)

				OnPropertyChanged(StatusSuchenPropertyName)
			End Set
		End Property

#End Region 'Public Properties

#Region "Private Methods"

		''' <summary>
		''' Default columns of the result grid, in this order: all read-only, sortable and initially
		''' visible, each with a fixed width. Erf.-Datum is shown as two-digit day, month and year
		''' separated by dots. Each call builds new FieldInfo objects; only FieldInfos calls it,
		''' once per instance.
		''' </summary>
		Private Function GetFieldInfos() As List(Of FieldInfo)
			' The widths add up to 1253 (66 + 147 + 294 + 70 + 214 + 147 + 147 + 65 + 103).
			' ProjektStatus, Hauptkategorie and Unterkategorie have columns here but no Anzeigen
			' or Suchen property in this class, so within this class they change only through
			' FieldInfos. No entry sets a filter flag, so each starts with whatever FieldInfo
			' gives by default.
			Return New List(Of FieldInfo) From {
				New FieldInfo With {.FieldName = "PrjNr", .Header = "Prj.-Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(66)},
				New FieldInfo With {.FieldName = "ProjektStatus", .Header = "Bezeichnung", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(147)},
				New FieldInfo With {.FieldName = "PrjSuchbegriff", .Header = "Schlagworte", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(294)},
				New FieldInfo With {.FieldName = "HNr", .Header = "Kunden-Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(70)},
				New FieldInfo With {.FieldName = "HName1", .Header = "Name", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(214)},
				New FieldInfo With {.FieldName = "Hauptkategorie", .Header = "Hauptkategorie", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(147)},
				New FieldInfo With {.FieldName = "Unterkategorie", .Header = "Unterkategorie", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(147)},
				New FieldInfo With {.FieldName = "PrjEDatum", .Header = "Erf.-Datum", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .DataFormatString = "dd.MM.yy", .Width = New Telerik.Windows.Controls.GridViewLength(65)},
				New FieldInfo With {.FieldName = "PrjEName", .Header = "Erfasser", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New Telerik.Windows.Controls.GridViewLength(103)}
			}
		End Function

#End Region 'Private Methods

	End Class

End Namespace
