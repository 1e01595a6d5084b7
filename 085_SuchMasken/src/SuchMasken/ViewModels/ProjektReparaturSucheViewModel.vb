' Drives a search list over projects and repairs, each wrapped in a ProjektReparatur item, on top
' of a lazily created FindListUserControlViewModel whose events this class handles. Turning
' ProjektSuche or ReparaturSuche on loads that record kind on a background task, but only while
' the shared Projekte list holds none of that kind. The list is then handed to the find list
' through the dispatcher of the thread that started the load. Four filter descriptors (item kind,
' project status, current customer, position description) are created once, attached to the find
' list's ItemsQCV view, and read the current switch values whenever they are evaluated.
Imports System.ComponentModel
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Enums
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace SuchMasken.ViewModels

''' <summary>
''' IFindListViewModel is met mostly by forwarding: SelectedItems, WindowTitle and ClearItems go to
''' FindListVM, Settings and StorageKey come from the constructor, and SelectionRequested relays
''' both the inner find list's request and the extra button's request.
''' </summary>
Public Class ProjektReparaturSucheViewModel
    Inherits Common.VB.Classes.PropertyChangedBase
    Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel

#Region "Constants"

    ''' <summary>
    ''' The setters pass these names to OnPropertyChanged. They must equal the property names,
    ''' because listeners identify the changed property by this string alone.
    ''' </summary>
    Public Const FindListVMPropertyName As String = "FindListVM"
    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Const PosErfAufrufenPropertyName As String = "PosErfAufrufen"
    Public Const ProjektReparaturWahlPropertyName As String = "ProjektReparaturWahl"
    Public Const ProjektStatusAbsagePropertyName As String = "ProjektStatusAbsage"
    Public Const ProjektStatusAnfragePropertyName As String = "ProjektStatusAnfrage"
    Public Const ProjektStatusAngebotPropertyName As String = "ProjektStatusAngebot"
    Public Const ProjektStatusArbeitenAbgeschlossenPropertyName As String = "ProjektStatusArbeitenAbgeschlossen"
    Public Const ProjektStatusArbeitsauftragPropertyName As String = "ProjektStatusArbeitsauftrag"
    Public Const ProjektStatusArbeitsvorbereitungPropertyName As String = "ProjektStatusArbeitsvorbereitung"
    Public Const ProjektStatusAufmaßPropertyName As String = "ProjektStatusAufmaß"
    Public Const ProjektStatusAuftragsbestätigungPropertyName As String = "ProjektStatusAuftragsbestätigung"
    Public Const ProjektStatusBearbeitungPropertyName As String = "ProjektStatusBearbeitung"
    Public Const ProjektStatusErfassungPropertyName As String = "ProjektStatusErfassung"
    Public Const ProjektStatusGutschriftPropertyName As String = "ProjektStatusGutschrift"
    Public Const ProjektStatusLieferscheinPropertyName As String = "ProjektStatusLieferschein"
    Public Const ProjektStatusSchlussrechnungPropertyName As String = "ProjektStatusSchlussrechnung"
    Public Const ProjektStatusSonstigePropertyName As String = "ProjektStatusSonstige"
    Public Const ProjektStatusTeilrechnungPropertyName As String = "ProjektStatusTeilrechnung"
    Public Const ProjektSuchePropertyName As String = "ProjektSuche"
    Public Const ReparaturSuchePropertyName As String = "ReparaturSuche"
    ''' <summary>
    ''' Also compared against the names the inner find list reports in its PropertyChanged event, so
    ''' a title change there is relayed under the same name.
    ''' </summary>
    Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region 'Constants

#Region "Events"

    ''' <summary>
    ''' Raised with a CancelEventArgs before a selection is acted on. A listener that sets Cancel
    ''' stops Cmd_PosErfAufrufen from setting PosErfAufrufen; for requests coming from the find
    ''' list, the same args object travels back to it.
    ''' </summary>
    Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region 'Events

