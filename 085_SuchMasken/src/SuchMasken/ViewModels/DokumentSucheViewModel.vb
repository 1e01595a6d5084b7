' Drives the document search screen. It lazily builds a FindListUserControlViewModel with the
' document field descriptions and an extra settings view model, then forwards that list's
' SelectionRequested event and WindowTitle change under its own name. LoadItems starts a
' background load from ProjektRepository, maps each project into a Dokument, and hands the result
' back on the UI thread. There the project status filter is attached to the list's collection
' view. Fifteen status flags feed one OR-composed Telerik filter that is rebuilt after every
' effective flag change. LoadSettings and SaveSettings first delegate to FindListVM and its extra
' settings, then read or write the column and status flags under the suffixed storage key.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows.Threading
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.ExtensionMethods
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes
Imports Telerik.Windows.Data

Namespace SuchMasken.ViewModels
''' <summary>
''' View model for the document search screen. It wraps a FindListUserControlViewModel, filters
''' documents by project status, and stores per user which columns are shown and searched.
''' </summary>
Public Class DokumentSucheViewModel
    Inherits PropertyChangedBase
    Implements IFindListViewModel

#Region "Events"

    ''' <summary>
    ''' Raised in two ways: FindListVM raises its own SelectionRequested, or Cmd_PosErfAufrufen asks
    ''' for a selection. Subscribers cancel by setting Cancel on the arguments they receive.
    ''' </summary>
    Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region

