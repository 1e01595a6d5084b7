' Keeps the column settings of a search grid for articles and services: which columns show and
' which are searched when a filter text is entered. The column list comes from GetFieldInfos and
' is built lazily the first time FieldInfos is read. Every read or write goes through a
' FieldInfoHelper that is also created lazily over that list. One group of properties reads and
' writes the helper directly. A second group keeps its own Boolean and passes the helper that flag
' combined with And with ArtikelSuche or LeistungsSuche, so those columns appear only in the
' matching search mode.
Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl
Imports Telerik.Windows.Controls

Namespace SuchMasken.Classes
''' <summary>
''' Each Anzeigen setter also sets the matching Suchen property to the same value, so hiding a
''' column stops it being searched and showing it turns searching back on. Each setter raises a
''' change notification through OnPropertyChanged from PropertyChangedBase, using the constant
''' declared next to the property.
''' </summary>
Public Class ArtikelLeistungFieldInfos
	Inherits PropertyChangedBase

	''' <summary>
	''' Cache for the FieldInfoHelper property, which fills it on first access; it is not set
	''' anywhere else.
	''' </summary>
	Private _FieldInfoHelper As FieldInfoHelper

    ''' <summary>
    ''' Passed to OnPropertyChanged, so a binding on "ArtikelSuche" is refreshed; the text must stay
    ''' equal to the property name.
    ''' </summary>
    Public Const ArtikelSuchePropertyName As String = "ArtikelSuche"
    ''' <summary>
    ''' Defaults to False, so Lagerpreis, NettoEK and Streckenpreis stay hidden and unsearched until
    ''' this is set to True. It is independent of LeistungsSuche, and setting one never changes the
    ''' other.
    ''' </summary>
    Private _ArtikelSuche As Boolean
    ''' <summary>
    ''' Gibt an, ob die Suche im Modul "Artikel" oder "Leistung" erfolgt.
    ''' Standardwert: "Leistung"
    ''' </summary>
    Public Property ArtikelSuche As Boolean
        Get
            Return _ArtikelSuche
        End Get
        Set(value As Boolean)
            ' The field is stored first because the six expressions below read _ArtikelSuche
            ' rather than value.
            _ArtikelSuche = value
            ' Effective state is the column's own flag And the mode. Example: _LagerpreisAnzeigen
            ' True (its default) with ArtikelSuche True gives visible; setting ArtikelSuche back
            ' to False gives True And False = hidden, while _LagerpreisAnzeigen keeps True for the
            ' next switch.
            FieldInfoHelper.SetIsVisible("Lagerpreis", _LagerpreisAnzeigen And _ArtikelSuche)
            FieldInfoHelper.SetIsFilterActive("Lagerpreis", _LagerpreisSuchen And _ArtikelSuche)
            FieldInfoHelper.SetIsVisible("NettoEK", _NettoEKAnzeigen And _ArtikelSuche)
            FieldInfoHelper.SetIsFilterActive("NettoEK", _NettoEKSuchen And _ArtikelSuche)
            FieldInfoHelper.SetIsVisible("Streckenpreis", _StreckenpreisAnzeigen And _ArtikelSuche)
            FieldInfoHelper.SetIsFilterActive("Streckenpreis", _StreckenpreisSuchen And _ArtikelSuche)

            ' Only ArtikelSuche is announced; the six dependent properties keep their stored
            ' values, so their getters have nothing new to report.
            OnPropertyChanged(ArtikelSuchePropertyName)
        End Set
    End Property

    Public Const EAN_NummerAnzeigenPropertyName As String = "EAN_NummerAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "EAN_Nummer" angezeigt wird.
    ''' </summary>
    Public Property EAN_NummerAnzeigen As Boolean
        Get
            ' There is no backing field, so the value comes straight from the field list; before
            ' any setter runs it is the IsVisible given in GetFieldInfos (True for EAN_Nummer).
            Return FieldInfoHelper.GetIsVisible("EAN_Nummer")
        End Get
        Set(value As Boolean)
            ' Visibility here is not gated by any search mode.
            FieldInfoHelper.SetIsVisible("EAN_Nummer", value)
            ' The own notification is raised before the cascade below, which raises a second
            ' notification for EAN_NummerSuchen.
            OnPropertyChanged(EAN_NummerAnzeigenPropertyName)
            ' Ties searching to visibility: setting this to True turns filtering back on even if
            ' EAN_NummerSuchen had been set to False before.
            EAN_NummerSuchen = value
        End Set
    End Property


    Public Const EAN_NummerSuchenPropertyName As String = "EAN_NummerSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "EAN_Nummer" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property EAN_NummerSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("EAN_Nummer")
        End Get
        Set(value As Boolean)
            ' Can be set on its own after EAN_NummerAnzeigen to search a column without its
            ' visibility following suit, or the reverse.
            FieldInfoHelper.SetIsFilterActive("EAN_Nummer", value)
            OnPropertyChanged(EAN_NummerSuchenPropertyName)
        End Set
    End Property


    Public Const EHPreisAnzeigenPropertyName As String = "EHPreisAnzeigen"
    ''' <summary>
    ''' True by default, yet the column starts hidden because _LeistungsSuche starts False.
    ''' </summary>
    Private _EHPreisAnzeigen as Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "EHPreis" angezeigt wird.
    ''' </summary>
    Public Property EHPreisAnzeigen As Boolean
        Get
            ' Returns the requested flag, not the effective visibility, so it can read True while
            ' the column is hidden outside the service search.
            Return _EHPreisAnzeigen
        End Get
        Set(value As Boolean)
            _EHPreisAnzeigen = value
            ' Example: with _LeistungsSuche False, setting True stores True but passes True And
            ' False = False to the helper; the column appears once LeistungsSuche becomes True.
            FieldInfoHelper.SetIsVisible("EHPreis", _EHPreisAnzeigen And _LeistungsSuche)
            ' Unlike the ungated properties, here the cascade to the Suchen setter runs before
            ' this property's own notification.
            EHPreisSuchen = value
            OnPropertyChanged(EHPreisAnzeigenPropertyName)
        End Set
    End Property


    Public Const EHPreisSuchenPropertyName As String = "EHPreisSuchen"
    Private _EHPreisSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "EHPreis" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property EHPreisSuchen As Boolean
        Get
            Return _EHPreisSuchen
        End Get
        Set(value As Boolean)
            _EHPreisSuchen = value
            ' Gated the same way as visibility, so EHPreis is searched only in the service search.
            FieldInfoHelper.SetIsFilterActive("EHPreis", _EHPreisSuchen And _LeistungsSuche)
            OnPropertyChanged(EHPreisSuchenPropertyName)
        End Set
    End Property


    Public Const FestpreisAnzeigenPropertyName As String = "FestpreisAnzeigen"
    ''' <summary>
    ''' Festpreis keeps its own flag but is not gated by either search mode, so the value goes to
    ''' the helper unchanged.
    ''' </summary>
    Private _FestpreisAnzeigen as Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Festpreis" angezeigt wird.
    ''' </summary>
    Public Property FestpreisAnzeigen As Boolean
        Get
            Return _FestpreisAnzeigen
        End Get
        Set(value As Boolean)
            _FestpreisAnzeigen = value
            ' Passes value as given: False hides Festpreis in both modes.
            FieldInfoHelper.SetIsVisible("Festpreis", _FestpreisAnzeigen)
            FestpreisSuchen = value
            OnPropertyChanged(FestpreisAnzeigenPropertyName)
        End Set
    End Property


    Public Const FestpreisSuchenPropertyName As String = "FestpreisSuchen"
    Private _FestpreisSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Festpreis" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property FestpreisSuchen As Boolean
        Get
            Return _FestpreisSuchen
        End Get
        Set(value As Boolean)
            _FestpreisSuchen = value
            ' Until FestpreisSuchen or FestpreisAnzeigen is set, the filter state is whatever
            ' FieldInfo starts with, because GetFieldInfos sets no IsFilterActive for Festpreis.
            FieldInfoHelper.SetIsFilterActive("Festpreis", _FestpreisSuchen)
            OnPropertyChanged(FestpreisSuchenPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Creates the helper on first use; any setter or helper-backed getter can be the first caller.
    ''' </summary>
    Private ReadOnly Property FieldInfoHelper As FieldInfoHelper
        Get
            If IsNothing(_FieldInfoHelper) Then
                ' Reading FieldInfos here runs GetFieldInfos if the list does not exist yet, so
                ' the first setter call builds the whole column list.
                _FieldInfoHelper = New FieldInfoHelper(FieldInfos)
            End If
            Return _FieldInfoHelper
        End Get
    End Property

    ''' <summary>
    ''' Cache for the column list; filled only by the FieldInfos getter.
    ''' </summary>
    Private _FieldInfos As List(Of FieldInfo)
    ''' <summary>
    ''' Enthält die Parameter der vorhandenen Felder, welche von der Klasse ArtikelLeistungFieldInfos verwaltet werden.
    ''' </summary>
    Public ReadOnly Property FieldInfos As List(Of FieldInfo)
        Get
            ' Built once; later reads return the same list object rather than a new one from
            ' GetFieldInfos.
            If IsNothing(_FieldInfos) Then
                _FieldInfos = GetFieldInfos()
            End If
            Return _FieldInfos
        End Get
    End Property

    Public Const FremdkostenAnzeigenPropertyName As String = "FremdkostenAnzeigen"
    ''' <summary>
    ''' True by default; the column still starts hidden because _LeistungsSuche starts False.
    ''' </summary>
    Private _FremdkostenAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Fremdkosten" angezeigt wird.
    ''' </summary>
    Public Property FremdkostenAnzeigen As Boolean
        Get
            Return _FremdkostenAnzeigen
        End Get
        Set(value As Boolean)
            _FremdkostenAnzeigen = value
            ' Visible only when both the own flag and LeistungsSuche are True.
            FieldInfoHelper.SetIsVisible("Fremdkosten", _FremdkostenAnzeigen And _LeistungsSuche)
            FremdkostenSuchen = value
            OnPropertyChanged(FremdkostenAnzeigenPropertyName)
        End Set
    End Property


    Public Const FremdkostenSuchenPropertyName As String = "FremdkostenSuchen"
    Private _FremdkostenSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Fremdkosten" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property FremdkostenSuchen As Boolean
        Get
            Return _FremdkostenSuchen
        End Get
        Set(value As Boolean)
            _FremdkostenSuchen = value
            ' Filter gated by LeistungsSuche like the visibility above.
            FieldInfoHelper.SetIsFilterActive("Fremdkosten", _FremdkostenSuchen And _LeistungsSuche)
            OnPropertyChanged(FremdkostenSuchenPropertyName)
        End Set
    End Property

    Public Const GeändertWannAnzeigenPropertyName As String = "GeändertWannAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "GeändertWann" angezeigt wird.
    ''' </summary>
    Public Property GeändertWannAnzeigen As Boolean
        Get
            ' Read straight from the field list; True at start because GetFieldInfos makes
            ' GeändertWann visible.
            Return FieldInfoHelper.GetIsVisible("GeändertWann")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("GeändertWann", value)
            OnPropertyChanged(GeändertWannAnzeigenPropertyName)
            ' Showing or hiding the change date also switches its searching to the same value.
            GeändertWannSuchen = value
        End Set
    End Property


    Public Const GeändertWannSuchenPropertyName As String = "GeändertWannSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "GeändertWann" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property GeändertWannSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("GeändertWann")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("GeändertWann", value)
            OnPropertyChanged(GeändertWannSuchenPropertyName)
        End Set
    End Property


    Public Const KurztextAnzeigenPropertyName As String = "KurztextAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Kurztext" angezeigt wird.
    ''' </summary>
    Public Property KurztextAnzeigen As Boolean
        Get
            ' Read from the field list, so it reflects the IsVisible True from GetFieldInfos until
            ' changed.
            Return FieldInfoHelper.GetIsVisible("Kurztext")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("Kurztext", value)
            OnPropertyChanged(KurztextAnzeigenPropertyName)
            ' Cascades to KurztextSuchen after this property's notification is raised.
            KurztextSuchen = value
        End Set
    End Property


    Public Const KurztextSuchenPropertyName As String = "KurztextSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Kurztext" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property KurztextSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Kurztext")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Kurztext", value)
            OnPropertyChanged(KurztextSuchenPropertyName)
        End Set
    End Property


    Public Const LagerbestandAnzeigenPropertyName As String = "LagerbestandAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Lagerbestand" angezeigt wird.
    ''' </summary>
    Public Property LagerbestandAnzeigen As Boolean
        Get
            ' Returns False at start, since GetFieldInfos creates Lagerbestand hidden and not
            ' filtered, and this property has no default of its own.
            Return FieldInfoHelper.GetIsVisible("Lagerbestand")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("Lagerbestand", value)
            OnPropertyChanged(LagerbestandAnzeigenPropertyName)
            ' Setting True makes Lagerbestand both visible and searched in either mode; it has no
            ' mode gate.
            LagerbestandSuchen = value
        End Set
    End Property


    Public Const LagerbestandSuchenPropertyName As String = "LagerbestandSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Lagerbestand" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property LagerbestandSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Lagerbestand")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Lagerbestand", value)
            OnPropertyChanged(LagerbestandSuchenPropertyName)
        End Set
    End Property


    Public Const LagerpreisAnzeigenPropertyName As String = "LagerpreisAnzeigen"
    ''' <summary>
    ''' True by default, but Lagerpreis is gated by ArtikelSuche, whose default False keeps it
    ''' hidden.
    ''' </summary>
    Private _LagerpreisAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Lagerpreis" angezeigt wird.
    ''' </summary>
    Public Property LagerpreisAnzeigen As Boolean
        Get
            Return _LagerpreisAnzeigen
        End Get
        Set(value As Boolean)
            _LagerpreisAnzeigen = value
            ' Example: ArtikelSuche True and value False gives False And True = hidden; value True
            ' then gives visible again.
            FieldInfoHelper.SetIsVisible("Lagerpreis", _LagerpreisAnzeigen And _ArtikelSuche)
            ' Runs LagerpreisSuchen's setter, which applies the same ArtikelSuche gate to the
            ' filter.
            LagerpreisSuchen = value
            OnPropertyChanged(LagerpreisAnzeigenPropertyName)
        End Set
    End Property


    Public Const LagerpreisSuchenPropertyName As String = "LagerpreisSuchen"
    Private _LagerpreisSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Lagerpreis" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property LagerpreisSuchen As Boolean
        Get
            Return _LagerpreisSuchen
        End Get
        Set(value As Boolean)
            _LagerpreisSuchen = value
            ' Searched only when the own flag is True and the article search is active.
            FieldInfoHelper.SetIsFilterActive("Lagerpreis", _LagerpreisSuchen And _ArtikelSuche)
            OnPropertyChanged(LagerpreisSuchenPropertyName)
        End Set
    End Property


    Public Const LeistungsSuchePropertyName As String = "LeistungsSuche"
    ''' <summary>
    ''' Explicit default False: EHPreis, Fremdkosten, Lohnminuten and MatKosten start hidden and
    ''' unsearched.
    ''' </summary>
    Private _LeistungsSuche As Boolean = False
    ''' <summary>
    ''' Gibt an, ob die Suche aus dem Leistungsmodul gestartet wird.
    ''' Standardwert = False
    ''' </summary>
    Public Property LeistungsSuche As Boolean
        Get
            Return _LeistungsSuche
        End Get
        Set(value As Boolean)
            ' Stored first because the eight expressions below read _LeistungsSuche.
            _LeistungsSuche = value
            ' Recomputes visibility and filter for the four gated columns from their stored flags,
            ' so settings made while the mode was off take effect now. Example: _MatKostenSuchen
            ' False stays unsearched even after this is set to True.
            FieldInfoHelper.SetIsVisible("EHPreis", _EHPreisAnzeigen And _LeistungsSuche)
            FieldInfoHelper.SetIsFilterActive("EHPreis", _EHPreisSuchen And _LeistungsSuche)
            FieldInfoHelper.SetIsVisible("Fremdkosten", _FremdkostenAnzeigen And _LeistungsSuche)
            FieldInfoHelper.SetIsFilterActive("Fremdkosten", _FremdkostenSuchen And _LeistungsSuche)
            FieldInfoHelper.SetIsVisible("Lohnminuten", _LohnminutenAnzeigen And _LeistungsSuche)
            FieldInfoHelper.SetIsFilterActive("Lohnminuten", _LohnminutenSuchen And _LeistungsSuche)
            FieldInfoHelper.SetIsVisible("MatKosten", _MatKostenAnzeigen And _LeistungsSuche)
            FieldInfoHelper.SetIsFilterActive("MatKosten", _MatKostenSuchen And _LeistungsSuche)
            ' Only this property is announced; the gated properties' getters return their stored
            ' flags, which do not change here.
            OnPropertyChanged(LeistungsSuchePropertyName)
        End Set
    End Property


    Public Const LohnminutenAnzeigenPropertyName As String = "LohnminutenAnzeigen"
    ''' <summary>
    ''' True by default; shown only once LeistungsSuche is True.
    ''' </summary>
    Private _LohnminutenAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Lohnminuten" angezeigt wird.
    ''' </summary>
    Public Property LohnminutenAnzeigen As Boolean
        Get
            Return _LohnminutenAnzeigen
        End Get
        Set(value As Boolean)
            _LohnminutenAnzeigen = value
            ' Visible when both the own flag and _LeistungsSuche are True.
            FieldInfoHelper.SetIsVisible("Lohnminuten", _LohnminutenAnzeigen And _LeistungsSuche)
            ' Puts the filter in step with visibility, with the same LeistungsSuche gate.
            LohnminutenSuchen = value
            OnPropertyChanged(LohnminutenAnzeigenPropertyName)
        End Set
    End Property


    Public Const LohnminutenSuchenPropertyName As String = "LohnminutenSuchen"
    Private _LohnminutenSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Lohnminuten" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property LohnminutenSuchen As Boolean
        Get
            Return _LohnminutenSuchen
        End Get
        Set(value As Boolean)
            _LohnminutenSuchen = value
            ' Filter gated by LeistungsSuche.
            FieldInfoHelper.SetIsFilterActive("Lohnminuten", _LohnminutenSuchen And _LeistungsSuche)
            OnPropertyChanged(LohnminutenSuchenPropertyName)
        End Set
    End Property


    Public Const MatchCodeAnzeigenPropertyName As String = "MatchCodeAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "MatchCode" angezeigt wird.
    ''' </summary>
    Public Property MatchCodeAnzeigen As Boolean
        Get
            ' Read from the field list; True at start.
            Return FieldInfoHelper.GetIsVisible("MatchCode")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("MatchCode", value)
            OnPropertyChanged(MatchCodeAnzeigenPropertyName)
            ' Hiding MatchCode also stops it being searched; showing it turns searching back on.
            MatchCodeSuchen = value
        End Set
    End Property


    Public Const MatchCodeSuchenPropertyName As String = "MatchCodeSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "MatchCode" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property MatchCodeSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("MatchCode")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("MatchCode", value)
            OnPropertyChanged(MatchCodeSuchenPropertyName)
        End Set
    End Property


    Public Const MatKostenAnzeigenPropertyName As String = "MatKostenAnzeigen"
    ''' <summary>
    ''' True by default; depends on LeistungsSuche like EHPreis.
    ''' </summary>
    Private _MatKostenAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "MatKosten" angezeigt wird.
    ''' </summary>
    Public Property MatKostenAnzeigen As Boolean
        Get
            Return _MatKostenAnzeigen
        End Get
        Set(value As Boolean)
            _MatKostenAnzeigen = value
            ' Visible when both _MatKostenAnzeigen and _LeistungsSuche are True.
            FieldInfoHelper.SetIsVisible("MatKosten", _MatKostenAnzeigen And _LeistungsSuche)
            MatKostenSuchen = value
            OnPropertyChanged(MatKostenAnzeigenPropertyName)
        End Set
    End Property


    Public Const MatKostenSuchenPropertyName As String = "MatKostenSuchen"
    Private _MatKostenSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "MatKosten" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property MatKostenSuchen As Boolean
        Get
            Return _MatKostenSuchen
        End Get
        Set(value As Boolean)
            _MatKostenSuchen = value
            ' Filter follows the same gate as visibility.
            FieldInfoHelper.SetIsFilterActive("MatKosten", _MatKostenSuchen And _LeistungsSuche)
            OnPropertyChanged(MatKostenSuchenPropertyName)
        End Set
    End Property


    Public Const MengeneinheitAnzeigenPropertyName As String = "MengeneinheitAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Mengeneinheit" angezeigt wird.
    ''' </summary>
    Public Property MengeneinheitAnzeigen As Boolean
        Get
            ' Read from the field list; True at start.
            Return FieldInfoHelper.GetIsVisible("Mengeneinheit")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("Mengeneinheit", value)
            OnPropertyChanged(MengeneinheitAnzeigenPropertyName)
            ' Cascades to MengeneinheitSuchen after this property's notification is raised.
            MengeneinheitSuchen = value
        End Set
    End Property


    Public Const MengeneinheitSuchenPropertyName As String = "MengeneinheitSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Mengeneinheit" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property MengeneinheitSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Mengeneinheit")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Mengeneinheit", value)
            OnPropertyChanged(MengeneinheitSuchenPropertyName)
        End Set
    End Property


    Public Const NettoEKAnzeigenPropertyName As String = "NettoEKAnzeigen"
    ''' <summary>
    ''' True by default; gated by ArtikelSuche, whose default False keeps NettoEK hidden.
    ''' </summary>
    Private _NettoEKAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "NettoEK" angezeigt wird.
    ''' </summary>
    Public Property NettoEKAnzeigen As Boolean
        Get
            Return _NettoEKAnzeigen
        End Get
        Set(value As Boolean)
            _NettoEKAnzeigen = value
            ' Example: ArtikelSuche False and value True stores True but passes False; switching
            ' ArtikelSuche to True later shows the column.
            FieldInfoHelper.SetIsVisible("NettoEK", _NettoEKAnzeigen And _ArtikelSuche)
            NettoEKSuchen = value
            OnPropertyChanged(NettoEKAnzeigenPropertyName)
        End Set
    End Property


    Public Const NettoEKSuchenPropertyName As String = "NettoEKSuchen"
    Private _NettoEKSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "NettoEK" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property NettoEKSuchen As Boolean
        Get
            Return _NettoEKSuchen
        End Get
        Set(value As Boolean)
            _NettoEKSuchen = value
            ' Searched only during the article search.
            FieldInfoHelper.SetIsFilterActive("NettoEK", _NettoEKSuchen And _ArtikelSuche)
            OnPropertyChanged(NettoEKSuchenPropertyName)
        End Set
    End Property


    Public Const NrAnzeigenPropertyName As String = "NrAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Nr" angezeigt wird.
    ''' </summary>
    Public Property NrAnzeigen As Boolean
        Get
            ' Read from the field list; True at start.
            Return FieldInfoHelper.GetIsVisible("Nr")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("Nr", value)
            OnPropertyChanged(NrAnzeigenPropertyName)
            ' The Nr column's searching follows its visibility in the same way as the other
            ' ungated columns.
            NrSuchen = value
        End Set
    End Property


    Public Const NrSuchenPropertyName As String = "NrSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Nr" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property NrSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Nr")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Nr", value)
            OnPropertyChanged(NrSuchenPropertyName)
        End Set
    End Property


    Public Const StreckenpreisAnzeigenPropertyName As String = "StreckenpreisAnzeigen"
    ''' <summary>
    ''' True by default; gated by ArtikelSuche.
    ''' </summary>
    Private _StreckenpreisAnzeigen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Streckenpreis" angezeigt wird.
    ''' </summary>
    Public Property StreckenpreisAnzeigen As Boolean
        Get
            Return _StreckenpreisAnzeigen
        End Get
        Set(value As Boolean)
            _StreckenpreisAnzeigen = value
            ' Visible when both _StreckenpreisAnzeigen and _ArtikelSuche are True.
            FieldInfoHelper.SetIsVisible("Streckenpreis", _StreckenpreisAnzeigen And _ArtikelSuche)
            StreckenpreisSuchen = value
            OnPropertyChanged(StreckenpreisAnzeigenPropertyName)
        End Set
    End Property


    Public Const StreckenpreisSuchenPropertyName As String = "StreckenpreisSuchen"
    Private _StreckenpreisSuchen As Boolean = True
    ''' <summary>
    ''' Gibt an, ob die Spalte "Streckenpreis" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property StreckenpreisSuchen As Boolean
        Get
            Return _StreckenpreisSuchen
        End Get
        Set(value As Boolean)
            _StreckenpreisSuchen = value
            ' Filter gated by ArtikelSuche like visibility.
            FieldInfoHelper.SetIsFilterActive("Streckenpreis", _StreckenpreisSuchen And _ArtikelSuche)
            OnPropertyChanged(StreckenpreisSuchenPropertyName)
        End Set
    End Property


    Public Const WarengruppeAnzeigenPropertyName As String = "WarengruppeAnzeigen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Warengruppe" angezeigt wird.
    ''' </summary>
    Public Property WarengruppeAnzeigen As Boolean
        Get
            ' Read from the field list; True at start.
            Return FieldInfoHelper.GetIsVisible("Warengruppe")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsVisible("Warengruppe", value)
            OnPropertyChanged(WarengruppeAnzeigenPropertyName)
            ' Cascades to WarengruppeSuchen after this property's notification is raised.
            WarengruppeSuchen = value
        End Set
    End Property


    Public Const WarengruppeSuchenPropertyName As String = "WarengruppeSuchen"

    ''' <summary>
    ''' Gibt an, ob die Spalte "Warengruppe" durchsucht wird, sofern mit einem Filtertext gesucht wird.
    ''' </summary>
    Public Property WarengruppeSuchen As Boolean
        Get
            Return FieldInfoHelper.GetIsFilterActive("Warengruppe")
        End Get
        Set(value As Boolean)
            FieldInfoHelper.SetIsFilterActive("Warengruppe", value)
            OnPropertyChanged(WarengruppeSuchenPropertyName)
        End Set
    End Property


    ''' <summary>
    ''' Builds a new list of 16 columns each time it is called; the FieldInfos getter calls it only
    ''' once. Every column is read-only and sortable, and each has a fixed width as a
    ''' GridViewLength.
    ''' </summary>
    Private Function GetFieldInfos() As List(Of FieldInfo)
	    ' Columns gated by a search mode start with IsVisible and IsFilterActive False even though
	    ' their stored flags default to True, which matches the flag And False that the setters
	    ' would compute. Money and quantity columns use "F2" with right alignment, so 12.5 is
	    ' shown with two decimals as 12.50 (decimal separator per culture). GeändertWann uses
	    ' "dd.MM.yy HH:mm" and carries a Descending sort direction.
	    Return New List(Of FieldInfo) From {
            New FieldInfo With {
                .FieldName = "Nr",
                .Header = "Nr.",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(105)
            },
            New FieldInfo With {
		        .FieldName = "Kurztext",
                .Header = "Kurztext",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(387)
            },
            New FieldInfo With {
                .FieldName = "NettoEK",
                .Header = "Netto-EK",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(79)
            },
            New FieldInfo With {
                .FieldName = "EHPreis",
                .Header = "E-Preis",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(74)
            },
            New FieldInfo With {
                .FieldName = "Festpreis",
                .Header = "Festpreis",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(79)
            },
            New FieldInfo With {
                .FieldName = "MatKosten",
                .Header = "Mat.-Kosten",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(72)
            },
            New FieldInfo With {
                .FieldName = "Lohnminuten",
                .Header = "Lohnmin.",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(58)
            },
            New FieldInfo With {
                .FieldName = "Fremdkosten",
                .Header = "Fremdkosten",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(77)
            },
            New FieldInfo With {
                .FieldName = "Mengeneinheit",
                .Header = "Einheit",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(47)
            },
            New FieldInfo With {
                .FieldName = "Streckenpreis",
                .Header = "Streckenpreis",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(79)
            },
            New FieldInfo With {
                .FieldName = "Lagerpreis",
                .Header = "Lagerpreis",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(63)
            },
            New FieldInfo With {
                .FieldName = "Lagerbestand",
                .Header = "Lagerbestand",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = False,
                .IsFilterActive = False,
                .DataFormatString = "F2",
                .TextAlignment = System.Windows.TextAlignment.Right,
                .Width = New GridViewLength(79)
            },
            New FieldInfo With {
                .FieldName = "GeändertWann",
                .Header = "Bearb.-Datum",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .DataFormatString = "dd.MM.yy HH:mm",
                .SortDirection = System.ComponentModel.ListSortDirection.Descending,
                .Width = New GridViewLength(84)
            },
            New FieldInfo With {
                .FieldName = "Warengruppe",
                .Header = "Warengruppe",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(82)
            },
            New FieldInfo With {
                .FieldName = "EAN_Nummer",
                .Header = "EAN-Nr.",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(53)
            },
            New FieldInfo With {
                .FieldName = "MatchCode",
                .Header = "Match-Code",
                .IsReadOnly = True,
                .IsSortable = True,
                .IsVisible = True,
                .Width = New GridViewLength(75)
            }
        }
	End Function


End Class
End Namespace