#Region "Fields"

    ''' <summary>
    ''' Created once on first use and afterwards only re-added. Its expression reads
    ''' ExtraSettingsVM.AktKunde and KundenNr each time it runs, so later changes to either need no
    ''' new descriptor.
    ''' </summary>
    Private _AktKundeFilter As FilterDescriptor(Of ProjektReparatur)

    ''' <summary>
    ''' Handed to every ProjektRepository and ReparaturRepository created here, both for the full
    ''' loads and for the position description queries.
    ''' </summary>
    Private _DA As DataAccess

    ''' <summary>
    ''' Built by the ExtraButtonsVM getter, which wires its PosErfAufrufenCommand to
    ''' Cmd_PosErfAufrufen.
    ''' </summary>
    Private _ExtraButtonsVM As ProjektReparaturSucheExtraButtonsViewModel

    ''' <summary>
    ''' Built on first access of FindListVM. All filter, item and settings calls in this class go
    ''' through it, so reading ExtraSettingsVM, SelectedItems or WindowTitle also creates it.
    ''' </summary>
    Private _FindListVM As FindListUserControlViewModel

    ''' <summary>
    ''' Starts as an empty string, and the setter maps Nothing to "", so the customer filter always
    ''' compares against a string.
    ''' </summary>
    Private _KundenNr As String = ""

    ''' <summary>
    ''' Or-composite of two descriptors: one matches projects by record number, the other matches
    ''' repairs by record number. It sits in the view only while the position description search is
    ''' on.
    ''' </summary>
    Private _PosBezFilter As CompositeFilterDescriptor

    Private _PosErfAufrufen As Boolean

    ''' <summary>
    ''' Shared cache of every loaded project and repair. Both loaders append to it and then hand
    ''' this same list to the find list, so the two kinds sit side by side and the kind filter
    ''' decides which of them are shown.
    ''' </summary>
    Private _Projekte As List(Of ProjektReparatur)

    ''' <summary>
    ''' Holds the column display and search choices, plus the ProjektSuche and ReparaturSuche
    ''' switches, which have no field of their own in this class.
    ''' </summary>
    Private _ProjektReparaturFieldInfos As ProjektReparaturFieldInfos

    ''' <summary>
    ''' Or-composite that lets an item through when it is a project and project search is on, or
    ''' when it is a repair and repair search is on.
    ''' </summary>
    Private _ProjektReparaturFilter As CompositeFilterDescriptor

    ''' <summary>
    ''' Only stored and announced; nothing else in this class reads it.
    ''' </summary>
    Private _ProjektReparaturWahl As Boolean

    ''' <summary>
    ''' Each status switch starts as True, so every status passes the status filter until settings
    ''' or the user turn a switch off.
    ''' </summary>
    Private _ProjektStatusAbsage As Boolean = True

    Private _ProjektStatusAnfrage As Boolean = True

    Private _ProjektStatusAngebot As Boolean = True

    Private _ProjektStatusArbeitenAbgeschlossen As Boolean = True

    Private _ProjektStatusArbeitsauftrag As Boolean = True

    Private _ProjektStatusArbeitsvorbereitung As Boolean = True

    Private _ProjektStatusAufmaß As Boolean = True

    Private _ProjektStatusAuftragsbestätigung As Boolean = True

    Private _ProjektStatusBearbeitung As Boolean = True

    Private _ProjektStatusErfassung As Boolean = True

    ''' <summary>
    ''' Or-composite of the active statuses and a catch-all for statuses outside the allowed list.
    ''' The same descriptor is kept, and its expressions are replaced on every status or search-kind
    ''' change.
    ''' </summary>
    Private _ProjektStatusFilter As CompositeFilterDescriptor

    Private _ProjektStatusGutschrift As Boolean = True

    Private _ProjektStatusLieferschein As Boolean = True

    Private _ProjektStatusSchlussrechnung As Boolean = True

    ''' <summary>
    ''' Drives the second half of the status filter: items whose status lies outside the allowed
    ''' list for the current search kind pass only while this is True.
    ''' </summary>
    Private _ProjektStatusSonstige As Boolean = True

    Private _ProjektStatusTeilrechnung As Boolean = True

    ''' <summary>
    ''' Settings store shared with the find list and the extra settings view model, both of which
    ''' are built with the same key.
    ''' </summary>
    Private _Settings As ISettings

    ''' <summary>
    ''' Key under which this class, the find list and the extra settings read and write their
    ''' values. It is empty when the constructor got no key.
    ''' </summary>
    Private _StorageKey As String

#End Region 'Fields

#Region "Constructors"

    ''' <summary>
    ''' Only stores its arguments. Nothing is loaded or created until FindListVM, LoadSettings or
    ''' LoadItems is used.
    ''' </summary>
    Public Sub New(pDA As DataAccess, pSettings As ISettings, pstrStorageKey As String)
        _DA = pDA
        _Settings = pSettings
        ' A key such as "Suche" becomes "Suche_ProjektReparaturSuche", which keeps these values
        ' apart from other searches sharing the store. Nothing or an empty key yields String.Empty
        ' rather than the bare suffix.
        _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_ProjektReparaturSuche", String.Empty)
    End Sub

#End Region 'Constructors

#Region "Properties"

    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public ReadOnly Property ExtraButtonsVM As ProjektReparaturSucheExtraButtonsViewModel
        Get
            ' Created on first access and kept, so the view always binds to the same command
            ' instance.
            If IsNothing(_ExtraButtonsVM) Then _
                _ExtraButtonsVM = New ProjektReparaturSucheExtraButtonsViewModel With {
                    .PosErfAufrufenCommand = New DelegateCommand(AddressOf Cmd_PosErfAufrufen)}
            Return _ExtraButtonsVM
        End Get
    End Property

    Public ReadOnly Property ExtraSettingsVM As ProjektReparaturSucheExtraSettingsViewModel
        Get
            ' The cast relies on FindListVM having been built with a
            ' ProjektReparaturSucheExtraSettingsViewModel, which its getter does. Reading this
            ' property therefore also creates FindListVM.
            Return CType(FindListVM.ExtraSettingsVM, ProjektReparaturSucheExtraSettingsViewModel)
        End Get
    End Property

    Public ReadOnly Property FindListVM As FindListUserControlViewModel
        Get
            ' Built once. The extra settings model gets the same Settings and StorageKey, the
            ' columns come from ProjektReparaturFieldInfos, and the search reruns as the user
            ' types.
            If IsNothing(_FindListVM) Then
                Dim lExtraSettingsVM As New ProjektReparaturSucheExtraSettingsViewModel(Settings, StorageKey)
                _FindListVM = New FindListUserControlViewModel(Settings, StorageKey) With {
                    .FieldInfos = ProjektReparaturFieldInfos.FieldInfos,
                    .SearchAsYouType = True,
                    .ExtraSettingsVM = lExtraSettingsVM}
                ' These three handlers tie the inner models to this class. Selection requests are
                ' relayed, applied search terms refresh the position description filter, and extra
                ' settings changes update filters, highlighting and line breaks.
                AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested
                AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
                AddHandler lExtraSettingsVM.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
            End If
            Return _FindListVM
        End Get
    End Property

    ''' <summary>
    ''' Customer number that the current-customer filter compares with each item's HNr.
    ''' </summary>
    Public Property KundenNr As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            ' Nothing becomes "", so clearing the number and setting "" count as the same value
            ' and raise no change.
            value = If(value, "")
            ' String.Equals here is ordinal and case-sensitive, so "k100" after "K100" counts as a
            ' change, even though the filter itself ignores case.
            If Not String.Equals(value, _KundenNr) Then
                _KundenNr = value
                OnPropertyChanged(KundenNrPropertyName)
                ' The filter is touched only while the current-customer option is on. When the
                ' option is off, the expression lets every item through anyway.
                If ExtraSettingsVM.AktKunde Then AktKundeFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property PosErfAufrufen As Boolean
        Get
            Return _PosErfAufrufen
        End Get
        Set(value As Boolean)
            ' Within this class only the command sets this, and only to True. A second confirmed
            ' press while it is still True raises no PropertyChanged, so a listener must reset it
            ' to notice the next press.
            If Not value = _PosErfAufrufen Then
                _PosErfAufrufen = value
                OnPropertyChanged(PosErfAufrufenPropertyName)
            End If
        End Set
    End Property

    Public ReadOnly Property Projekte As List(Of ProjektReparatur)
        Get
            ' Created empty on first access, so callers can search and append without checking for
            ' Nothing.
            If IsNothing(_Projekte) Then _Projekte = New List(Of ProjektReparatur)
            Return _Projekte
        End Get
    End Property

    Public ReadOnly Property ProjektReparaturFieldInfos As ProjektReparaturFieldInfos
        Get
            ' Created on first access. FindListVM takes its FieldInfos from here, and ProjektSuche
            ' and ReparaturSuche read and write through it.
            If IsNothing(_ProjektReparaturFieldInfos) Then _ProjektReparaturFieldInfos = New ProjektReparaturFieldInfos
            Return _ProjektReparaturFieldInfos
        End Get
    End Property

    Public Property ProjektReparaturWahl As Boolean
        Get
            Return _ProjektReparaturWahl
        End Get
        Set(value As Boolean)
            ' Compares with the getter, which returns the field, so it behaves like the other
            ' setters.
            If Not value = ProjektReparaturWahl Then
                _ProjektReparaturWahl = value
                OnPropertyChanged(ProjektReparaturWahlPropertyName)
            End If
        End Set
    End Property

    Public Property ProjektStatusAbsage As Boolean
        Get
            Return _ProjektStatusAbsage
        End Get
        Set(value As Boolean)
            ' Every status setter follows this shape: store the value, announce it, then rebuild
            ' the status filter so the list follows the checkbox at once. An unchanged value does
            ' nothing.
            If Not value = _ProjektStatusAbsage Then
                _ProjektStatusAbsage = value
                OnPropertyChanged(ProjektStatusAbsagePropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Anfrage is in the allowed list only during project search. Without ProjektSuche this switch
    ''' has no effect, and such items depend on ProjektStatusSonstige.
    ''' </summary>
    Public Property ProjektStatusAnfrage As Boolean
        Get
            Return _ProjektStatusAnfrage
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusAnfrage Then
                _ProjektStatusAnfrage = value
                OnPropertyChanged(ProjektStatusAnfragePropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusAngebot As Boolean
        Get
            Return _ProjektStatusAngebot
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusAngebot Then
                _ProjektStatusAngebot = value
                OnPropertyChanged(ProjektStatusAngebotPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusArbeitenAbgeschlossen() As Boolean
        Get
            Return _ProjektStatusArbeitenAbgeschlossen
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusArbeitenAbgeschlossen Then
                _ProjektStatusArbeitenAbgeschlossen = value
                OnPropertyChanged(ProjektStatusArbeitenAbgeschlossenPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusArbeitsauftrag As Boolean
        Get
            Return _ProjektStatusArbeitsauftrag
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusArbeitsauftrag Then
                _ProjektStatusArbeitsauftrag = value
                OnPropertyChanged(ProjektStatusArbeitsauftragPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like Anfrage, this switch takes effect only while ProjektSuche is on; the same holds for
    ''' Aufmaß and Teilrechnung.
    ''' </summary>
    Public Property ProjektStatusArbeitsvorbereitung As Boolean
        Get
            Return _ProjektStatusArbeitsvorbereitung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusArbeitsvorbereitung Then
                _ProjektStatusArbeitsvorbereitung = value
                OnPropertyChanged(ProjektStatusArbeitsvorbereitungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusAufmaß As Boolean
        Get
            Return _ProjektStatusAufmaß
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusAufmaß Then
                _ProjektStatusAufmaß = value
                OnPropertyChanged(ProjektStatusAufmaßPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusAuftragsbestätigung As Boolean
        Get
            Return _ProjektStatusAuftragsbestätigung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusAuftragsbestätigung Then
                _ProjektStatusAuftragsbestätigung = value
                OnPropertyChanged(ProjektStatusAuftragsbestätigungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusBearbeitung As Boolean
        Get
            Return _ProjektStatusBearbeitung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusBearbeitung Then
                _ProjektStatusBearbeitung = value
                OnPropertyChanged(ProjektStatusBearbeitungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' One switch covers two statuses: the filter adds both Erfassung and ErfassungBeendet from it,
    ''' the latter only during project search.
    ''' </summary>
    Public Property ProjektStatusErfassung As Boolean
        Get
            Return _ProjektStatusErfassung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusErfassung Then
                _ProjektStatusErfassung = value
                OnPropertyChanged(ProjektStatusErfassungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusGutschrift As Boolean
        Get
            Return _ProjektStatusGutschrift
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusGutschrift Then
                _ProjektStatusGutschrift = value
                OnPropertyChanged(ProjektStatusGutschriftPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusLieferschein As Boolean
        Get
            Return _ProjektStatusLieferschein
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusLieferschein Then
                _ProjektStatusLieferschein = value
                OnPropertyChanged(ProjektStatusLieferscheinPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusSchlussrechnung As Boolean
        Get
            Return _ProjektStatusSchlussrechnung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusSchlussrechnung Then
                _ProjektStatusSchlussrechnung = value
                OnPropertyChanged(ProjektStatusSchlussrechnungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike the other switches, this one names no status. It decides whether items with statuses
    ''' outside the allowed list pass.
    ''' </summary>
    Public Property ProjektStatusSonstige As Boolean
        Get
            Return _ProjektStatusSonstige
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusSonstige Then
                _ProjektStatusSonstige = value
                OnPropertyChanged(ProjektStatusSonstigePropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    Public Property ProjektStatusTeilrechnung As Boolean
        Get
            Return _ProjektStatusTeilrechnung
        End Get
        Set(value As Boolean)
            If Not value = _ProjektStatusTeilrechnung Then
                _ProjektStatusTeilrechnung = value
                OnPropertyChanged(ProjektStatusTeilrechnungPropertyName)
                ProjektStatusFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stored in ProjektReparaturFieldInfos rather than in a field, so the column information sees
    ''' the same switch that the filters read.
    ''' </summary>
    Public Property ProjektSuche As Boolean
        Get
            Return ProjektReparaturFieldInfos.ProjektSuche
        End Get
        Set(value As Boolean)
            If Not value = ProjektReparaturFieldInfos.ProjektSuche Then
                ProjektReparaturFieldInfos.ProjektSuche = value
                ' Multi-line notes are offered only while projects are searched, matching
                ' MehrzeiligkeitAktualisieren, which rewrites notes of projects alone.
                ExtraSettingsVM.DisplayNotizenMehrzeilig = value
                ' Loads only when switching on while Projekte holds no project yet, and the loader
                ' then reapplies all filters itself. The Else branch covers switching off, and
                ' switching on again after a load, where the kind filter must now hide or show the
                ' cached projects.
                If ProjektReparaturFieldInfos.ProjektSuche AndAlso IsNothing(Projekte.Find(Function(pr) Not IsNothing(pr.Projekt))) Then
                    LoadProjekteAsync()
                Else
                    ProjektReparaturFilterAktualisieren()
                    ProjektStatusFilterAktualisieren()
                    PosBezFilterAktualisieren()
                End If
                OnPropertyChanged(ProjektSuchePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mirrors ProjektSuche for repairs, except that the notes display option is left as it is.
    ''' </summary>
    Public Property ReparaturSuche As Boolean
        Get
            Return ProjektReparaturFieldInfos.ReparaturSuche
        End Get
        Set(value As Boolean)
            If Not value = ProjektReparaturFieldInfos.ReparaturSuche Then
                ProjektReparaturFieldInfos.ReparaturSuche = value
                ' Looks only for items that have a Reparatur. Projects already in Projekte do not
                ' count, so the first switch-on for repairs still loads them after projects were
                ' loaded.
                If ProjektReparaturFieldInfos.ReparaturSuche AndAlso IsNothing(Projekte.Find(Function(pr) Not IsNothing(pr.Reparatur))) Then
                    LoadReparaturenAsync()
                Else
                    ProjektReparaturFilterAktualisieren()
                    ProjektStatusFilterAktualisieren()
                    PosBezFilterAktualisieren()
                End If
                OnPropertyChanged(ReparaturSuchePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Forwarded to the find list, which owns the selection.
    ''' </summary>
    Public ReadOnly Property SelectedItems As ObjectModel.ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
        Get
            Return FindListVM.SelectedItems
        End Get
    End Property

    ''' <summary>
    ''' The store passed to the constructor; the inner models were built with this same instance.
    ''' </summary>
    Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
        Get
            Return _Settings
        End Get
    End Property

    Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
        Get
            Return _StorageKey
        End Get
    End Property

    ''' <summary>
    ''' Read from the find list. This class announces a change itself when AktKunde changes or when
    ''' the find list reports one, so the view re-reads the title.
    ''' </summary>
    Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
        Get
            Return FindListVM.WindowTitle
        End Get
    End Property

#End Region 'Properties

#Region "Methods"

    ''' <summary>
    ''' Runs for the extra button. It asks listeners through SelectionRequested and sets
    ''' PosErfAufrufen only when none of them cancelled. Any exception is shown in an error dialog
    ''' instead of reaching the command source.
    ''' </summary>
    Private Sub Cmd_PosErfAufrufen(pObj As Object)
        Try
            Dim e As New System.ComponentModel.CancelEventArgs
            RaiseEvent SelectionRequested(Me, e)
            If Not e.Cancel Then PosErfAufrufen = True
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts to changes in the extra settings. Each case recomputes only what depends on that
    ''' setting, and any error ends in an error dialog.
    ''' </summary>
    Private Sub Evt_ExtraSettingsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case NameOf(ExtraSettingsVM.PosBezSuche)
                    ' While position descriptions are searched, the find list's own text filter is
                    ' switched off, because matching is then done with the record-number lists
                    ' from the database.
                    FindListVM.IsFilterEnabled = Not ExtraSettingsVM.PosBezSuche
                    ' Static locals in a VB instance method keep one value per instance and are
                    ' initialized only the first time execution reaches them. A switch-off that
                    ' arrives before any switch-on therefore restores the values found at that
                    ' moment.
                    Static s_Color As System.Windows.Media.Color = FindListVM.HighlightColor
                    Static s_FontWeight As FontWeight = FindListVM.HighlightFontWeight
                    ' Switching on first stores the current highlight, then sets black at normal
                    ' weight, so visible fields are not highlighted while matches come from the
                    ' position description query.
                    If ExtraSettingsVM.PosBezSuche Then
                        s_Color = FindListVM.HighlightColor
                        s_FontWeight = FindListVM.HighlightFontWeight
                        FindListVM.HighlightColor = Colors.Black
                        FindListVM.HighlightFontWeight = FontWeights.Normal
                    Else
                        ' Restores only values that are still black and normal. If the highlight
                        ' was changed to, say, red during the search, red stays.
                        If System.Windows.Media.Color.Equals(FindListVM.HighlightColor, Colors.Black) Then FindListVM.HighlightColor = s_Color
                        If Object.Equals(FindListVM.HighlightFontWeight, FontWeights.Normal) Then FindListVM.HighlightFontWeight = s_FontWeight
                    End If
                    ' Order matters: the filter is attached or removed first, then ApplySearchTerm
                    ' reruns the search with the text filter enabled or disabled as set above.
                    PosBezFilterAktualisieren()
                    FindListVM.ApplySearchTerm()
                Case NameOf(ExtraSettingsVM.AdressenMehrzeilig)
                    ' Passes the option's name, so MehrzeiligkeitAktualisieren knows which fields
                    ' to rewrite.
                    MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.AdressenMehrzeilig), ExtraSettingsVM.AdressenMehrzeilig)
                Case NameOf(ExtraSettingsVM.NotizenMehrzeilig)
                    MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenMehrzeilig), ExtraSettingsVM.NotizenMehrzeilig)
                Case NameOf(ExtraSettingsVM.AktKunde)
                    ' The current-customer option also affects the title, so WindowTitle is
                    ' announced after the filter is updated.
                    AktKundeFilterAktualisieren()
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Relays title changes, and after each applied search term reruns the position description
    ''' query for that term.
    ''' </summary>
    Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case NameOf(FindListVM.SearchTermApplied)
                    ' With PosBezSuche off, this call only removes the filter if it is present, so
                    ' no database query runs.
                    PosBezFilterAktualisieren()
                Case WindowTitlePropertyName
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the same CancelEventArgs on, so a Cancel set by this class's listeners is visible to
    ''' the find list that raised the request.
    ''' </summary>
    Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As CancelEventArgs)
        RaiseEvent SelectionRequested(Me, e)
    End Sub

    ''' <summary>
    ''' Attaches the customer filter on the first call with a view present; later calls only reset
    ''' the selection, since the expression reads the current values itself.
    ''' </summary>
    Private Sub AktKundeFilterAktualisieren()
        If IsNothing(_AktKundeFilter) Then
            ' With the option off, every item passes. With it on, an item passes only when HNr
            ' equals KundenNr under invariant, case-insensitive comparison, so KundenNr "k100"
            ' keeps items with HNr "K100".
            _AktKundeFilter = New FilterDescriptor(Of ProjektReparatur) With {
                .FilteringExpression = Function(p As ProjektReparatur) Not ExtraSettingsVM.AktKunde OrElse String.Equals(p.HNr, KundenNr, StringComparison.InvariantCultureIgnoreCase)
            }
        End If
        ' Without a view, the descriptor is only kept in the field, and the loaders call this
        ' again once items are set.
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_AktKundeFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_AktKundeFilter)
            ' Selects the first visible item, so the selection does not point at a row the filter
            ' just hid. An empty result selects Nothing.
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
        End If
    End Sub

    ''' <summary>
    ''' Clears only the find list. Projekte keeps its records, so the load checks in ProjektSuche
    ''' and ReparaturSuche still find them.
    ''' </summary>
    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
        FindListVM.ClearItems()
    End Sub

    ''' <summary>
    ''' Sets the project switch first, then the repair switch. Each setter acts only on an actual
    ''' change, so calling this with the current values neither reloads nor refreshes filters.
    ''' </summary>
    Public Sub LoadItems(pbolProjektSuche As Boolean, pbolReparaturSuche As Boolean)
        ProjektSuche = pbolProjektSuche
        ReparaturSuche = pbolReparaturSuche
    End Sub

    ''' <summary>
    ''' Shows a single loading row, fetches all projects on a task, and merges them into Projekte
    ''' through the dispatcher of the calling thread.
    ''' </summary>
    Private Sub LoadProjekteAsync()
        ' The loading row lives only in FindListVM.Items, not in Projekte. A second switch-on
        ' during loading therefore starts another fetch, and the check inside the dispatcher call
        ' keeps its results from being added twice.
        FindListVM.Items = New List(Of ProjektReparatur) From {
            New ProjektReparatur(New Projekt With {.PrjSuchbegriff = "Lade Daten..."})}
        ' Handed to GetList; the continuation logs it whenever it is no longer empty.
        Dim lstrErrMsg = ""
        ' Captured here because the continuation is not bound to this thread. BeginInvoke later
        ' sends the list update back to it.
        Dim myDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        Dim taskLoadProjekte = System.Threading.Tasks.Task.Factory.StartNew(Function() New ProjektRepository(DA).GetList(lstrErrMsg))
        taskLoadProjekte.ContinueWith(Sub(t)
                                          Try
                                              ' When the task failed, its exception is rethrown
                                              ' into the Catch below and only logged, and the
                                              ' loading row stays in the list.
                                              If t.IsFaulted Then Throw t.Exception
                                              ' A reported error text is logged, yet whatever list
                                              ' GetList returned is still applied.
                                              If Not String.IsNullOrEmpty(lstrErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Projekte" & vbNewLine & vbNewLine & lstrErrMsg, TraceEventType.Error, "")
                                              myDispatcher.BeginInvoke(Sub()
                                                                           ' Checked again on the dispatcher thread, because
                                                                           ' another load may have finished while this one ran.
                                                                           If IsNothing(Projekte.Find(Function(pr) Not IsNothing(pr.Projekt))) Then
                                                                               ' Appends to the cache, so repairs loaded earlier
                                                                               ' stay alongside the new projects.
                                                                               Projekte.AddRange(t.Result.Select(Function(p) New ProjektReparatur(p)))
                                                                               ' Assigns the Projekte list, which now also holds
                                                                               ' the new records. The following calls reapply every
                                                                               ' filter and the current line-break choices to the
                                                                               ' full set.
                                                                               FindListVM.Items = Projekte
                                                                               ProjektReparaturFilterAktualisieren()
                                                                               ProjektStatusFilterAktualisieren()
                                                                               PosBezFilterAktualisieren()
                                                                               AktKundeFilterAktualisieren()
                                                                               ' Running both conversions over items converted
                                                                               ' before does no harm, because the character being
                                                                               ' replaced no longer occurs in them.
                                                                               MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.AdressenMehrzeilig), ExtraSettingsVM.AdressenMehrzeilig)
                                                                               MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenMehrzeilig), ExtraSettingsVM.NotizenMehrzeilig)
                                                                           End If
                                                                       End Sub)
                                          Catch ex As Exception
                                              Logging.Logger.WriteEntry("Fehler beim Laden der Projekte" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                                          End Try
                                      End Sub)
    End Sub

    ''' <summary>
    ''' Mirrors LoadProjekteAsync for repairs: same loading row, dispatcher hand-off, duplicate
    ''' check and filter order, but using ReparaturRepository and the Reparatur part of each item.
    ''' </summary>
    Private Sub LoadReparaturenAsync()
        FindListVM.Items = New List(Of ProjektReparatur) From {
            New ProjektReparatur(New Reparatur With {.RepSuchbegriff = "Lade Daten..."})}
        Dim lstrErrMsg = ""
        Dim myDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        Dim taskLoadReparaturen = System.Threading.Tasks.Task.Factory.StartNew(Function() New ReparaturRepository(DA).GetList(lstrErrMsg))
        taskLoadReparaturen.ContinueWith(Sub(t)
                                             Try
                                                 If t.IsFaulted Then Throw t.Exception
                                                 If Not String.IsNullOrEmpty(lstrErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Reparaturen" & vbNewLine & vbNewLine & lstrErrMsg, TraceEventType.Error, "")
                                                 myDispatcher.BeginInvoke(Sub()
                                                                              ' Checks for repairs only, so projects already
                                                                              ' present do not block the merge.
                                                                              If IsNothing(Projekte.Find(Function(pr) Not IsNothing(pr.Reparatur))) Then
                                                                                  Projekte.AddRange(t.Result.Select(Function(r) New ProjektReparatur(r)))
                                                                                  FindListVM.Items = Projekte
                                                                                  ProjektReparaturFilterAktualisieren()
                                                                                  ProjektStatusFilterAktualisieren()
                                                                                  PosBezFilterAktualisieren()
                                                                                  AktKundeFilterAktualisieren()
                                                                                  MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.AdressenMehrzeilig), ExtraSettingsVM.AdressenMehrzeilig)
                                                                                  MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenMehrzeilig), ExtraSettingsVM.NotizenMehrzeilig)
                                                                              End If
                                                                          End Sub)
                                             Catch ex As Exception
                                                 Logging.Logger.WriteEntry("Fehler beim Laden der Reparaturen" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                                             End Try
                                         End Sub)
    End Sub

    ''' <summary>
    ''' Loads the inner models first, then each column option and status switch. A read returning
    ''' Nothing leaves the current value, so missing keys keep their defaults.
    ''' </summary>
    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
        FindListVM.LoadSettings()
        ExtraSettingsVM.LoadSettings()
        Dim lobjValue As Object = Nothing
        ' Each key is the property's NameOf, identical to the key SaveSettings writes. Renaming a
        ' property therefore also renames its stored key, and values saved under the old name are
        ' no longer read.
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AktVarianteAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AktVarianteAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AktVarianteSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AktVarianteSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotAdresseAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AngebotAdresseAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotAdresseSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AngebotAdresseSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotssummeAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AngebotssummeAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotssummeSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AngebotssummeSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.ArchAdresseAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.ArchAdresseAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.ArchAdresseSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.ArchAdresseSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AuszuführendeArbeitenAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AuszuführendeArbeitenAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AuszuführendeArbeitenSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.AuszuführendeArbeitenSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BAdresseAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BAdresseAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BAdresseSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BAdresseSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BemerkungAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BemerkungAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BemerkungSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BemerkungSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BestellzeichenAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BestellzeichenAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BestellzeichenSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.BestellzeichenSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.EndwertAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.EndwertAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.EndwertSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.EndwertSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.GutschriftNrAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.GutschriftNrAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.GutschriftNrSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.GutschriftNrSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HEMailAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HEMailAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HEMailSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HEMailSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobil2Anzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HMobil2Anzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobil2Suchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HMobil2Suchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobilAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HMobilAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobilSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HMobilSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName1Anzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HName1Anzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName1Suchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HName1Suchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName2Anzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HName2Anzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName2Suchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HName2Suchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HNrAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HNrAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HNrSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HNrSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HOrtAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HOrtAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HOrtSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HOrtSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HPLZAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HPLZAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HPLZSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HPLZSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon1Anzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HTelefon1Anzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon1Suchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HTelefon1Suchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon2Anzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HTelefon2Anzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon2Suchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.HTelefon2Suchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.NotizenAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.NotizenAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.NotizenSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.NotizenSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBezeichnungAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBezeichnungAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBezeichnungSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBezeichnungSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBDatumAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBDatumAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBDatumSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBDatumSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBNameAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBNameAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBNameSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjBNameSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjEDatumAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjEDatumAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjEDatumSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjEDatumSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjENameAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjENameAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjENameSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjENameSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjNrAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjNrAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjNrSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjNrSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjSuchbegriffAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjSuchbegriffAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjSuchbegriffSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.PrjSuchbegriffSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsAdresseAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungsAdresseAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsAdresseSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungsAdresseSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsNrAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungsNrAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsNrSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungsNrSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungssummeAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungssummeAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungssummeSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.RechnungssummeSuchen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.StatusAnzeigen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.StatusAnzeigen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.StatusSuchen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektReparaturFieldInfos.StatusSuchen = CBool(lobjValue)
        ' Status switches are set through their properties, so each value that differs raises
        ' PropertyChanged and rebuilds the status filter.
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusAbsage), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusAbsage = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusAnfrage), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusAnfrage = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusAngebot), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusAngebot = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusArbeitenAbgeschlossen), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusArbeitenAbgeschlossen = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusArbeitsauftrag), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusArbeitsauftrag = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusArbeitsvorbereitung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusArbeitsvorbereitung = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusAufmaß), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusAufmaß = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusAuftragsbestätigung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusAuftragsbestätigung = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusBearbeitung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusBearbeitung = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusErfassung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusErfassung = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusGutschrift), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusGutschrift = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusLieferschein), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusLieferschein = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusSchlussrechnung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusSchlussrechnung = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusSonstige), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusSonstige = CBool(lobjValue)
        lobjValue = Settings.ReadSetting(StorageKey, NameOf(ProjektStatusTeilrechnung), GetType(Boolean))
        If Not IsNothing(lobjValue) Then ProjektStatusTeilrechnung = CBool(lobjValue)
    End Sub

    ''' <summary>
    ''' Rewrites the address or note texts of every loaded item so that line breaks show or vanish,
    ''' then refreshes the view. It is called with the option's name and its new value.
    ''' </summary>
    Private Sub MehrzeiligkeitAktualisieren(pstrPropertyName As String, pbolMehrzeilig As Boolean)
        ' The first string is the one searched for and the second its replacement. With multi-line
        ' on, each &HA0 character becomes vbCr; with it off, each vbCr becomes &HA0. So "A" & &HA0
        ' & "B" turns into "A" & vbCr & "B" and back again.
        Dim lstrMehrzeilig As String = If(pbolMehrzeilig, CStr(ChrW(&HA0)), vbCr)
        Dim lstrEinzeilig As String = If(pbolMehrzeilig, vbCr, CStr(ChrW(&HA0)))
        If Not IsNothing(FindListVM.Items) Then
            ' OfType skips items of other types, and ToList gives a snapshot to iterate.
            Dim lstItems As List(Of ProjektReparatur) = FindListVM.Items.OfType(Of ProjektReparatur).ToList
            For Each item As ProjektReparatur In lstItems
                Select Case pstrPropertyName
                    Case NameOf(ExtraSettingsVM.AdressenMehrzeilig)
                        ' Projects carry four addresses, repairs only BAdresse. Checking each part
                        ' lets mixed lists pass through.
                        If Not IsNothing(item.Projekt) Then
                            item.Projekt.BAdresse = item.Projekt.BAdresse.Replace(lstrMehrzeilig, lstrEinzeilig)
                            item.Projekt.ArchAdresse = item.Projekt.ArchAdresse.Replace(lstrMehrzeilig, lstrEinzeilig)
                            item.Projekt.AngebotAdresse = item.Projekt.AngebotAdresse.Replace(lstrMehrzeilig, lstrEinzeilig)
                            item.Projekt.RechnungsAdresse = item.Projekt.RechnungsAdresse.Replace(lstrMehrzeilig, lstrEinzeilig)
                        End If
                        If Not IsNothing(item.Reparatur) Then
                            item.Reparatur.BAdresse = item.Reparatur.BAdresse.Replace(lstrMehrzeilig, lstrEinzeilig)
                        End If
                    ' Notes and the project designation are rewritten for projects only; no repair
                    ' text is handled for this option.
                    Case NameOf(ExtraSettingsVM.NotizenMehrzeilig)
                        If Not IsNothing(item.Projekt) Then
                            item.Projekt.Notizen = item.Projekt.Notizen.Replace(lstrMehrzeilig, lstrEinzeilig)
                            item.Projekt.PrjBezeichnung = item.Projekt.PrjBezeichnung.Replace(lstrMehrzeilig, lstrEinzeilig)
                        End If
                End Select
            Next
            ' The texts were changed in place on the items, so the view is refreshed to show them.
            FindListVM.ItemsQCV.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' While PosBezSuche is on, asks the database for record numbers whose position descriptions
    ''' match the current search term and attaches an Or filter on them. When it is off, removes
    ''' that filter. Any error ends in a dialog.
    ''' </summary>
    Private Sub PosBezFilterAktualisieren()
        Try
            Dim lstrErrMsg As String = ""
            If ExtraSettingsVM.PosBezSuche Then
                Dim lstPRIDs_Projekt As New List(Of Integer)
                ' A search kind that is off leaves its list empty, so its half of the filter
                ' passes nothing. With only ProjektSuche on, for example, repairs never match.
                If ProjektSuche Then
                    Dim PrjRep As New ProjektRepository(DA)
                    ' Runs synchronously on the calling thread, once for each applied search term.
                    lstPRIDs_Projekt = PrjRep.GetRecordNrListByPosBezSearchTerm(FindListVM.SearchTerm, lstrErrMsg)
                    If Not String.IsNullOrEmpty(lstrErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Projekte zur Pos.-Bez." & vbNewLine & vbNewLine & lstrErrMsg, TraceEventType.Error, "")
                End If
                Dim lstPRIDs_Reparatur As New List(Of Integer)
                If ReparaturSuche Then
                    Dim RepRep As New ReparaturRepository(DA)
                    lstPRIDs_Reparatur = RepRep.GetRecordNrListByPosBezSearchTerm(FindListVM.SearchTerm, lstrErrMsg)
                    If Not String.IsNullOrEmpty(lstrErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Reparaturen zur Pos.-Bez." & vbNewLine & vbNewLine & lstrErrMsg, TraceEventType.Error, "")
                End If
                ' Built once with two empty descriptors, whose expressions are replaced on every
                ' call.
                If IsNothing(_PosBezFilter) Then
                    _PosBezFilter = New CompositeFilterDescriptor
                    With _PosBezFilter
                        .LogicalOperator = FilterCompositionLogicalOperator.Or
                        .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
                        .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
                    End With
                End If
                ' The lambdas capture this call's lists, so each new search term brings its own
                ' sets of record numbers. An item passes if its project number or its repair
                ' number is listed.
                CType(_PosBezFilter.FilterDescriptors(0), FilterDescriptor(Of ProjektReparatur)).FilteringExpression =
                    Function(pr As ProjektReparatur) Not IsNothing(pr.Projekt) AndAlso
                                                     lstPRIDs_Projekt.Contains(pr.Projekt.RecordNr)
                CType(_PosBezFilter.FilterDescriptors(1), FilterDescriptor(Of ProjektReparatur)).FilteringExpression =
                    Function(pr As ProjektReparatur) Not IsNothing(pr.Reparatur) AndAlso
                                                     lstPRIDs_Reparatur.Contains(pr.Reparatur.RecordNr)
                If Not IsNothing(FindListVM.ItemsQCV) Then
                    ' Added only once. On later calls the attached descriptor already carries the
                    ' new expressions.
                    If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_PosBezFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_PosBezFilter)
                    FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
                End If
            ElseIf Not IsNothing(_PosBezFilter) And Not IsNothing(FindListVM.ItemsQCV) Then
                FindListVM.ItemsQCV.FilterDescriptors.Remove(_PosBezFilter)
            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the kind filter once and installs expressions that read ProjektSuche and
    ''' ReparaturSuche at each evaluation. It then attaches the filter and moves the selection to
    ''' the first visible item.
    ''' </summary>
    Private Sub ProjektReparaturFilterAktualisieren()
        If IsNothing(_ProjektReparaturFilter) Then
            _ProjektReparaturFilter = New CompositeFilterDescriptor
            With _ProjektReparaturFilter
                .LogicalOperator = FilterCompositionLogicalOperator.Or
                .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
                .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
            End With
        End If
        ' With ProjektSuche on and ReparaturSuche off, a repair item fails both halves and is
        ' hidden, although it stays in Projekte.
        CType(_ProjektReparaturFilter.FilterDescriptors(0), FilterDescriptor(Of ProjektReparatur)).FilteringExpression =
            Function(pr As ProjektReparatur) ProjektSuche And Not IsNothing(pr.Projekt)
        CType(_ProjektReparaturFilter.FilterDescriptors(1), FilterDescriptor(Of ProjektReparatur)).FilteringExpression =
            Function(pr As ProjektReparatur) ReparaturSuche And Not IsNothing(pr.Reparatur)
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_ProjektReparaturFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_ProjektReparaturFilter)
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
        End If
    End Sub

    ''' <summary>
    ''' Builds the allowed statuses for the current search kind and picks the switched-on ones among
    ''' them. It then installs an Or filter of "active status" and, while ProjektStatusSonstige is
    ''' on, "status outside the allowed list".
    ''' </summary>
    Private Sub ProjektStatusFilterAktualisieren()
        ' These ten statuses are allowed in every search; the block below adds five more when
        ' projects are searched.
        Dim lstErlaubteStati As New List(Of EnumProjektStatus) From {
            EnumProjektStatus.Erfassung,
            EnumProjektStatus.Angebot,
            EnumProjektStatus.Auftragsbestätigung,
            EnumProjektStatus.Arbeitsauftrag,
            EnumProjektStatus.Bearbeitung,
            EnumProjektStatus.Lieferschein,
            EnumProjektStatus.ArbeitenAbgeschlossen,
            EnumProjektStatus.Schlußrechnung,
            EnumProjektStatus.Gutschrift,
            EnumProjektStatus.Absage}
        ' Example: during a repair-only search, an item with status Anfrage is not in the allowed
        ' list. ProjektStatusAnfrage is then ignored, and the item passes only through the
        ' Sonstige half.
        If ProjektSuche Then
            With lstErlaubteStati
                .Add(EnumProjektStatus.ErfassungBeendet)
                .Add(EnumProjektStatus.Anfrage)
                .Add(EnumProjektStatus.Arbeitsvorbereitung)
                .Add(EnumProjektStatus.Aufmaß)
                .Add(EnumProjektStatus.Teilrechnung)
            End With
        End If
        Dim lstAktiveStati As New List(Of EnumProjektStatus)
        ' A status becomes active only if its switch is on and it is allowed in the current
        ' search. ProjektStatusErfassung feeds both this line and the next.
        If ProjektStatusErfassung And lstErlaubteStati.Contains(EnumProjektStatus.Erfassung) Then lstAktiveStati.Add(EnumProjektStatus.Erfassung)
        If ProjektStatusErfassung And lstErlaubteStati.Contains(EnumProjektStatus.ErfassungBeendet) Then lstAktiveStati.Add(EnumProjektStatus.ErfassungBeendet)
        If ProjektStatusAnfrage And lstErlaubteStati.Contains(EnumProjektStatus.Anfrage) Then lstAktiveStati.Add(EnumProjektStatus.Anfrage)
        If ProjektStatusAngebot And lstErlaubteStati.Contains(EnumProjektStatus.Angebot) Then lstAktiveStati.Add(EnumProjektStatus.Angebot)
        If ProjektStatusAuftragsbestätigung And lstErlaubteStati.Contains(EnumProjektStatus.Auftragsbestätigung) Then lstAktiveStati.Add(EnumProjektStatus.Auftragsbestätigung)
        If ProjektStatusArbeitsvorbereitung And lstErlaubteStati.Contains(EnumProjektStatus.Arbeitsvorbereitung) Then lstAktiveStati.Add(EnumProjektStatus.Arbeitsvorbereitung)
        If ProjektStatusArbeitsauftrag And lstErlaubteStati.Contains(EnumProjektStatus.Arbeitsauftrag) Then lstAktiveStati.Add(EnumProjektStatus.Arbeitsauftrag)
        If ProjektStatusBearbeitung And lstErlaubteStati.Contains(EnumProjektStatus.Bearbeitung) Then lstAktiveStati.Add(EnumProjektStatus.Bearbeitung)
        If ProjektStatusLieferschein And lstErlaubteStati.Contains(EnumProjektStatus.Lieferschein) Then lstAktiveStati.Add(EnumProjektStatus.Lieferschein)
        If ProjektStatusAufmaß And lstErlaubteStati.Contains(EnumProjektStatus.Aufmaß) Then lstAktiveStati.Add(EnumProjektStatus.Aufmaß)
        If ProjektStatusTeilrechnung And lstErlaubteStati.Contains(EnumProjektStatus.Teilrechnung) Then lstAktiveStati.Add(EnumProjektStatus.Teilrechnung)
        If ProjektStatusSchlussrechnung And lstErlaubteStati.Contains(EnumProjektStatus.Schlußrechnung) Then lstAktiveStati.Add(EnumProjektStatus.Schlußrechnung)
        If ProjektStatusArbeitenAbgeschlossen And lstErlaubteStati.Contains(EnumProjektStatus.ArbeitenAbgeschlossen) Then lstAktiveStati.Add(EnumProjektStatus.ArbeitenAbgeschlossen)
        If ProjektStatusGutschrift And lstErlaubteStati.Contains(EnumProjektStatus.Gutschrift) Then lstAktiveStati.Add(EnumProjektStatus.Gutschrift)
        If ProjektStatusAbsage And lstErlaubteStati.Contains(EnumProjektStatus.Absage) Then lstAktiveStati.Add(EnumProjektStatus.Absage)
        ' Same two-slot shape as the other composites: slot 0 holds the active-status test, slot 1
        ' the catch-all.
        If IsNothing(_ProjektStatusFilter) Then
            _ProjektStatusFilter = New CompositeFilterDescriptor
            With _ProjektStatusFilter
                .LogicalOperator = FilterCompositionLogicalOperator.Or
                .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
                .FilterDescriptors.Add(New FilterDescriptor(Of ProjektReparatur))
            End With
        End If
        With CType(_ProjektStatusFilter.FilterDescriptors(0), FilterDescriptor(Of ProjektReparatur))
            ' The lambda captures this call's list, so each rebuild replaces the whole set of
            ' active statuses.
            .FilteringExpression = Function(pr As ProjektReparatur) lstAktiveStati.Contains(pr.ProjektStatus)
        End With
        With CType(_ProjektStatusFilter.FilterDescriptors(1), FilterDescriptor(Of ProjektReparatur))
            If ProjektStatusSonstige Then
                .FilteringExpression = Function(pr As ProjektReparatur) Not lstErlaubteStati.Contains(pr.ProjektStatus)
            Else
                ' An expression that rejects every item reduces the Or composite to the
                ' active-status test alone.
                .FilteringExpression = Function(pr As ProjektReparatur) False
            End If
        End With
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_ProjektStatusFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_ProjektStatusFilter)
            ' Refreshes the view so the new expressions take effect. Unlike the other filters, the
            ' selection is not reset here.
            FindListVM.ItemsQCV.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Writes everything LoadSettings reads, inside one transaction scope, starting with the inner
    ''' models.
    ''' </summary>
    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
        ' Complete runs only after every write has returned. An exception skips it, and the scope
        ' is disposed uncompleted when the Using block ends.
        Using lTrans As ITransactionScope = TransactionScopeFactory.CreateScope
            FindListVM.SaveSettings()
            ExtraSettingsVM.SaveSettings()
            ' These keys must match those in LoadSettings one for one. A value written here but
            ' not read there is saved yet never restored.
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AktVarianteAnzeigen), ProjektReparaturFieldInfos.AktVarianteAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AktVarianteSuchen), ProjektReparaturFieldInfos.AktVarianteSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotAdresseAnzeigen), ProjektReparaturFieldInfos.AngebotAdresseAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotAdresseSuchen), ProjektReparaturFieldInfos.AngebotAdresseSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotssummeAnzeigen), ProjektReparaturFieldInfos.AngebotssummeAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AngebotssummeSuchen), ProjektReparaturFieldInfos.AngebotssummeSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.ArchAdresseAnzeigen), ProjektReparaturFieldInfos.ArchAdresseAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.ArchAdresseSuchen), ProjektReparaturFieldInfos.ArchAdresseSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AuszuführendeArbeitenAnzeigen), ProjektReparaturFieldInfos.AuszuführendeArbeitenAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.AuszuführendeArbeitenSuchen), ProjektReparaturFieldInfos.AuszuführendeArbeitenSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BAdresseAnzeigen), ProjektReparaturFieldInfos.BAdresseAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BAdresseSuchen), ProjektReparaturFieldInfos.BAdresseSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BemerkungAnzeigen), ProjektReparaturFieldInfos.BemerkungAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BemerkungSuchen), ProjektReparaturFieldInfos.BemerkungSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BestellzeichenAnzeigen), ProjektReparaturFieldInfos.BestellzeichenAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.BestellzeichenSuchen), ProjektReparaturFieldInfos.BestellzeichenSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.EndwertAnzeigen), ProjektReparaturFieldInfos.EndwertAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.EndwertSuchen), ProjektReparaturFieldInfos.EndwertSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.GutschriftNrAnzeigen), ProjektReparaturFieldInfos.GutschriftNrAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.GutschriftNrSuchen), ProjektReparaturFieldInfos.GutschriftNrSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HEMailAnzeigen), ProjektReparaturFieldInfos.HEMailAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HEMailSuchen), ProjektReparaturFieldInfos.HEMailSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobil2Anzeigen), ProjektReparaturFieldInfos.HMobil2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobil2Suchen), ProjektReparaturFieldInfos.HMobil2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobilAnzeigen), ProjektReparaturFieldInfos.HMobilAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HMobilSuchen), ProjektReparaturFieldInfos.HMobilSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName1Anzeigen), ProjektReparaturFieldInfos.HName1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName1Suchen), ProjektReparaturFieldInfos.HName1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName2Anzeigen), ProjektReparaturFieldInfos.HName2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HName2Suchen), ProjektReparaturFieldInfos.HName2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HNrAnzeigen), ProjektReparaturFieldInfos.HNrAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HNrSuchen), ProjektReparaturFieldInfos.HNrSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HOrtAnzeigen), ProjektReparaturFieldInfos.HOrtAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HOrtSuchen), ProjektReparaturFieldInfos.HOrtSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HPLZAnzeigen), ProjektReparaturFieldInfos.HPLZAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HPLZSuchen), ProjektReparaturFieldInfos.HPLZSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon1Anzeigen), ProjektReparaturFieldInfos.HTelefon1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon1Suchen), ProjektReparaturFieldInfos.HTelefon1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon2Anzeigen), ProjektReparaturFieldInfos.HTelefon2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.HTelefon2Suchen), ProjektReparaturFieldInfos.HTelefon2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.NotizenAnzeigen), ProjektReparaturFieldInfos.NotizenAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.NotizenSuchen), ProjektReparaturFieldInfos.NotizenSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBezeichnungAnzeigen), ProjektReparaturFieldInfos.PrjBezeichnungAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBezeichnungSuchen), ProjektReparaturFieldInfos.PrjBezeichnungSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBDatumAnzeigen), ProjektReparaturFieldInfos.PrjBDatumAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBDatumSuchen), ProjektReparaturFieldInfos.PrjBDatumSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBNameAnzeigen), ProjektReparaturFieldInfos.PrjBNameAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjBNameSuchen), ProjektReparaturFieldInfos.PrjBNameSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjEDatumAnzeigen), ProjektReparaturFieldInfos.PrjEDatumAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjEDatumSuchen), ProjektReparaturFieldInfos.PrjEDatumSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjENameAnzeigen), ProjektReparaturFieldInfos.PrjENameAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjENameSuchen), ProjektReparaturFieldInfos.PrjENameSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjNrAnzeigen), ProjektReparaturFieldInfos.PrjNrAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjNrSuchen), ProjektReparaturFieldInfos.PrjNrSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjSuchbegriffAnzeigen), ProjektReparaturFieldInfos.PrjSuchbegriffAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.PrjSuchbegriffSuchen), ProjektReparaturFieldInfos.PrjSuchbegriffSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsAdresseAnzeigen), ProjektReparaturFieldInfos.RechnungsAdresseAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsAdresseSuchen), ProjektReparaturFieldInfos.RechnungsAdresseSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsNrAnzeigen), ProjektReparaturFieldInfos.RechnungsNrAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungsNrSuchen), ProjektReparaturFieldInfos.RechnungsNrSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungssummeAnzeigen), ProjektReparaturFieldInfos.RechnungssummeAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.RechnungssummeSuchen), ProjektReparaturFieldInfos.RechnungssummeSuchen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.StatusAnzeigen), ProjektReparaturFieldInfos.StatusAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektReparaturFieldInfos.StatusSuchen), ProjektReparaturFieldInfos.StatusSuchen)
            ' Status switches are stored under their own property names, next to the column
            ' options under the same key.
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusAbsage), ProjektStatusAbsage)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusAnfrage), ProjektStatusAnfrage)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusAngebot), ProjektStatusAngebot)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusArbeitenAbgeschlossen), ProjektStatusArbeitenAbgeschlossen)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusArbeitsauftrag), ProjektStatusArbeitsauftrag)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusArbeitsvorbereitung), ProjektStatusArbeitsvorbereitung)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusAufmaß), ProjektStatusAufmaß)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusAuftragsbestätigung), ProjektStatusAuftragsbestätigung)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusBearbeitung), ProjektStatusBearbeitung)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusErfassung), ProjektStatusErfassung)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusGutschrift), ProjektStatusGutschrift)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusLieferschein), ProjektStatusLieferschein)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusSchlussrechnung), ProjektStatusSchlussrechnung)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusSonstige), ProjektStatusSonstige)
            Settings.WriteSetting(StorageKey, NameOf(ProjektStatusTeilrechnung), ProjektStatusTeilrechnung)
            ' Reached only when no write above threw.
            lTrans.Complete()
        End Using
    End Sub

#End Region 'Methods

End Class
End Namespace
