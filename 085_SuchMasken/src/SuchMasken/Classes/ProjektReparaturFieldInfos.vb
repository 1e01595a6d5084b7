' Keeps the show and filter switches for 32 find-list columns and applies them to a list of
' FieldInfo column descriptions as IsVisible and IsFilterActive settings. GetFieldInfos builds the
' list once, and a lazily created FieldInfoHelper wraps it; every setter writes through that
' helper by field name. Seventeen columns are switched directly through the helper. Fifteen are
' gated: their setters keep the caller's choice in a private Boolean and pass on only that choice
' combined with the ProjektSuche or ReparaturSuche mode flag. Changing a mode flag pushes its
' group of gated columns again, so the stored choices survive while the mode is off.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl
Imports Telerik.Windows.Controls

Namespace SuchMasken.Classes
    ''' <summary>
    ''' Each column has an Anzeigen/Suchen property pair, and its string key must equal a FieldName
    ''' in GetFieldInfos. Setting an Anzeigen property always sets its Suchen partner to the same
    ''' value, so hiding a column also switches off its filter. Showing it again switches the filter
    ''' back on, overwriting any earlier Suchen choice. Example: HNrSuchen = False, then HNrAnzeigen
    ''' = True leaves HNrSuchen True.
    ''' </summary>
    Public Class ProjektReparaturFieldInfos
        Inherits PropertyChangedBase

#Region "Private Fields"

        ''' <summary>
        ''' Backing fields exist only for the fifteen gated columns. They hold the caller's
        ''' requested state, not the effective one, and they all start True. The matching list
        ''' entries start with IsVisible and IsFilterActive False, which is what the setters would
        ''' push while both mode flags are False.
        ''' </summary>
        Private _AktVarianteAnzeigen As Boolean = True
        Private _AktVarianteSuchen As Boolean = True
        Private _AngebotAdresseAnzeigen As Boolean = True
        Private _AngebotAdresseSuchen As Boolean = True
        Private _AngebotssummeAnzeigen As Boolean = True
        Private _AngebotssummeSuchen As Boolean = True
        Private _ArchAdresseAnzeigen As Boolean = True
        Private _ArchAdresseSuchen As Boolean = True
        Private _AuszuführendeArbeitenAnzeigen As Boolean = True
        Private _AuszuführendeArbeitenSuchen As Boolean = True
        Private _BemerkungAnzeigen As Boolean = True
        Private _BemerkungSuchen As Boolean = True
        Private _EndwertAnzeigen As Boolean = True
        Private _EndwertSuchen As Boolean = True
        ''' <summary>
        ''' Built on first access to the FieldInfoHelper property and never replaced afterwards.
        ''' Every setter and every direct getter goes through it, so all column state ends up in the
        ''' one FieldInfos list it wraps.
        ''' </summary>
        Private _FieldInfoHelper As FieldInfoHelper
        ''' <summary>
        ''' Filled lazily by the FieldInfos property and then kept. The same list instance is handed
        ''' to the helper and exposed publicly, so both work on one set of FieldInfo objects.
        ''' </summary>
        Private _FieldInfos As List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
        Private _HEMailAnzeigen As Boolean = True
        Private _HEMailSuchen As Boolean = True
        Private _HMobil2Anzeigen As Boolean = True
        Private _HMobil2Suchen As Boolean = True
        Private _HMobilAnzeigen As Boolean = True
        Private _HMobilSuchen As Boolean = True
        Private _HTelefon2Anzeigen As Boolean = True
        Private _HTelefon2Suchen As Boolean = True
        Private _NotizenAnzeigen As Boolean = True
        Private _NotizenSuchen As Boolean = True
        Private _PrjBezeichnungAnzeigen As Boolean = True
        Private _PrjBezeichnungSuchen As Boolean = True
        ''' <summary>
        ''' Mode flag for the twelve project-gated columns. It starts False, so those columns stay
        ''' hidden and unfiltered until it is set, whatever their stored choices are.
        ''' </summary>
        Private _ProjektSuche As Boolean = False
        Private _RechnungsAdresseAnzeigen As Boolean = True
        Private _RechnungsAdresseSuchen As Boolean = True
        Private _RechnungssummeAnzeigen As Boolean = True
        Private _RechnungssummeSuchen As Boolean = True
        ''' <summary>
        ''' Mode flag for the three repair-gated columns (AuszuführendeArbeiten, Bemerkung,
        ''' Endwert). It starts False in the same way as _ProjektSuche.
        ''' </summary>
        Private _ReparaturSuche As Boolean = False

#End Region

#Region "Public Properties"

        ''' <summary>
        ''' These names are passed to OnPropertyChanged and must match the property names exactly,
        ''' or bindings to the property will not refresh. Some constants, such as BAdresse, belong
        ''' to direct properties that have no backing field.
        ''' </summary>
        Public Const AktVarianteAnzeigenPropertyName As String = "AktVarianteAnzeigen"

        Public Const AktVarianteSuchenPropertyName As String = "AktVarianteSuchen"

        Public Const AngebotAdresseAnzeigenPropertyName As String = "AngebotAdresseAnzeigen"

        Public Const AngebotAdresseSuchenPropertyName As String = "AngebotAdresseSuchen"

        Public Const AngebotssummeAnzeigenPropertyName As String = "AngebotssummeAnzeigen"

        Public Const AngebotssummeSuchenPropertyName As String = "AngebotssummeSuchen"

        Public Const ArchAdresseAnzeigenPropertyName As String = "ArchAdresseAnzeigen"

        Public Const ArchAdresseSuchenPropertyName As String = "ArchAdresseSuchen"

        Public Const AuszuführendeArbeitenAnzeigenPropertyName As String = "AuszuführendeArbeitenAnzeigen"

        Public Const AuszuführendeArbeitenSuchenPropertyName As String = "AuszuführendeArbeitenSuchen"

        ''' <summary>
        ''' BAdresse is a direct column: no mode flag gates it, and its state lives only in the
        ''' FieldInfo entry.
        ''' </summary>
        Public Const BAdresseAnzeigenPropertyName As String = "BAdresseAnzeigen"

        Public Const BAdresseSuchenPropertyName As String = "BAdresseSuchen"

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

        Public Const NotizenAnzeigenPropertyName As String = "NotizenAnzeigen"

        Public Const NotizenSuchenPropertyName As String = "NotizenSuchen"

        Public Const PrjBDatumAnzeigenPropertyName As String = "PrjBDatumAnzeigen"

        Public Const PrjBDatumSuchenPropertyName As String = "PrjBDatumSuchen"

        Public Const PrjBezeichnungAnzeigenPropertyName As String = "PrjBezeichnungAnzeigen"

        Public Const PrjBezeichnungSuchenPropertyName As String = "PrjBezeichnungSuchen"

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

        ''' <summary>
        ''' ProjektSuche and ReparaturSuche are the two mode switches. Their setters raise only
        ''' their own name, not the names of the gated properties they affect.
        ''' </summary>
        Public Const ProjektSuchePropertyName As String = "ProjektSuche"

        Public Const RechnungsAdresseAnzeigenPropertyName As String = "RechnungsAdresseAnzeigen"

        Public Const RechnungsAdresseSuchenPropertyName As String = "RechnungsAdresseSuchen"

        Public Const RechnungsNrAnzeigenPropertyName As String = "RechnungsNrAnzeigen"

        Public Const RechnungsNrSuchenPropertyName As String = "RechnungsNrSuchen"

        Public Const RechnungssummeAnzeigenPropertyName As String = "RechnungssummeAnzeigen"

        Public Const RechnungssummeSuchenPropertyName As String = "RechnungssummeSuchen"

        Public Const ReparaturSuchePropertyName As String = "ReparaturSuche"

        Public Const StatusAnzeigenPropertyName As String = "StatusAnzeigen"

        Public Const StatusSuchenPropertyName As String = "StatusSuchen"

        ''' <summary>
        ''' Gated pattern, shared by all fifteen gated columns. The getter returns the stored
        ''' request, so it can read True while the column is actually hidden. Example: with
        ''' defaults, AktVarianteAnzeigen reads True, yet the helper holds IsVisible False because
        ''' _ProjektSuche is False.
        ''' </summary>
        Public Property AktVarianteAnzeigen As Boolean
            Set(value As Boolean)
                _AktVarianteAnzeigen = value
                ' The field is stored before this call because the helper receives the combined
                ' value. With _AktVarianteAnzeigen = True and _ProjektSuche = False, the helper
                ' gets False.
                FieldInfoHelper.SetIsVisible("AktVariante", _AktVarianteAnzeigen And _ProjektSuche)
                ' Assigns through the property, not the field, so the Suchen setter applies its
                ' own gating and raises its own notification. The Suchen notification therefore
                ' comes before the Anzeigen one.
                AktVarianteSuchen = value
                ' In gated setters this notification comes last; in direct setters it comes before
                ' the Suchen partner is set. Listeners see the two events in opposite orders for
                ' the two kinds of column.
                OnPropertyChanged(AktVarianteAnzeigenPropertyName)
            End Set
            Get
                Return _AktVarianteAnzeigen
            End Get
        End Property

        ''' <summary>
        ''' Setting Suchen alone leaves visibility alone, so a column can be shown but not filtered.
        ''' The stored value is kept while the mode is off and applied when ProjektSuche turns True.
        ''' </summary>
        Public Property AktVarianteSuchen As Boolean
            Set(value As Boolean)
                _AktVarianteSuchen = value
                ' Uses VB's And on two Booleans: the filter is active only when both the request
                ' and the mode are True. Example: True And False gives False.
                FieldInfoHelper.SetIsFilterActive("AktVariante", _AktVarianteSuchen And _ProjektSuche)
                OnPropertyChanged(AktVarianteSuchenPropertyName)
            End Set
            Get
                Return _AktVarianteSuchen
            End Get
        End Property

        ''' <summary>
        ''' Project-gated like AktVariante: the column only appears when both this request and
        ''' ProjektSuche are True.
        ''' </summary>
        Public Property AngebotAdresseAnzeigen As Boolean
            Set(value As Boolean)
                _AngebotAdresseAnzeigen = value
                FieldInfoHelper.SetIsVisible("AngebotAdresse", _AngebotAdresseAnzeigen And _ProjektSuche)
                AngebotAdresseSuchen = value
                OnPropertyChanged(AngebotAdresseAnzeigenPropertyName)
            End Set
            Get
                Return _AngebotAdresseAnzeigen
            End Get
        End Property

        ''' <summary>
        ''' Holds the filter request for AngebotAdresse. Only its combination with ProjektSuche
        ''' reaches the helper.
        ''' </summary>
        Public Property AngebotAdresseSuchen As Boolean
            Set(value As Boolean)
                _AngebotAdresseSuchen = value
                FieldInfoHelper.SetIsFilterActive("AngebotAdresse", _AngebotAdresseSuchen And _ProjektSuche)
                OnPropertyChanged(AngebotAdresseSuchenPropertyName)
            End Set
            Get
                Return _AngebotAdresseSuchen
            End Get
        End Property

        ''' <summary>
        ''' Angebotssumme is project-gated. Its list entry formats values with "F2" and right-aligns
        ''' them.
        ''' </summary>
        Public Property AngebotssummeAnzeigen As Boolean
            Set(value As Boolean)
                _AngebotssummeAnzeigen = value
                FieldInfoHelper.SetIsVisible("Angebotssumme", _AngebotssummeAnzeigen And _ProjektSuche)
                AngebotssummeSuchen = value
                OnPropertyChanged(AngebotssummeAnzeigenPropertyName)
            End Set
            Get
                Return _AngebotssummeAnzeigen
            End Get
        End Property

        Public Property AngebotssummeSuchen As Boolean
            Set(value As Boolean)
                _AngebotssummeSuchen = value
                FieldInfoHelper.SetIsFilterActive("Angebotssumme", _AngebotssummeSuchen And _ProjektSuche)
                OnPropertyChanged(AngebotssummeSuchenPropertyName)
            End Set
            Get
                Return _AngebotssummeSuchen
            End Get
        End Property

        ''' <summary>
        ''' Project-gated in the same way as AngebotAdresse. The stored choice is applied again
        ''' whenever ProjektSuche changes.
        ''' </summary>
        Public Property ArchAdresseAnzeigen As Boolean
            Set(value As Boolean)
                _ArchAdresseAnzeigen = value
                FieldInfoHelper.SetIsVisible("ArchAdresse", _ArchAdresseAnzeigen And _ProjektSuche)
                ArchAdresseSuchen = value
                OnPropertyChanged(ArchAdresseAnzeigenPropertyName)
            End Set
            Get
                Return _ArchAdresseAnzeigen
            End Get
        End Property

        Public Property ArchAdresseSuchen As Boolean
            Set(value As Boolean)
                _ArchAdresseSuchen = value
                FieldInfoHelper.SetIsFilterActive("ArchAdresse", _ArchAdresseSuchen And _ProjektSuche)
                OnPropertyChanged(ArchAdresseSuchenPropertyName)
            End Set
            Get
                Return _ArchAdresseSuchen
            End Get
        End Property

        ''' <summary>
        ''' Repair-gated: the combination uses _ReparaturSuche instead of _ProjektSuche. The
        ''' ReparaturSuche setter is the one that pushes it again.
        ''' </summary>
        Public Property AuszuführendeArbeitenAnzeigen As Boolean
            Set(value As Boolean)
                _AuszuführendeArbeitenAnzeigen = value
                ' Example: with _AuszuführendeArbeitenAnzeigen = True and _ReparaturSuche = True,
                ' the helper gets True. Turning ReparaturSuche off then pushes False without
                ' changing this stored True.
                FieldInfoHelper.SetIsVisible("AuszuführendeArbeiten", _AuszuführendeArbeitenAnzeigen And _ReparaturSuche)
                AuszuführendeArbeitenSuchen = value
                OnPropertyChanged(AuszuführendeArbeitenAnzeigenPropertyName)
            End Set
            Get
                Return _AuszuführendeArbeitenAnzeigen
            End Get
        End Property

        ''' <summary>
        ''' The filter request is stored so that ReparaturSuche can apply it again later.
        ''' </summary>
        Public Property AuszuführendeArbeitenSuchen As Boolean
            Set(value As Boolean)
                _AuszuführendeArbeitenSuchen = value
                FieldInfoHelper.SetIsFilterActive("AuszuführendeArbeiten", _AuszuführendeArbeitenSuchen And _ReparaturSuche)
                OnPropertyChanged(AuszuführendeArbeitenSuchenPropertyName)
            End Set
            Get
                Return _AuszuführendeArbeitenSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct pattern, shared by the seventeen ungated columns. There is no backing field: the
        ''' setter writes straight into the FieldInfo entry, and the getter reads it back. The
        ''' getter therefore always reports the effective state.
        ''' </summary>
        Public Property BAdresseAnzeigen As Boolean
            Set(value As Boolean)
                ' No mode flag takes part here. The value goes to the helper unchanged.
                FieldInfoHelper.SetIsVisible("BAdresse", value)
                OnPropertyChanged(BAdresseAnzeigenPropertyName)
                ' Set after the Anzeigen notification, so listeners see BAdresseAnzeigen change
                ' before BAdresseSuchen.
                BAdresseSuchen = value
            End Set
            Get
                ' Reading this property also builds the helper and the list on first use, so even
                ' a getter has that side effect.
                Return FieldInfoHelper.GetIsVisible("BAdresse")
            End Get
        End Property

        ''' <summary>
        ''' Direct filter switch. Its entry in GetFieldInfos sets no IsFilterActive, so until the
        ''' first set it reads whatever FieldInfo holds by default.
        ''' </summary>
        Public Property BAdresseSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("BAdresse", value)
                OnPropertyChanged(BAdresseSuchenPropertyName)
            End Set
            Get
                ' Reads the live filter flag from the FieldInfo entry, not from a cached copy.
                Return FieldInfoHelper.GetIsFilterActive("BAdresse")
            End Get
        End Property

        ''' <summary>
        ''' Repair-gated. Bemerkung has its own list entry, separate from Notizen, which is
        ''' project-gated.
        ''' </summary>
        Public Property BemerkungAnzeigen As Boolean
            Set(value As Boolean)
                _BemerkungAnzeigen = value
                FieldInfoHelper.SetIsVisible("Bemerkung", _BemerkungAnzeigen And _ReparaturSuche)
                BemerkungSuchen = value
                OnPropertyChanged(BemerkungAnzeigenPropertyName)
            End Set
            Get
                Return _BemerkungAnzeigen
            End Get
        End Property

        Public Property BemerkungSuchen As Boolean
            Set(value As Boolean)
                _BemerkungSuchen = value
                FieldInfoHelper.SetIsFilterActive("Bemerkung", _BemerkungSuchen And _ReparaturSuche)
                OnPropertyChanged(BemerkungSuchenPropertyName)
            End Set
            Get
                Return _BemerkungSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct column that follows the same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property BestellzeichenAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("Bestellzeichen", value)
                OnPropertyChanged(BestellzeichenAnzeigenPropertyName)
                BestellzeichenSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("Bestellzeichen")
            End Get
        End Property

        Public Property BestellzeichenSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("Bestellzeichen", value)
                OnPropertyChanged(BestellzeichenSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("Bestellzeichen")
            End Get
        End Property

        ''' <summary>
        ''' Repair-gated. Its list entry shows numbers with "F2", so 1234.5 is shown with two
        ''' decimals as 1234.50, using the current culture's decimal separator.
        ''' </summary>
        Public Property EndwertAnzeigen As Boolean
            Set(value As Boolean)
                _EndwertAnzeigen = value
                FieldInfoHelper.SetIsVisible("Endwert", _EndwertAnzeigen And _ReparaturSuche)
                EndwertSuchen = value
                OnPropertyChanged(EndwertAnzeigenPropertyName)
            End Set
            Get
                Return _EndwertAnzeigen
            End Get
        End Property

        ''' <summary>
        ''' Filter request for Endwert, held for use by ReparaturSuche.
        ''' </summary>
        Public Property EndwertSuchen As Boolean
            Set(value As Boolean)
                _EndwertSuchen = value
                FieldInfoHelper.SetIsFilterActive("Endwert", _EndwertSuchen And _ReparaturSuche)
                OnPropertyChanged(EndwertSuchenPropertyName)
            End Set
            Get
                Return _EndwertSuchen
            End Get
        End Property

        ''' <summary>
        ''' Lazy helper. The first access from any setter or getter also triggers the FieldInfos
        ''' build, so no setup call is needed before using the properties.
        ''' </summary>
        Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
            Get
                ' The helper is created over the list returned by FieldInfos, which guarantees the
                ' list exists first.
                If IsNothing(_FieldInfoHelper) Then _FieldInfoHelper = New FieldInfoHelper(FieldInfos)
                Return _FieldInfoHelper
            End Get
        End Property

        ''' <summary>
        ''' Public access to the column list, built on demand. Callers receive the same instance the
        ''' helper works on, not a copy made here.
        ''' </summary>
        Public ReadOnly Property FieldInfos As List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            Get
                ' Builds the list only once. Later calls return the cached instance, so state set
                ' through the properties stays in place.
                If IsNothing(_FieldInfos) Then _FieldInfos = GetFieldInfos()
                Return _FieldInfos
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property GutschriftNrAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("GutschriftNr", value)
                OnPropertyChanged(GutschriftNrAnzeigenPropertyName)
                GutschriftNrSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("GutschriftNr")
            End Get
        End Property

        Public Property GutschriftNrSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("GutschriftNr", value)
                OnPropertyChanged(GutschriftNrSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("GutschriftNr")
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. E-Mail starts hidden and unfiltered in the list.
        ''' </summary>
        Public Property HEMailAnzeigen As Boolean
            Set(value As Boolean)
                _HEMailAnzeigen = value
                FieldInfoHelper.SetIsVisible("HEMail", _HEMailAnzeigen And _ProjektSuche)
                HEMailSuchen = value
                OnPropertyChanged(HEMailAnzeigenPropertyName)
            End Set
            Get
                Return _HEMailAnzeigen
            End Get
        End Property

        Public Property HEMailSuchen As Boolean
            Set(value As Boolean)
                _HEMailSuchen = value
                FieldInfoHelper.SetIsFilterActive("HEMail", _HEMailSuchen And _ProjektSuche)
                OnPropertyChanged(HEMailSuchenPropertyName)
            End Set
            Get
                Return _HEMailSuchen
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. The list defines HMobil2 after HMobil, but the two switch independently.
        ''' </summary>
        Public Property HMobil2Anzeigen As Boolean
            Set(value As Boolean)
                _HMobil2Anzeigen = value
                FieldInfoHelper.SetIsVisible("HMobil2", _HMobil2Anzeigen And _ProjektSuche)
                HMobil2Suchen = value
                OnPropertyChanged(HMobil2AnzeigenPropertyName)
            End Set
            Get
                Return _HMobil2Anzeigen
            End Get
        End Property

        Public Property HMobil2Suchen As Boolean
            Set(value As Boolean)
                _HMobil2Suchen = value
                FieldInfoHelper.SetIsFilterActive("HMobil2", _HMobil2Suchen And _ProjektSuche)
                OnPropertyChanged(HMobil2SuchenPropertyName)
            End Set
            Get
                Return _HMobil2Suchen
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. Mobil 1 is hidden by default, unlike HTelefon1, which is direct.
        ''' </summary>
        Public Property HMobilAnzeigen As Boolean
            Set(value As Boolean)
                _HMobilAnzeigen = value
                FieldInfoHelper.SetIsVisible("HMobil", _HMobilAnzeigen And _ProjektSuche)
                HMobilSuchen = value
                OnPropertyChanged(HMobilAnzeigenPropertyName)
            End Set
            Get
                Return _HMobilAnzeigen
            End Get
        End Property

        Public Property HMobilSuchen As Boolean
            Set(value As Boolean)
                _HMobilSuchen = value
                FieldInfoHelper.SetIsFilterActive("HMobil", _HMobilSuchen And _ProjektSuche)
                OnPropertyChanged(HMobilSuchenPropertyName)
            End Set
            Get
                Return _HMobilSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct column. The name columns HName1 and HName2 can be shown in any search mode.
        ''' </summary>
        Public Property HName1Anzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HName1", value)
                OnPropertyChanged(HName1AnzeigenPropertyName)
                HName1Suchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HName1")
            End Get
        End Property

        Public Property HName1Suchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HName1", value)
                OnPropertyChanged(HName1SuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HName1")
            End Get
        End Property

        Public Property HName2Anzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HName2", value)
                OnPropertyChanged(HName2AnzeigenPropertyName)
                HName2Suchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HName2")
            End Get
        End Property

        Public Property HName2Suchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HName2", value)
                OnPropertyChanged(HName2SuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HName2")
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property HNrAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HNr", value)
                OnPropertyChanged(HNrAnzeigenPropertyName)
                HNrSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HNr")
            End Get
        End Property

        Public Property HNrSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HNr", value)
                OnPropertyChanged(HNrSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HNr")
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property HOrtAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HOrt", value)
                OnPropertyChanged(HOrtAnzeigenPropertyName)
                HOrtSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HOrt")
            End Get
        End Property

        Public Property HOrtSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HOrt", value)
                OnPropertyChanged(HOrtSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HOrt")
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property HPLZAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HPLZ", value)
                OnPropertyChanged(HPLZAnzeigenPropertyName)
                HPLZSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HPLZ")
            End Get
        End Property

        Public Property HPLZSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HPLZ", value)
                OnPropertyChanged(HPLZSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HPLZ")
            End Get
        End Property

        ''' <summary>
        ''' Direct column. HTelefon1 is ungated while HTelefon2 is project-gated, so the two
        ''' telephone columns behave differently.
        ''' </summary>
        Public Property HTelefon1Anzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("HTelefon1", value)
                OnPropertyChanged(HTelefon1AnzeigenPropertyName)
                HTelefon1Suchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("HTelefon1")
            End Get
        End Property

        Public Property HTelefon1Suchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("HTelefon1", value)
                OnPropertyChanged(HTelefon1SuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("HTelefon1")
            End Get
        End Property

        ''' <summary>
        ''' Project-gated counterpart of HTelefon1. It needs ProjektSuche True as well as this
        ''' request before the column shows.
        ''' </summary>
        Public Property HTelefon2Anzeigen As Boolean
            Set(value As Boolean)
                _HTelefon2Anzeigen = value
                FieldInfoHelper.SetIsVisible("HTelefon2", _HTelefon2Anzeigen And _ProjektSuche)
                HTelefon2Suchen = value
                OnPropertyChanged(HTelefon2AnzeigenPropertyName)
            End Set
            Get
                Return _HTelefon2Anzeigen
            End Get
        End Property

        Public Property HTelefon2Suchen As Boolean
            Set(value As Boolean)
                _HTelefon2Suchen = value
                FieldInfoHelper.SetIsFilterActive("HTelefon2", _HTelefon2Suchen And _ProjektSuche)
                OnPropertyChanged(HTelefon2SuchenPropertyName)
            End Set
            Get
                Return _HTelefon2Suchen
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. Notizen starts hidden and has the widest column in the list, together
        ''' with PrjBezeichnung.
        ''' </summary>
        Public Property NotizenAnzeigen As Boolean
            Set(value As Boolean)
                _NotizenAnzeigen = value
                FieldInfoHelper.SetIsVisible("Notizen", _NotizenAnzeigen And _ProjektSuche)
                NotizenSuchen = value
                OnPropertyChanged(NotizenAnzeigenPropertyName)
            End Set
            Get
                Return _NotizenAnzeigen
            End Get
        End Property

        Public Property NotizenSuchen As Boolean
            Set(value As Boolean)
                _NotizenSuchen = value
                FieldInfoHelper.SetIsFilterActive("Notizen", _NotizenSuchen And _ProjektSuche)
                OnPropertyChanged(NotizenSuchenPropertyName)
            End Set
            Get
                Return _NotizenSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct column. Its list entry carries the only SortDirection in the list (Descending)
        ''' and formats dates as "dd.MM.yy".
        ''' </summary>
        Public Property PrjBDatumAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjBDatum", value)
                OnPropertyChanged(PrjBDatumAnzeigenPropertyName)
                PrjBDatumSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjBDatum")
            End Get
        End Property

        Public Property PrjBDatumSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjBDatum", value)
                OnPropertyChanged(PrjBDatumSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjBDatum")
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. It follows the same pattern as NotizenAnzeigen.
        ''' </summary>
        Public Property PrjBezeichnungAnzeigen As Boolean
            Set(value As Boolean)
                _PrjBezeichnungAnzeigen = value
                FieldInfoHelper.SetIsVisible("PrjBezeichnung", _PrjBezeichnungAnzeigen And _ProjektSuche)
                PrjBezeichnungSuchen = value
                OnPropertyChanged(PrjBezeichnungAnzeigenPropertyName)
            End Set
            Get
                Return _PrjBezeichnungAnzeigen
            End Get
        End Property

        Public Property PrjBezeichnungSuchen As Boolean
            Set(value As Boolean)
                _PrjBezeichnungSuchen = value
                FieldInfoHelper.SetIsFilterActive("PrjBezeichnung", _PrjBezeichnungSuchen And _ProjektSuche)
                OnPropertyChanged(PrjBezeichnungSuchenPropertyName)
            End Set
            Get
                Return _PrjBezeichnungSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property PrjBNameAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjBName", value)
                OnPropertyChanged(PrjBNameAnzeigenPropertyName)
                PrjBNameSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjBName")
            End Get
        End Property

        Public Property PrjBNameSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjBName", value)
                OnPropertyChanged(PrjBNameSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjBName")
            End Get
        End Property

        ''' <summary>
        ''' Direct column. Its list entry formats dates as "dd.MM.yy", like PrjBDatum.
        ''' </summary>
        Public Property PrjEDatumAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjEDatum", value)
                OnPropertyChanged(PrjEDatumAnzeigenPropertyName)
                PrjEDatumSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjEDatum")
            End Get
        End Property

        Public Property PrjEDatumSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjEDatum", value)
                OnPropertyChanged(PrjEDatumSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjEDatum")
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property PrjENameAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjEName", value)
                OnPropertyChanged(PrjENameAnzeigenPropertyName)
                PrjENameSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjEName")
            End Get
        End Property

        Public Property PrjENameSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjEName", value)
                OnPropertyChanged(PrjENameSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjEName")
            End Get
        End Property

        ''' <summary>
        ''' Direct column for the first entry in the list.
        ''' </summary>
        Public Property PrjNrAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjNr", value)
                OnPropertyChanged(PrjNrAnzeigenPropertyName)
                PrjNrSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjNr")
            End Get
        End Property

        Public Property PrjNrSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjNr", value)
                OnPropertyChanged(PrjNrSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjNr")
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property PrjSuchbegriffAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("PrjSuchbegriff", value)
                OnPropertyChanged(PrjSuchbegriffAnzeigenPropertyName)
                PrjSuchbegriffSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("PrjSuchbegriff")
            End Get
        End Property

        Public Property PrjSuchbegriffSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("PrjSuchbegriff", value)
                OnPropertyChanged(PrjSuchbegriffSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("PrjSuchbegriff")
            End Get
        End Property

        ''' <summary>
        ''' Turning the mode on or off rewrites the visibility and filter state of all twelve
        ''' project-gated columns from their stored requests. Example: with defaults (all requests
        ''' True), setting it True shows and activates all twelve; setting it False hides and
        ''' deactivates them again. The stored requests stay untouched either way.
        ''' </summary>
        Public Property ProjektSuche As Boolean
            Set(value As Boolean)
                _ProjektSuche = value
                ' Writes the backing fields directly instead of going through the setters.
                ' Otherwise each setter would overwrite Suchen with the Anzeigen value and raise
                ' extra notifications.
                FieldInfoHelper.SetIsVisible("AktVariante", _AktVarianteAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("AktVariante", _AktVarianteSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("AngebotAdresse", _AngebotAdresseAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("AngebotAdresse", _AngebotAdresseSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("Angebotssumme", _AngebotssummeAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("Angebotssumme", _AngebotssummeSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("ArchAdresse", _ArchAdresseAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("ArchAdresse", _ArchAdresseSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("HEMail", _HEMailAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("HEMail", _HEMailSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("HMobil", _HMobilAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("HMobil", _HMobilSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("HMobil2", _HMobil2Anzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("HMobil2", _HMobil2Suchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("HTelefon2", _HTelefon2Anzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("HTelefon2", _HTelefon2Suchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("Notizen", _NotizenAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("Notizen", _NotizenSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("PrjBezeichnung", _PrjBezeichnungAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("PrjBezeichnung", _PrjBezeichnungSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("RechnungsAdresse", _RechnungsAdresseAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("RechnungsAdresse", _RechnungsAdresseSuchen And _ProjektSuche)
                FieldInfoHelper.SetIsVisible("Rechnungssumme", _RechnungssummeAnzeigen And _ProjektSuche)
                FieldInfoHelper.SetIsFilterActive("Rechnungssumme", _RechnungssummeSuchen And _ProjektSuche)
                ' Only the mode's own name is raised. The gated getters return stored requests,
                ' which have not changed, so there is nothing else to notify.
                OnPropertyChanged(ProjektSuchePropertyName)
            End Set
            Get
                Return _ProjektSuche
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. Any new project-gated column must also be added to the ProjektSuche
        ''' setter, or mode changes will not apply to it.
        ''' </summary>
        Public Property RechnungsAdresseAnzeigen As Boolean
            Set(value As Boolean)
                _RechnungsAdresseAnzeigen = value
                FieldInfoHelper.SetIsVisible("RechnungsAdresse", _RechnungsAdresseAnzeigen And _ProjektSuche)
                RechnungsAdresseSuchen = value
                OnPropertyChanged(RechnungsAdresseAnzeigenPropertyName)
            End Set
            Get
                Return _RechnungsAdresseAnzeigen
            End Get
        End Property

        Public Property RechnungsAdresseSuchen As Boolean
            Set(value As Boolean)
                _RechnungsAdresseSuchen = value
                FieldInfoHelper.SetIsFilterActive("RechnungsAdresse", _RechnungsAdresseSuchen And _ProjektSuche)
                OnPropertyChanged(RechnungsAdresseSuchenPropertyName)
            End Set
            Get
                Return _RechnungsAdresseSuchen
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property RechnungsNrAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("RechnungsNr", value)
                OnPropertyChanged(RechnungsNrAnzeigenPropertyName)
                RechnungsNrSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("RechnungsNr")
            End Get
        End Property

        Public Property RechnungsNrSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("RechnungsNr", value)
                OnPropertyChanged(RechnungsNrSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("RechnungsNr")
            End Get
        End Property

        ''' <summary>
        ''' Project-gated. Its list entry uses "F2" and right alignment, like Angebotssumme.
        ''' </summary>
        Public Property RechnungssummeAnzeigen As Boolean
            Set(value As Boolean)
                _RechnungssummeAnzeigen = value
                FieldInfoHelper.SetIsVisible("Rechnungssumme", _RechnungssummeAnzeigen And _ProjektSuche)
                RechnungssummeSuchen = value
                OnPropertyChanged(RechnungssummeAnzeigenPropertyName)
            End Set
            Get
                Return _RechnungssummeAnzeigen
            End Get
        End Property

        Public Property RechnungssummeSuchen As Boolean
            Set(value As Boolean)
                _RechnungssummeSuchen = value
                FieldInfoHelper.SetIsFilterActive("Rechnungssumme", _RechnungssummeSuchen And _ProjektSuche)
                OnPropertyChanged(RechnungssummeSuchenPropertyName)
            End Set
            Get
                Return _RechnungssummeSuchen
            End Get
        End Property

        ''' <summary>
        ''' Repair mode switch. It rewrites only its three gated columns and leaves project-gated
        ''' and direct columns unchanged. Both modes can be True at once, and each gates its own
        ''' group.
        ''' </summary>
        Public Property ReparaturSuche As Boolean
            Set(value As Boolean)
                _ReparaturSuche = value
                ' Uses the backing fields directly for the same reason as in ProjektSuche: to keep
                ' Suchen choices from being overwritten.
                FieldInfoHelper.SetIsVisible("AuszuführendeArbeiten", _AuszuführendeArbeitenAnzeigen And _ReparaturSuche)
                FieldInfoHelper.SetIsFilterActive("AuszuführendeArbeiten", _AuszuführendeArbeitenSuchen And _ReparaturSuche)
                FieldInfoHelper.SetIsVisible("Bemerkung", _BemerkungAnzeigen And _ReparaturSuche)
                FieldInfoHelper.SetIsFilterActive("Bemerkung", _BemerkungSuchen And _ReparaturSuche)
                FieldInfoHelper.SetIsVisible("Endwert", _EndwertAnzeigen And _ReparaturSuche)
                FieldInfoHelper.SetIsFilterActive("Endwert", _EndwertSuchen And _ReparaturSuche)
                ' As with ProjektSuche, only the mode name is raised, because the gated getters'
                ' values are unchanged.
                OnPropertyChanged(ReparaturSuchePropertyName)
            End Set
            Get
                Return _ReparaturSuche
            End Get
        End Property

        ''' <summary>
        ''' Direct column, same pattern as BAdresseAnzeigen.
        ''' </summary>
        Public Property StatusAnzeigen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsVisible("Status", value)
                OnPropertyChanged(StatusAnzeigenPropertyName)
                StatusSuchen = value
            End Set
            Get
                Return FieldInfoHelper.GetIsVisible("Status")
            End Get
        End Property

        ''' <summary>
        ''' Direct filter switch that is read back live from the FieldInfo entry.
        ''' </summary>
        Public Property StatusSuchen As Boolean
            Set(value As Boolean)
                FieldInfoHelper.SetIsFilterActive("Status", value)
                OnPropertyChanged(StatusSuchenPropertyName)
            End Set
            Get
                Return FieldInfoHelper.GetIsFilterActive("Status")
            End Get
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Builds the 32 column descriptions once; the FieldInfos property caches the result. Every
        ''' entry is read-only and sortable. The FieldName values are the keys every property passes
        ''' to the helper, so renaming one here needs the matching strings changed too. The fifteen
        ''' gated entries start with IsVisible False and IsFilterActive False, matching the initial
        ''' False mode flags.
        ''' </summary>
        Private Function GetFieldInfos() As List(Of Common.VB.UserControls.FindListUserControl.FieldInfo)
            ' Widths are absolute Telerik GridViewLength values. Entries with "dd.MM.yy" show
            ' dates as two-digit day, month and year. Entries with "F2" show numbers with two
            ' decimals and are right-aligned through TextAlignment.Right.
            Return New List(Of Common.VB.UserControls.FindListUserControl.FieldInfo) From {
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjNr", .Header = "Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(66)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "AktVariante", .Header = "Var.", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(28)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjSuchbegriff", .Header = "Suchbegriff", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(294)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjEDatum", .Header = "Erf.-Datum", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .DataFormatString = "dd.MM.yy", .Width = New GridViewLength(65)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjEName", .Header = "Erfasser", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(103)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjBDatum", .Header = "Bearb.-Datum", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .DataFormatString = "dd.MM.yy", .SortDirection = System.ComponentModel.ListSortDirection.Descending, .Width = New GridViewLength(82)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjBName", .Header = "Bearbeiter", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(95)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Status", .Header = "Status", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(147)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HNr", .Header = "Kunden-Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(70)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HName1", .Header = "Name", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(214)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HName2", .Header = "Name2", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(166)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HPLZ", .Header = "PLZ", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(44)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HOrt", .Header = "Ort", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(153)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "BAdresse", .Header = "Baustelle", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(232)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "AngebotAdresse", .Header = "Angebotsadresse", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(222)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "RechnungsAdresse", .Header = "Rechnungsadresse", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(222)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "ArchAdresse", .Header = "Architektenadresse", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(222)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "AuszuführendeArbeiten", .Header = "Arbeiten", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(277)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Bestellzeichen", .Header = "Bestellzeichen", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(277)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Bemerkung", .Header = "Bemerkung", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(277)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Angebotssumme", .Header = "Angebotssumme", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .DataFormatString = "F2", .TextAlignment = System.Windows.TextAlignment.Right, .Width = New GridViewLength(71)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Rechnungssumme", .Header = "Rechnungssumme", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .DataFormatString = "F2", .TextAlignment = System.Windows.TextAlignment.Right, .Width = New GridViewLength(71)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Endwert", .Header = "Endwert", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .DataFormatString = "F2", .TextAlignment = System.Windows.TextAlignment.Right, .Width = New GridViewLength(71)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "RechnungsNr", .Header = "Rechn.-Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(65)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "GutschriftNr", .Header = "Gutschr.-Nr.", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(71)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HTelefon1", .Header = "Tel. 1", .IsReadOnly = True, .IsSortable = True, .IsVisible = True, .Width = New GridViewLength(186)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HTelefon2", .Header = "Tel. 2", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(90)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HMobil", .Header = "Mobil 1", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(88)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HMobil2", .Header = "Mobil 2", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(88)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "HEMail", .Header = "E-Mail", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(158)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "Notizen", .Header = "Notizen", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(387)},
                    New Common.VB.UserControls.FindListUserControl.FieldInfo With {
                        .FieldName = "PrjBezeichnung", .Header = "Projektbezeichnung", .IsReadOnly = True, .IsSortable = True, .IsVisible = False, .IsFilterActive = False, .Width = New GridViewLength(387)}
                }
        End Function

#End Region

    End Class
End Namespace