#Region "Private Fields"

    ''' <summary>
    ''' Handed to a new ProjektRepository on every background load, so it is used from the task's
    ''' thread rather than only from the UI thread.
    ''' </summary>
    Private _DA As DataAccess
    ''' <summary>
    ''' Backing list for Dokumente. After the first completed load this same list object is assigned
    ''' to FindListVM.Items, so each later load refills it in place instead of handing over a new
    ''' list.
    ''' </summary>
    Private _Dokumente As List(Of Dokument)
    ''' <summary>
    ''' Its FieldInfos member is passed to FindListVM when the list is built. LoadSettings and
    ''' SaveSettings read and write the show and search flags on this one instance.
    ''' </summary>
    Private _DokumentFieldInfos As DokumentFieldInfos
    ''' <summary>
    ''' Assigned only inside the FindListVM getter. Every other member reaches the list through that
    ''' getter, so the three handlers are attached before the list is first used.
    ''' </summary>
    Private _FindListVM As FindListUserControlViewModel
    Private _PosBezFilter As CompositeFilterDescriptor
    ''' <summary>
    ''' Changes from False to True only in Cmd_PosErfAufrufen, and only when no SelectionRequested
    ''' subscriber cancels.
    ''' </summary>
    Private _PosErfAufrufen As Boolean
    ''' <summary>
    ''' All status flags start as True, so every document passes the filter until LoadSettings reads
    ''' stored values.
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
    ''' The single composite filter with exactly two FilterDescriptor(Of Dokument) children. It is
    ''' created on the first call of ProjektStatusFilterAktualisieren and kept for the lifetime of
    ''' this object, so its identity can be found again in the view's descriptor collection.
    ''' </summary>
    Private _ProjektStatusFilter As CompositeFilterDescriptor
    Private _ProjektStatusGutschrift As Boolean = True
    Private _ProjektStatusLieferschein As Boolean = True
    Private _ProjektStatusSchlussrechnung As Boolean = True
    Private _ProjektStatusSonstige As Boolean = True
    Private _ProjektStatusTeilrechnung As Boolean = True
    ''' <summary>
    ''' Settings store used directly by LoadSettings and SaveSettings, and passed to both FindListVM
    ''' and the extra settings view model when the list is built.
    ''' </summary>
    Private _Settings As ISettings
    ''' <summary>
    ''' Key under which all settings of this class are read and written. The same value is passed to
    ''' FindListVM and the extra settings view model, so all three use one key.
    ''' </summary>
    Private _StorageKey As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores its arguments without checking them and loads nothing itself. Flags and documents
    ''' appear only after LoadSettings and LoadItems are called.
    ''' </summary>
    Public Sub New(pDA As DataAccess, pSettings As ISettings, pstrStorageKey As String)
        _DA = pDA
        _Settings = pSettings
        ' An empty or missing key stays empty. Otherwise it gets a suffix, for example "Main"
        ' becomes "Main_DokumentSuche". Settings for this screen are stored under that key.
        _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, $"{pstrStorageKey}_DokumentSuche")
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Attached to the extra settings view model's PropertyChanged when FindListVM is first built.
    ''' An exception inside is shown through DialogService instead of propagating to the object that
    ''' raised the event.
    ''' </summary>
    Private Sub Evt_ExtraSettingsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        Try
            Select Case e.PropertyName
                Case "VolltextSuche"
            End Select

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Attached to FindListVM.PropertyChanged. The match is by string, so forwarding works only
    ''' while FindListVM reports its title under the same text as WindowTitlePropertyName.
    ''' </summary>
    Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        Try

            Select Case e.PropertyName
                Case WindowTitlePropertyName
                    ' WindowTitle only delegates to FindListVM, so its change is forwarded under
                    ' this class's own property name.
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Attached when FindListVM is created. The sender is replaced by this view model, so
    ''' subscribers see the wrapper and not the inner list.
    ''' </summary>
    Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As CancelEventArgs)
        ' The same CancelEventArgs is passed on. If a subscriber here sets Cancel, FindListVM sees
        ' it too.
        RaiseEvent SelectionRequested(Me, e)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Read on the task's thread by LoadDokumenteAsync to build the repository.
    ''' </summary>
    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public ReadOnly Property Dokumente As List(Of Dokument)
        Get
            ' Created lazily, so callers never receive Nothing, even before the first load.
            If IsNothing(_Dokumente) Then _Dokumente = New List(Of Dokument)
            Return _Dokumente
        End Get
    End Property

    ''' <summary>
    ''' Created lazily, so the FindListVM getter, LoadSettings and SaveSettings all get the same
    ''' instance, whichever of them runs first.
    ''' </summary>
    Public ReadOnly Property DokumentFieldInfos As DokumentFieldInfos
        Get
            If IsNothing(_DokumentFieldInfos) Then
                _DokumentFieldInfos = New DokumentFieldInfos()
            End If

            Return _DokumentFieldInfos
        End Get
    End Property

    ''' <summary>
    ''' Reading this property builds FindListVM first if needed. LoadSettings and SaveSettings can
    ''' therefore call it without any earlier setup.
    ''' </summary>
    Public ReadOnly Property ExtraSettingsVM As DokumentSucheExtraSettingsViewModel

        Get
            ' The cast relies on FindListVM having been created with a
            ' DokumentSucheExtraSettingsViewModel at 140.
            Return CType(FindListVM.ExtraSettingsVM, DokumentSucheExtraSettingsViewModel)
        End Get

    End Property

    Public ReadOnly Property FindListVM() As FindListUserControlViewModel
        Get
            ' Created lazily on first access, so the three handlers are attached exactly once.
            ' Every later caller shares this instance and its extra settings.
            If IsNothing(_FindListVM) Then
                ' Built with the same Settings and StorageKey as the list, so its own stored
                ' values sit under the same key.
                Dim xESVM = New DokumentSucheExtraSettingsViewModel(Settings, StorageKey)
                ' SearchAsYouType is off. The list also shows the columns described by
                ' DokumentFieldInfos, so its Anzeigen and Suchen flags drive this control.
                _FindListVM = New FindListUserControlViewModel(Settings, StorageKey) With {.FieldInfos = DokumentFieldInfos.FieldInfos, .SearchAsYouType = False, .ExtraSettingsVM = xESVM}
                AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested
                AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
                ' These handlers are never removed. FindListVM and xESVM therefore hold delegates
                ' pointing back to this view model for as long as they live.
                AddHandler xESVM.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
            End If
            Return _FindListVM
        End Get

    End Property

    Public Const FindListVMPropertyName As String = "FindListVM"

    ''' <summary>
    ''' Observers learn of a request through the PropertyChanged raised under
    ''' PosErfAufrufenPropertyName, not through a return value.
    ''' </summary>
    Public Property PosErfAufrufen As Boolean
        Get
            Return _PosErfAufrufen
        End Get
        Set(value As Boolean)

            ' The equality guard avoids a needless notification when the value is unchanged.
            If value = _PosErfAufrufen Then Exit Property


            _PosErfAufrufen = value

            OnPropertyChanged(PosErfAufrufenPropertyName)

        End Set
    End Property

    Public Const PosErfAufrufenPropertyName As String = "PosErfAufrufen"

    ''' <summary>
    ''' When True, documents whose ProjektStatus is EnumProjektStatus.Absage are accepted by the
    ''' first child of the status filter.
    ''' </summary>
    Public Property ProjektStatusAbsage As Boolean
        Get
            Return _ProjektStatusAbsage
        End Get
        Set(value As Boolean)

            ' Each status setter notifies first and then rebuilds the filter. Every effective
            ' change therefore refreshes the view immediately.
            If value = _ProjektStatusAbsage Then Exit Property

            _ProjektStatusAbsage = value

            OnPropertyChanged(ProjektStatusAbsagePropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    ''' <summary>
    ''' This constant is also the settings key for the flag in LoadSettings and SaveSettings. The
    ''' same holds for every status name constant below.
    ''' </summary>
    Public Const ProjektStatusAbsagePropertyName As String = "ProjektStatusAbsage"

    ''' <summary>
    ''' When True, EnumProjektStatus.Anfrage joins the accepted set. When False, such documents are
    ''' hidden, because the second child only ever matches statuses outside the known list.
    ''' </summary>
    Public Property ProjektStatusAnfrage As Boolean
        Get
            Return _ProjektStatusAnfrage
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusAnfrage Then Exit Property

            _ProjektStatusAnfrage = value

            OnPropertyChanged(ProjektStatusAnfragePropertyName)

            ProjektStatusFilterAktualisieren()
        End Set
    End Property

    Public Const ProjektStatusAnfragePropertyName As String = "ProjektStatusAnfrage"

    ''' <summary>
    ''' Example: with only Angebot and Sonstige True, a document in Angebot is shown, one in Absage
    ''' is hidden, and one whose status is outside the known list is shown through the second child.
    ''' </summary>
    Public Property ProjektStatusAngebot As Boolean
        Get
            Return _ProjektStatusAngebot
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusAngebot Then Exit Property

            _ProjektStatusAngebot = value

            OnPropertyChanged(ProjektStatusAngebotPropertyName)

            ProjektStatusFilterAktualisieren()
        End Set
    End Property

    Public Const ProjektStatusAngebotPropertyName As String = "ProjektStatusAngebot"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.ArbeitenAbgeschlossen in the accepted set. The refresh
    ''' runs even when no documents are loaded yet.
    ''' </summary>
    Public Property ProjektStatusArbeitenAbgeschlossen As Boolean
        Get
            Return _ProjektStatusArbeitenAbgeschlossen
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusArbeitenAbgeschlossen Then Exit Property

            _ProjektStatusArbeitenAbgeschlossen = value

            OnPropertyChanged(ProjektStatusArbeitenAbgeschlossenPropertyName)

            ProjektStatusFilterAktualisieren()
        End Set
    End Property

    Public Const ProjektStatusArbeitenAbgeschlossenPropertyName As String = "ProjektStatusArbeitenAbgeschlossen"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Arbeitsauftrag in the accepted set on the next filter
    ''' rebuild, which the setter triggers itself.
    ''' </summary>
    Public Property ProjektStatusArbeitsauftrag As Boolean
        Get
            Return _ProjektStatusArbeitsauftrag
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusArbeitsauftrag Then Exit Property

            _ProjektStatusArbeitsauftrag = value

            OnPropertyChanged(ProjektStatusArbeitsauftragPropertyName)

            ProjektStatusFilterAktualisieren()
        End Set
    End Property

    Public Const ProjektStatusArbeitsauftragPropertyName As String = "ProjektStatusArbeitsauftrag"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Arbeitsvorbereitung in the accepted set. Like the other
    ''' status flags, it starts True and so shows these documents until changed.
    ''' </summary>
    Public Property ProjektStatusArbeitsvorbereitung As Boolean
        Get
            Return _ProjektStatusArbeitsvorbereitung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusArbeitsvorbereitung Then Exit Property

            _ProjektStatusArbeitsvorbereitung = value

            OnPropertyChanged(ProjektStatusArbeitsvorbereitungPropertyName)

            ProjektStatusFilterAktualisieren()
        End Set
    End Property

    Public Const ProjektStatusArbeitsvorbereitungPropertyName As String = "ProjektStatusArbeitsvorbereitung"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Aufmaß. The property name, and therefore the stored
    ''' settings key, contains ß.
    ''' </summary>
    Public Property ProjektStatusAufmaß As Boolean
        Get
            Return _ProjektStatusAufmaß
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusAufmaß Then Exit Property

            _ProjektStatusAufmaß = value

            OnPropertyChanged(ProjektStatusAufmaßPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusAufmaßPropertyName As String = "ProjektStatusAufmaß"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Auftragsbestätigung. As with Aufmaß, the settings key is
    ''' the property name including the umlaut.
    ''' </summary>
    Public Property ProjektStatusAuftragsbestätigung As Boolean
        Get
            Return _ProjektStatusAuftragsbestätigung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusAuftragsbestätigung Then Exit Property

            _ProjektStatusAuftragsbestätigung = value

            OnPropertyChanged(ProjektStatusAuftragsbestätigungPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusAuftragsbestätigungPropertyName As String = "ProjektStatusAuftragsbestätigung"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Bearbeitung in the accepted set of the first child.
    ''' </summary>
    Public Property ProjektStatusBearbeitung As Boolean
        Get
            Return _ProjektStatusBearbeitung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusBearbeitung Then Exit Property

            _ProjektStatusBearbeitung = value

            OnPropertyChanged(ProjektStatusBearbeitungPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusBearbeitungPropertyName As String = "ProjektStatusBearbeitung"

    ''' <summary>
    ''' This is the only flag that controls two statuses. EnumProjektStatus.Erfassung and
    ''' EnumProjektStatus.ErfassungBeendet are added or removed together.
    ''' </summary>
    Public Property ProjektStatusErfassung As Boolean
        Get
            Return _ProjektStatusErfassung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusErfassung Then Exit Property

            _ProjektStatusErfassung = value

            OnPropertyChanged(ProjektStatusErfassungPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusErfassungPropertyName As String = "ProjektStatusErfassung"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Gutschrift in the accepted set.
    ''' </summary>
    Public Property ProjektStatusGutschrift As Boolean
        Get
            Return _ProjektStatusGutschrift
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusGutschrift Then Exit Property

            _ProjektStatusGutschrift = value

            OnPropertyChanged(ProjektStatusGutschriftPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusGutschriftPropertyName As String = "ProjektStatusGutschrift"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Lieferschein in the accepted set.
    ''' </summary>
    Public Property ProjektStatusLieferschein As Boolean
        Get
            Return _ProjektStatusLieferschein
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusLieferschein Then Exit Property

            _ProjektStatusLieferschein = value

            OnPropertyChanged(ProjektStatusLieferscheinPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusLieferscheinPropertyName As String = "ProjektStatusLieferschein"

    ''' <summary>
    ''' Maps to EnumProjektStatus.Schlußrechnung. The property and its settings key are spelled with
    ''' ss, while the enum member uses ß.
    ''' </summary>
    Public Property ProjektStatusSchlussrechnung As Boolean
        Get
            Return _ProjektStatusSchlussrechnung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusSchlussrechnung Then Exit Property

            _ProjektStatusSchlussrechnung = value

            OnPropertyChanged(ProjektStatusSchlussrechnungPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusSchlussrechnungPropertyName As String = "ProjektStatusSchlussrechnung"

    ''' <summary>
    ''' Unlike the other flags, it adds nothing to the accepted set. It switches the second child
    ''' between matching every status outside the known list and matching nothing at all.
    ''' </summary>
    Public Property ProjektStatusSonstige As Boolean
        Get
            Return _ProjektStatusSonstige
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusSonstige Then Exit Property

            _ProjektStatusSonstige = value

            OnPropertyChanged(ProjektStatusSonstigePropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusSonstigePropertyName As String = "ProjektStatusSonstige"

    ''' <summary>
    ''' Adds or removes EnumProjektStatus.Teilrechnung in the accepted set.
    ''' </summary>
    Public Property ProjektStatusTeilrechnung As Boolean
        Get
            Return _ProjektStatusTeilrechnung
        End Get
        Set(value As Boolean)

            If value = _ProjektStatusTeilrechnung Then Exit Property

            _ProjektStatusTeilrechnung = value

            OnPropertyChanged(ProjektStatusTeilrechnungPropertyName)

            ProjektStatusFilterAktualisieren()

        End Set
    End Property

    Public Const ProjektStatusTeilrechnungPropertyName As String = "ProjektStatusTeilrechnung"

    ''' <summary>
    ''' Returns FindListVM's collection as it is. This class keeps no selection of its own.
    ''' </summary>
    Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems

        Get
            Return FindListVM.SelectedItems
        End Get

    End Property

    Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
        Get
            Return _Settings
        End Get
    End Property

    ''' <summary>
    ''' Already carries the suffix added by the constructor. Callers through IFindListViewModel see
    ''' the suffixed key, not the one that was passed in.
    ''' </summary>
    Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey
        Get
            Return _StorageKey
        End Get
    End Property

    ''' <summary>
    ''' Read from FindListVM on every access. Change notifications reach bindings only through the
    ''' forwarding in Evt_FindListVM_PropertyChanged.
    ''' </summary>
    Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
        Get
            Return FindListVM.WindowTitle
        End Get
    End Property

    Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Opens the position entry only if no SelectionRequested subscriber cancels. Once
    ''' PosErfAufrufen is True, a second call raises no PropertyChanged, because the setter ignores
    ''' equal values.
    ''' </summary>
    Private Sub Cmd_PosErfAufrufen(pObj As Object)

        ' An exception from any subscriber is shown in a dialog, and PosErfAufrufen then keeps its
        ' previous value.
        Try
            ' Cancel starts as False, so the entry opens unless a subscriber sets it.
            Dim CancelEventArgs As New CancelEventArgs()
            ' Raised directly on this view model and not through FindListVM, so only this class's
            ' subscribers are asked.
            RaiseEvent SelectionRequested(Me, CancelEventArgs)
            If CancelEventArgs.Cancel Then Exit Sub

            PosErfAufrufen = True

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Delegates to FindListVM only. This method does not touch the status flags or the filter.
    ''' </summary>
    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
        FindListVM.ClearItems()
    End Sub

    ''' <summary>
    ''' Returns immediately. The list is filled later on the UI thread, and the status filter is
    ''' applied then.
    ''' </summary>
    Private Sub LoadDokumenteAsync()

        ' A single placeholder row is shown while loading. It is replaced when the loaded list is
        ' assigned at 529.
        FindListVM.Items = New List(Of Dokument) From {New Dokument With {.PrjSuchbegriff = "Lade Daten..."}}

        ' strError is captured by both lambdas. GetList fills it on the worker thread, and the
        ' continuation reads it only after that task has finished.
        Dim strError As String = ""
        ' The dispatcher is captured on the calling thread before the task starts, because the
        ' continuation runs on a pool thread. LoadDokumenteAsync must therefore be called from the
        ' UI thread.
        Dim Dispatcher As Dispatcher = Dispatcher.CurrentDispatcher
        ' ContinueWith without options runs after the task ends in any state. That is why the
        ' continuation checks for a fault itself.
        Task.Factory().StartNew(Function()

                                    ' Runs on a pool thread, so nothing here may touch UI-bound
                                    ' objects.
                                    Dim list = New ProjektRepository(DA).GetList(strError)
                                    ' Example: three projects from GetList become three Dokument
                                    ' objects, in the same order. An empty repository result gives
                                    ' an empty list, which later replaces the placeholder row.
                                    Dim Ergliste = New List(Of Dokument)
                                    For Each pr In list
                                        ' A new Dokument is created for each project, so the rows
                                        ' are separate objects from those the repository returned.
                                        Dim PosRef = New Dokument
                                        ' The flags exclude static and inherited members from the
                                        ' mapping.
                                        PosRef.MapFrom(pr, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
                                        Ergliste.Add(PosRef)
                                    Next
                                    ' Becomes the task result, which the dispatcher callback reads
                                    ' through t.Result.
                                    Return Ergliste

                                End Function).ContinueWith(
            Sub(t)
                Try
                    ' The fault must be rethrown here, inside this Try. Otherwise t.Result would
                    ' first be read inside the dispatcher callback, where this Catch does not
                    ' cover it.
                    If t.IsFaulted Then Throw t.Exception
                    ' A reported repository error is logged, but loading continues, so whatever
                    ' list GetList returned is still shown.
                    If Not String.IsNullOrEmpty(strError) Then
                        Logger.WriteEntry($"Fehler beim Laden der Dokumente{vbCrLf}{vbCrLf}{strError}", Diagnostics.TraceEventType.Error, "")
                    End If
                    ' Queued with BeginInvoke, so the continuation ends before the list is
                    ' actually replaced on the UI thread.
                    Dispatcher.BeginInvoke(
                        Sub()

                            ' Dokumente is cleared first, so each load replaces what an
                            ' earlier load left in the list.
                            Dokumente.Clear()
                            ' If two loads overlap, whichever callback runs last leaves its
                            ' documents. Each callback clears the shared list first, so the
                            ' results are never mixed.
                            Dokumente.AddRange(t.Result)
                            ' After this assignment Items and Dokumente refer to the same list
                            ' object.
                            FindListVM.Items = Dokumente
                            ' Called after Items is set, because the filter is only attached to
                            ' the view once ItemsQCV is not Nothing.
                            ProjektStatusFilterAktualisieren()

                        End Sub)
                Catch ex As Exception
                    ' After a failed load nothing replaces the list, so the placeholder row from
                    ' 503 stays visible. The error is only logged.
                    Logger.WriteEntry($"Fehler beim Laden der Dokumente{vbCrLf}{vbCrLf}{ErrorHelper.GetErrMsg(ex, False)}", Diagnostics.TraceEventType.Error, "")
                End Try
            End Sub)

    End Sub

    ''' <summary>
    ''' Returns before any data arrives. Callers see the placeholder row first and the documents
    ''' later.
    ''' </summary>
    Public Sub LoadItems()

        LoadDokumenteAsync()

    End Sub

    ''' <summary>
    ''' A key that returns Nothing leaves the current value, so first-time users keep the defaults.
    ''' FindListVM and the extra settings are loaded before the column and status flags.
    ''' </summary>
    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
        ' Delegated first, so FindListVM and the extra settings restore their own state under the
        ' same StorageKey before this class reads its keys.
        FindListVM.LoadSettings()
        ExtraSettingsVM.LoadSettings()

        ' One holder serves every read. Each ReadSetting call overwrites it, so a Nothing for one
        ' key never leaves the previous key's value in place.
        Dim o = CObj(Nothing)

        ' Each column has one flag for showing and one for searching. Both keys are read
        ' separately, so a stored value for one never affects the other.
        o = Settings.ReadSetting(StorageKey, "AktVarianteAnzeigen", GetType(Boolean))
        ' CBool converts the returned object. If it cannot, the exception leaves LoadSettings and
        ' the remaining keys are not read.
        If Not IsNothing(o) Then DokumentFieldInfos.AktVarianteAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "AktVarianteSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.AktVarianteSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "AngebotssummeAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.AngebotssummeAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "AngebotssummeSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.AngebotssummeSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "BestellzeichenAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.BestellzeichenAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "BestellzeichenSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.BestellzeichenSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "GutschriftNrAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.GutschriftNrAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "GutschriftNrSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.GutschriftNrSuchen = CBool(o)

        ' The key strings are literals and not constants. They must match the literals in
        ' SaveSettings character for character.
        o = Settings.ReadSetting(StorageKey, "HEMailAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HEMailAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HEMailSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HEMailSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HMobil2Anzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HMobil2Anzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HMobil2Suchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HMobil2Suchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HMobilAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HMobilAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HMobilSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HMobilSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HName1Anzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HName1Anzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HName1Suchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HName1Suchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HName2Anzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HName2Anzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HName2Suchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HName2Suchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HNrAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HNrAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HNrSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HNrSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HOrtAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HOrtAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HOrtSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HOrtSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HPLZAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HPLZAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HPLZSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HPLZSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HTelefon1Anzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HTelefon1Anzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HTelefon1Suchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HTelefon1Suchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HTelefon2Anzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HTelefon2Anzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "HTelefon2Suchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.HTelefon2Suchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjBDatumAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjBDatumAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjBDatumSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjBDatumSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjBNameAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjBNameAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjBNameSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjBNameSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjEDatumAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjEDatumAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjEDatumSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjEDatumSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjENameAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjENameAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjENameSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjENameSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjNrAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjNrAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjNrSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjNrSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjSuchbegriffAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjSuchbegriffAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "PrjSuchbegriffSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.PrjSuchbegriffSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "RechnungsNrAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.RechnungsNrAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "RechnungsNrSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.RechnungsNrSuchen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "RechnungssummeAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.RechnungssummeAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "RechnungssummeSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.RechnungssummeSuchen = CBool(o)

        ' This is the last column pair. Everything after it goes through this class's own
        ' properties instead of DokumentFieldInfos.
        o = Settings.ReadSetting(StorageKey, "StatusAnzeigen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.StatusAnzeigen = CBool(o)

        o = Settings.ReadSetting(StorageKey, "StatusSuchen", GetType(Boolean))
        If Not IsNothing(o) Then DokumentFieldInfos.StatusSuchen = CBool(o)

        ' These go through the property setters, so each changed status triggers its own filter
        ' refresh, up to fifteen in a row.
        o = Settings.ReadSetting(StorageKey, ProjektStatusAbsagePropertyName, GetType(Boolean))
        ' Example, starting from the defaults: a stored False for Absage with all other keys
        ' absent gives one notification and one filter rebuild. A stored True changes nothing,
        ' because the flag is already True.
        If Not IsNothing(o) Then Me.ProjektStatusAbsage = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusAnfragePropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusAnfrage = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusAngebotPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusAngebot = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusArbeitenAbgeschlossenPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusArbeitenAbgeschlossen = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusArbeitsauftragPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusArbeitsauftrag = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusArbeitsvorbereitungPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusArbeitsvorbereitung = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusAufmaßPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusAufmaß = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusAuftragsbestätigungPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusAuftragsbestätigung = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusBearbeitungPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusBearbeitung = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusErfassungPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusErfassung = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusGutschriftPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusGutschrift = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusLieferscheinPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusLieferschein = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusSchlussrechnungPropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusSchlussrechnung = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusSonstigePropertyName, GetType(Boolean))
        If Not IsNothing(o) Then Me.ProjektStatusSonstige = CBool(o)

        o = Settings.ReadSetting(StorageKey, ProjektStatusTeilrechnungPropertyName, GetType(Boolean))
        ' The filter reflects all restored flags only if at least one flag changed. If none
        ' changed, this method rebuilds nothing, and the filter is built later, for example after
        ' a load.
        If Not IsNothing(o) Then Me.ProjektStatusTeilrechnung = CBool(o)

    End Sub

    ''' <summary>
    ''' Builds one OR filter from two parts. Descriptor 0 keeps documents whose status is checked.
    ''' Descriptor 1 keeps documents whose status is not one of the known ones, and only when
    ''' Sonstige is checked. With every box unchecked nothing is shown. With every box checked
    ''' everything is shown.
    ''' </summary>
    Private Sub ProjektStatusFilterAktualisieren()

        'Hier nur alle ProjektStatus durchnummerieren in der ansteigenden Reihenfolge wie Sie sein sollen
        Dim projekteStatus = New List(Of EnumProjektStatus)
        ' Fifteen values. Only membership matters in this method, so the order of these Add calls
        ' has no effect on filtering.
        With projekteStatus
            .Add(EnumProjektStatus.Erfassung)
            .Add(EnumProjektStatus.Angebot)
            .Add(EnumProjektStatus.Auftragsbestätigung)
            .Add(EnumProjektStatus.Arbeitsauftrag)
            .Add(EnumProjektStatus.Bearbeitung)
            .Add(EnumProjektStatus.Lieferschein)
            .Add(EnumProjektStatus.ArbeitenAbgeschlossen)
            .Add(EnumProjektStatus.Schlußrechnung)
            .Add(EnumProjektStatus.Gutschrift)
            .Add(EnumProjektStatus.Absage)
            ' Listing ErfassungBeendet here makes it a known status, so it is never matched by the
            ' Sonstige child.
            .Add(EnumProjektStatus.ErfassungBeendet)
            .Add(EnumProjektStatus.Anfrage)
            .Add(EnumProjektStatus.Arbeitsvorbereitung)
            .Add(EnumProjektStatus.Aufmaß)
            .Add(EnumProjektStatus.Teilrechnung)
        End With


        ' A new list is built on every call and captured by the lambda at 817. A refresh therefore
        ' replaces the set instead of mutating one an older expression still holds.
        Dim actProjektStatus = New List(Of EnumProjektStatus)
        ' Each branch adds its status only when its flag is True. The order of the branches does
        ' not matter, because the list is only searched with Contains.
        With actProjektStatus

            ' Example: with Erfassung True and every other flag False, the set holds Erfassung and
            ' ErfassungBeendet, two entries from one flag.
            If ProjektStatusErfassung = True And projekteStatus.Contains(EnumProjektStatus.Erfassung) Then
                .Add(EnumProjektStatus.Erfassung)
            End If
            ' ErfassungBeendet has no checkbox of its own, so the Erfassung checkbox shows or
            ' hides both statuses.
            If ProjektStatusErfassung = True And projekteStatus.Contains(EnumProjektStatus.ErfassungBeendet) Then
                .Add(EnumProjektStatus.ErfassungBeendet)
            End If
            If ProjektStatusAnfrage = True And projekteStatus.Contains(EnumProjektStatus.Anfrage) Then
                .Add(EnumProjektStatus.Anfrage)
            End If
            If ProjektStatusAngebot = True And projekteStatus.Contains(EnumProjektStatus.Angebot) Then
                .Add(EnumProjektStatus.Angebot)
            End If
            If ProjektStatusAuftragsbestätigung = True And projekteStatus.Contains(EnumProjektStatus.Auftragsbestätigung) Then
                .Add(EnumProjektStatus.Auftragsbestätigung)
            End If
            If ProjektStatusArbeitsvorbereitung = True And projekteStatus.Contains(EnumProjektStatus.Arbeitsvorbereitung) Then
                .Add(EnumProjektStatus.Arbeitsvorbereitung)
            End If
            If ProjektStatusArbeitsauftrag = True And projekteStatus.Contains(EnumProjektStatus.Arbeitsauftrag) Then
                .Add(EnumProjektStatus.Arbeitsauftrag)
            End If
            If ProjektStatusBearbeitung = True And projekteStatus.Contains(EnumProjektStatus.Bearbeitung) Then
                .Add(EnumProjektStatus.Bearbeitung)
            End If
            If ProjektStatusLieferschein = True And projekteStatus.Contains(EnumProjektStatus.Lieferschein) Then
                .Add(EnumProjektStatus.Lieferschein)
            End If
            If ProjektStatusAufmaß = True And projekteStatus.Contains(EnumProjektStatus.Aufmaß) Then
                .Add(EnumProjektStatus.Aufmaß)
            End If
            If ProjektStatusTeilrechnung = True And projekteStatus.Contains(EnumProjektStatus.Teilrechnung) Then
                .Add(EnumProjektStatus.Teilrechnung)
            End If
            If ProjektStatusSchlussrechnung = True And projekteStatus.Contains(EnumProjektStatus.Schlußrechnung) Then
                .Add(EnumProjektStatus.Schlußrechnung)
            End If
            If ProjektStatusArbeitenAbgeschlossen = True And projekteStatus.Contains(EnumProjektStatus.ArbeitenAbgeschlossen) Then
                .Add(EnumProjektStatus.ArbeitenAbgeschlossen)
            End If
            If ProjektStatusGutschrift = True And projekteStatus.Contains(EnumProjektStatus.Gutschrift) Then
                .Add(EnumProjektStatus.Gutschrift)
            End If
            If ProjektStatusAbsage = True And projekteStatus.Contains(EnumProjektStatus.Absage) Then
                .Add(EnumProjektStatus.Absage)
            End If

        End With

        ' The composite is created once and then reused. This lets the Contains check at 829
        ' recognise it, so repeated calls never add it to the view twice.
        If IsNothing(_ProjektStatusFilter) Then
            _ProjektStatusFilter = New CompositeFilterDescriptor With {.LogicalOperator = FilterCompositionLogicalOperator.Or}
            ' Both children start without an expression. The expressions are assigned right below,
            ' before the filter can be attached to a view.
            _ProjektStatusFilter.FilterDescriptors.Add(New FilterDescriptor(Of Dokument)())
            _ProjektStatusFilter.FilterDescriptors.Add(New FilterDescriptor(Of Dokument)())
        End If
        ' Index 0 and index 1 are fixed by the order of the two Add calls at 813 and 814.
        Dim PosRefFilterDescriptor = CType(_ProjektStatusFilter.FilterDescriptors(0), FilterDescriptor(Of Dokument))
        ' Contains runs on the captured list. With every flag except Sonstige False, the list is
        ' empty and this child rejects every document.
        PosRefFilterDescriptor.FilteringExpression = Function(pr) actProjektStatus.Contains(pr.ProjektStatus)

        PosRefFilterDescriptor = CType(_ProjektStatusFilter.FilterDescriptors(1), FilterDescriptor(Of Dokument))

        If ProjektStatusSonstige Then
            ' Any status missing from the list at 742 to 756 counts as "Sonstige". If a status is
            ' added to that list but gets no checkbox below, it drops out of both descriptors and
            ' is never shown.
            PosRefFilterDescriptor.FilteringExpression = Function(pr) Not (projekteStatus.Contains(pr.ProjektStatus))
        Else
            ' A constant False turns the OR into descriptor 0 alone.
            PosRefFilterDescriptor.FilteringExpression = Function(pr) False
        End If


        ' Until the view exists, the filter is only prepared. It is attached by a later call, such
        ' as the one after loading at 530.
        If Not IsNothing(FindListVM.ItemsQCV) Then
            ' The filter is added once per view. Later calls only replace the expressions inside
            ' the same instance.
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_ProjektStatusFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_ProjektStatusFilter)
            ' Refresh runs on every rebuild, even when the descriptor was already attached, so the
            ' view evaluates the new expressions.
            FindListVM.ItemsQCV.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' All writes run in one scope. Complete is reached only if every write returns without
    ''' throwing. Otherwise the scope is disposed without completing.
    ''' </summary>
    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
        Using scope = Transactions.TransactionScopeFactory.CreateScope
            ' Runs inside the scope before any key of this class. An exception here leaves
            ' SaveSettings before this class writes anything.
            FindListVM.SaveSettings()
            ExtraSettingsVM.SaveSettings()

            ' The key names must match those read in LoadSettings, or the stored value is never
            ' found again.
            Settings.WriteSetting(StorageKey, "AktVarianteAnzeigen", DokumentFieldInfos.AktVarianteAnzeigen)
            Settings.WriteSetting(StorageKey, "AktVarianteSuchen", DokumentFieldInfos.AktVarianteSuchen)

            Settings.WriteSetting(StorageKey, "AngebotssummeAnzeigen", DokumentFieldInfos.AngebotssummeAnzeigen)
            Settings.WriteSetting(StorageKey, "AngebotssummeSuchen", DokumentFieldInfos.AngebotssummeSuchen)

            Settings.WriteSetting(StorageKey, "BestellzeichenAnzeigen", DokumentFieldInfos.BestellzeichenAnzeigen)
            Settings.WriteSetting(StorageKey, "BestellzeichenSuchen", DokumentFieldInfos.BestellzeichenSuchen)

            Settings.WriteSetting(StorageKey, "GutschriftNrAnzeigen", DokumentFieldInfos.GutschriftNrAnzeigen)
            Settings.WriteSetting(StorageKey, "GutschriftNrSuchen", DokumentFieldInfos.GutschriftNrSuchen)

            ' Every pair is written, even when its value equals the default. A later LoadSettings
            ' therefore finds a stored value for each key written here.
            Settings.WriteSetting(StorageKey, "HEMailAnzeigen", DokumentFieldInfos.HEMailAnzeigen)
            Settings.WriteSetting(StorageKey, "HEMailSuchen", DokumentFieldInfos.HEMailSuchen)

            Settings.WriteSetting(StorageKey, "HMobil2Anzeigen", DokumentFieldInfos.HMobil2Anzeigen)
            Settings.WriteSetting(StorageKey, "HMobil2Suchen", DokumentFieldInfos.HMobil2Suchen)

            Settings.WriteSetting(StorageKey, "HMobilAnzeigen", DokumentFieldInfos.HMobilAnzeigen)
            Settings.WriteSetting(StorageKey, "HMobilSuchen", DokumentFieldInfos.HMobilSuchen)

            Settings.WriteSetting(StorageKey, "HName1Anzeigen", DokumentFieldInfos.HName1Anzeigen)
            Settings.WriteSetting(StorageKey, "HName1Suchen", DokumentFieldInfos.HName1Suchen)

            Settings.WriteSetting(StorageKey, "HName2Anzeigen", DokumentFieldInfos.HName2Anzeigen)
            Settings.WriteSetting(StorageKey, "HName2Suchen", DokumentFieldInfos.HName2Suchen)
            Settings.WriteSetting(StorageKey, "HNrAnzeigen", DokumentFieldInfos.HNrAnzeigen)
            Settings.WriteSetting(StorageKey, "HNrSuchen", DokumentFieldInfos.HNrSuchen)

            Settings.WriteSetting(StorageKey, "HOrtAnzeigen", DokumentFieldInfos.HOrtAnzeigen)
            Settings.WriteSetting(StorageKey, "HOrtSuchen", DokumentFieldInfos.HOrtSuchen)

            Settings.WriteSetting(StorageKey, "HPLZAnzeigen", DokumentFieldInfos.HPLZAnzeigen)
            Settings.WriteSetting(StorageKey, "HPLZSuchen", DokumentFieldInfos.HPLZSuchen)

            Settings.WriteSetting(StorageKey, "HTelefon1Anzeigen", DokumentFieldInfos.HTelefon1Anzeigen)
            Settings.WriteSetting(StorageKey, "HTelefon1Suchen", DokumentFieldInfos.HTelefon1Suchen)

            Settings.WriteSetting(StorageKey, "HTelefon2Anzeigen", DokumentFieldInfos.HTelefon2Anzeigen)
            Settings.WriteSetting(StorageKey, "HTelefon2Suchen", DokumentFieldInfos.HTelefon2Suchen)

            Settings.WriteSetting(StorageKey, "PrjBDatumAnzeigen", DokumentFieldInfos.PrjBDatumAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjBDatumSuchen", DokumentFieldInfos.PrjBDatumSuchen)

            Settings.WriteSetting(StorageKey, "PrjBNameAnzeigen", DokumentFieldInfos.PrjBNameAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjBNameSuchen", DokumentFieldInfos.PrjBNameSuchen)

            Settings.WriteSetting(StorageKey, "PrjEDatumAnzeigen", DokumentFieldInfos.PrjEDatumAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjEDatumSuchen", DokumentFieldInfos.PrjEDatumSuchen)

            Settings.WriteSetting(StorageKey, "PrjENameAnzeigen", DokumentFieldInfos.PrjENameAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjENameSuchen", DokumentFieldInfos.PrjENameSuchen)

            Settings.WriteSetting(StorageKey, "PrjNrAnzeigen", DokumentFieldInfos.PrjNrAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjNrSuchen", DokumentFieldInfos.PrjNrSuchen)

            Settings.WriteSetting(StorageKey, "PrjSuchbegriffAnzeigen", DokumentFieldInfos.PrjSuchbegriffAnzeigen)
            Settings.WriteSetting(StorageKey, "PrjSuchbegriffSuchen", DokumentFieldInfos.PrjSuchbegriffSuchen)

            Settings.WriteSetting(StorageKey, "RechnungsNrAnzeigen", DokumentFieldInfos.RechnungsNrAnzeigen)
            Settings.WriteSetting(StorageKey, "RechnungsNrSuchen", DokumentFieldInfos.RechnungsNrSuchen)
            Settings.WriteSetting(StorageKey, "RechnungssummeAnzeigen", DokumentFieldInfos.RechnungssummeAnzeigen)
            Settings.WriteSetting(StorageKey, "RechnungssummeSuchen", DokumentFieldInfos.RechnungssummeSuchen)
            ' These are the last literal keys. The fifteen status flags follow with keys taken
            ' from the name constants.
            Settings.WriteSetting(StorageKey, "StatusAnzeigen", DokumentFieldInfos.StatusAnzeigen)
            Settings.WriteSetting(StorageKey, "StatusSuchen", DokumentFieldInfos.StatusSuchen)


            ' Status keys come from the property name constants, so renaming a constant changes
            ' the stored key and loses values saved earlier.
            Settings.WriteSetting(StorageKey, ProjektStatusAbsagePropertyName, ProjektStatusAbsage)
            ' The values come from the properties, which start True. A user who never cleared a
            ' box therefore stores True for it.
            Settings.WriteSetting(StorageKey, ProjektStatusAnfragePropertyName, ProjektStatusAnfrage)
            Settings.WriteSetting(StorageKey, ProjektStatusAngebotPropertyName, ProjektStatusAngebot)
            Settings.WriteSetting(StorageKey, ProjektStatusArbeitenAbgeschlossenPropertyName, ProjektStatusArbeitenAbgeschlossen)
            Settings.WriteSetting(StorageKey, ProjektStatusArbeitsauftragPropertyName, ProjektStatusArbeitsauftrag)
            Settings.WriteSetting(StorageKey, ProjektStatusArbeitsvorbereitungPropertyName, ProjektStatusArbeitsvorbereitung)
            Settings.WriteSetting(StorageKey, ProjektStatusAufmaßPropertyName, ProjektStatusAufmaß)
            Settings.WriteSetting(StorageKey, ProjektStatusAuftragsbestätigungPropertyName, ProjektStatusAuftragsbestätigung)
            Settings.WriteSetting(StorageKey, ProjektStatusBearbeitungPropertyName, ProjektStatusBearbeitung)
            Settings.WriteSetting(StorageKey, ProjektStatusErfassungPropertyName, ProjektStatusErfassung)
            Settings.WriteSetting(StorageKey, ProjektStatusGutschriftPropertyName, ProjektStatusGutschrift)
            Settings.WriteSetting(StorageKey, ProjektStatusLieferscheinPropertyName, ProjektStatusLieferschein)
            Settings.WriteSetting(StorageKey, ProjektStatusSchlussrechnungPropertyName, ProjektStatusSchlussrechnung)
            ' Sonstige is stored like the other flags, although it drives the second filter child
            ' instead of the accepted set.
            Settings.WriteSetting(StorageKey, ProjektStatusSonstigePropertyName, ProjektStatusSonstige)
            Settings.WriteSetting(StorageKey, ProjektStatusTeilrechnungPropertyName, ProjektStatusTeilrechnung)

            scope.Complete()
        End Using
    End Sub

#End Region

End Class
End Namespace
