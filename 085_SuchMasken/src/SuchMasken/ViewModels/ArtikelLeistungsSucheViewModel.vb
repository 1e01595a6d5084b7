' Runs a combined search over articles (Artikel) and services (Leistung) by wrapping both as
' ArtikelLeistung rows inside a shared FindListUserControlViewModel. LoadItems switches the two
' search kinds on or off. The first time a kind is switched on, its setter starts a background
' load of all records of that kind. The loaded rows are appended to one shared list on the UI
' dispatcher and handed to the find list. Two filters, one for the search kind and one for the
' catalogue prefix, are then attached to the find list's collection view. A clipboard command
' parks selected rows across several searches, and display and search flags are read and written
' under one storage key.
Imports System.ComponentModel
Imports System.Linq.Expressions
Imports SuchMasken.Classes
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.UserControls.FindListUserControl
Imports Common.VB.Interfaces
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Transactions = Common.VB.Classes.Transactions
Imports System.Collections.ObjectModel

Namespace SuchMasken.ViewModels
''' <summary>
''' Implements IFindListViewModel so a host dialog can drive this search through the same members as
''' any other find list; PropertyChangedBase supplies OnPropertyChanged.
''' </summary>
Public Class ArtikelLeistungsSucheViewModel : Inherits PropertyChangedBase
    Implements IFindListViewModel

    ''' <summary>
    ''' Only stores its dependencies; the find list, its extra settings and the filters are all
    ''' built lazily on first use, and no data is loaded until LoadItems or a search-kind setter
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal pDA As DataAccess,
                    ByVal pSettings As ISettings,
                    ByVal pstrStorageKey As String)
        ' -----------------------------------------------------------------------
        MyBase.New()

        ' -----------------------------------------------------------------------
        _DA = pDA
        _Settings = pSettings
        ' The suffix separates these settings from others stored under the caller's key, e.g.
        ' "Auftrag" becomes "Auftrag_ArtikelLeistungsSuche"; a Nothing or empty key stays
        ' String.Empty and is passed on as is to every ReadSetting/WriteSetting call and to
        ' FindListVM.
        _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, pstrStorageKey & "_ArtikelLeistungsSuche")

    End Sub

#Region "Definitionen"

    ''' <summary>
    ''' Names passed to OnPropertyChanged; WindowTitlePropertyName is also compared with property
    ''' names coming from FindListVM so its title changes can be forwarded.
    ''' </summary>
    Public Const ArtikelLeistungWahlPropertyName As String = "ArtikelLeistungWahl"
    Public Const ArtikelSuchePropertyName As String = "ArtikelSuche"
    Public Const FindListVMPropertyName As String = "FindListVM"
    Public Const LeistungsSuchePropertyName As String = "LeistungsSuche"
    Public Const WindowTitlePropertyName As String = "WindowTitle"

#End Region ' Definitionen

#Region "Variablen"

    ''' <summary>
    ''' Master row list holding articles and services side by side; the loads only ever append to it
    ''' and this class never clears it, and after a load it is the very list assigned to
    ''' FindListVM.Items.
    ''' </summary>
    Private _ArtikelLeistungen As List(Of ArtikelLeistung)
    Private _ArtikelLeistungFieldInfos As ArtikelLeistungFieldInfos = Nothing
    ''' <summary>
    ''' Built once in ArtikelLeistungFilterAktualisieren as an OR of two descriptors, one per search
    ''' kind; the same instance is reused so the Contains check can keep it from being added to the
    ''' view twice.
    ''' </summary>
    Private _ArtikelLeistungFilter As CompositeFilterDescriptor
    ''' <summary>
    ''' Only stored and announced through ArtikelLeistungWahlPropertyName; nothing in this class
    ''' reads it.
    ''' </summary>
    Private _ArtikelLeistungWahl As Boolean
    ''' <summary>
    ''' Rows parked by the clipboard command; they outlive search-term resets and are listed ahead
    ''' of the current selection in SelectedItems and counted in WindowTitle.
    ''' </summary>
    Private _ClipboardItems As New List(Of Object)
    Private _DA As DataAccess
    Private _ExtraButtonsVM As ArtikelLeistungsSucheExtraButtonsViewModel
    Private _FindListVM As FindListUserControlViewModel
    ''' <summary>
    ''' Catalogue prefix filter, created once in KatalogFilterAktualisieren; its expression reads
    ''' ExtraSettingsVM.SelectedKatalog each time it is evaluated rather than copying it.
    ''' </summary>
    Private _KatalogFilter As FilterDescriptor(Of ArtikelLeistung)
    Private _Settings As ISettings
    Private _StorageKey As String
    ''' <summary>
    ''' One token source shared by both loads, so CancelLoadItems stops an article load and a
    ''' service load alike.
    ''' </summary>
    Private _CTS As New System.Threading.CancellationTokenSource

#End Region ' Variablen

#Region "Ereignisse"

    ''' <summary>
    ''' Raised with this instance as sender whenever FindListVM asks for a selection; see
    ''' Evt_FindListVM_SelectionRequested.
    ''' </summary>
    Public Event SelectionRequested As EventHandler(Of System.ComponentModel.CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region ' Ereignisse

#Region "Properties"

    ''' <summary>
    ''' Created on first access so the load continuations and the setters' Find calls never see
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ArtikelLeistungen As List(Of ArtikelLeistung)
        Get
            If IsNothing(_ArtikelLeistungen) Then
                _ArtikelLeistungen = New List(Of ArtikelLeistung)()
            End If

            Return _ArtikelLeistungen
        End Get
    End Property

    Public ReadOnly Property ArtikelLeistungFieldInfos As ArtikelLeistungFieldInfos
        Get
            If IsNothing(_ArtikelLeistungFieldInfos) Then
                _ArtikelLeistungFieldInfos = New ArtikelLeistungFieldInfos()
            End If

            Return _ArtikelLeistungFieldInfos
        End Get
    End Property

    Public Property ArtikelLeistungWahl As Boolean
        Get
            Return _ArtikelLeistungWahl
        End Get
        Set(ByVal value As Boolean)
            If (value <> Me.ArtikelLeistungWahl) Then
                _ArtikelLeistungWahl = value
                Me.OnPropertyChanged(ArtikelLeistungWahlPropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The flag lives in ArtikelLeistungFieldInfos rather than in a field here, so the field
    ''' configuration and this property always report the same value.
    ''' </summary>
    Public Property ArtikelSuche As Boolean
        Get
            Return Me.ArtikelLeistungFieldInfos.ArtikelSuche
        End Get
        Set(ByVal value As Boolean)
            If (value <> Me.ArtikelLeistungFieldInfos.ArtikelSuche) Then
                Me.ArtikelLeistungFieldInfos.ArtikelSuche = value
                ' Loading is triggered only when articles are switched on and no row with an
                ' Artikel exists yet; in every other case the filters are just re-evaluated. For
                ' example, switching articles off after a load keeps the article rows in the list,
                ' and the kind filter then hides them.
                If Me.ArtikelLeistungFieldInfos.ArtikelSuche AndAlso
                    IsNothing(Me.ArtikelLeistungen.Find(Function(al As ArtikelLeistung) Not (IsNothing(al.Artikel)))) Then
                    ' einmal alle Artikel laden, damit auch Suche/Anzeige im Grid funktioniert
                    Call LoadArtikelAsync(_CTS.Token)
                Else
                    Call ArtikelLeistungFilterAktualisieren()
                    Call KatalogFilterAktualisieren()
                End If
                ' Raised after the load has been started or the filters refreshed; LeistungsSuche
                ' raises its notification before doing either.
                Me.OnPropertyChanged(ArtikelSuchePropertyName)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Recreates the list if it is Nothing, even though the field is initialised inline.
    ''' </summary>
    Private ReadOnly Property ClipboardItems As List(Of Object)
        Get
            If IsNothing(_ClipboardItems) Then _ClipboardItems = New List(Of Object)
            Return _ClipboardItems
        End Get
    End Property

    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    Public ReadOnly Property ExtraButtonsVM As ArtikelLeistungsSucheExtraButtonsViewModel
        Get

            ' -----------------------------------------------------------------------
            If IsNothing(_ExtraButtonsVM) Then
                ' Created on first access with the clipboard command bound to Cmd_Zwischenablage.
                _ExtraButtonsVM = New ArtikelLeistungsSucheExtraButtonsViewModel() With {
                    .ZwischenablageCommand = New DelegateCommand(AddressOf Cmd_Zwischenablage)
                }
            End If

            Return _ExtraButtonsVM
        End Get
    End Property

    ''' <summary>
    ''' The cast holds because FindListVM always builds its ExtraSettingsVM as
    ''' ArtikelLeistungsSucheExtraSettingsViewModel; reading this property therefore also forces
    ''' FindListVM to be created.
    ''' </summary>
    Public ReadOnly Property ExtraSettingsVM As ArtikelLeistungsSucheExtraSettingsViewModel
        Get

            ' -----------------------------------------------------------------------
            Return DirectCast(FindListVM.ExtraSettingsVM, ArtikelLeistungsSucheExtraSettingsViewModel)

        End Get
    End Property

    ''' <summary>
    ''' Lazily builds the find list with catalogue selection allowed and search-as-you-type on,
    ''' sharing Settings and StorageKey so both persist under the same key. It wires title
    ''' forwarding, selection relaying and catalogue changes exactly once, when the instance is
    ''' created.
    ''' </summary>
    Public ReadOnly Property FindListVM As FindListUserControlViewModel
        Get

            ' -----------------------------------------------------------------------
            If IsNothing(_FindListVM) Then
                ' -------------------------------------------------------------------
                Dim lSettingsVM As New ArtikelLeistungsSucheExtraSettingsViewModel(DA, Settings, StorageKey) With {
                    .KatalogAuswahlErlaubt = True
                }
                ' -------------------------------------------------------------------

                _FindListVM = New FindListUserControlViewModel(Settings, StorageKey) With {
                    .FieldInfos = ArtikelLeistungFieldInfos.FieldInfos,
                    .SearchAsYouType = True,
                    .ExtraSettingsVM = lSettingsVM
                }
                AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
                AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested
                AddHandler lSettingsVM.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
            End If

            Return _FindListVM
        End Get
    End Property

    ''' <summary>
    ''' Mirrors ArtikelSuche for services. Here the notification is raised before the load or filter
    ''' refresh, so listeners see the new value even while the placeholder row is being shown.
    ''' </summary>
    Public Property LeistungsSuche As Boolean
        Get
            Return Me.ArtikelLeistungFieldInfos.LeistungsSuche
        End Get
        Set(ByVal value As Boolean)
            If (value <> Me.ArtikelLeistungFieldInfos.LeistungsSuche) Then
                ' -------------------------------------------------------------------
                Me.ArtikelLeistungFieldInfos.LeistungsSuche = value
                ' -------------------------------------------------------------------
                Me.OnPropertyChanged(LeistungsSuchePropertyName)

                ' Only the first switch-on with no service row present starts a load; after that,
                ' toggling just re-filters the rows already held.
                If Me.ArtikelLeistungFieldInfos.LeistungsSuche AndAlso
                    IsNothing(Me.ArtikelLeistungen.Find(Function(al As ArtikelLeistung) Not (IsNothing(al.Leistung)))) Then
                    ' einmal alle Leistungen laden, damit auch Suche/Anzeige im Grid funktioniert
                    Call LoadLeistungenAsync(_CTS.Token)
                Else
                    Call ArtikelLeistungFilterAktualisieren()
                    Call KatalogFilterAktualisieren()
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh collection on every read, with parked clipboard rows first and then the live
    ''' grid selection. Nothing removes duplicates, so a row parked twice or parked and still
    ''' selected appears more than once: 2 parked rows plus 1 selected row give 3 items.
    ''' </summary>
    Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
        Get
            Dim res As New List(Of Object)
            res.AddRange(ClipboardItems)
            res.AddRange(FindListVM.SelectedItems)

            Return New ObservableCollection(Of Object)(res)
        End Get
    End Property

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
    ''' Composes the title from FindListVM's own title plus optional suffixes. For example, a base
    ''' title T with catalogue "AB" and two parked rows gives "T (Katalog: AB) - 2 Einträge in der
    ''' Zwischenablage"; a single row uses "Eintrag".
    ''' </summary>
    Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
        Get
            Dim lstr As String = FindListVM.WindowTitle

            If Not String.IsNullOrEmpty(ExtraSettingsVM.SelectedKatalog) Then
                lstr &= " (Katalog: " & ExtraSettingsVM.SelectedKatalog & ")"
            End If

            If ClipboardItems.Count > 0 Then
                lstr &= String.Format(" - {0} {1} in der Zwischenablage", ClipboardItems.Count, If(ClipboardItems.Count = 1, "Eintrag", "Einträge"))
            End If

            Return lstr
        End Get
    End Property

#End Region ' Properties

#Region "Kommandos"

    ''' <summary>
    ''' Parks the current grid selection in the clipboard list and resets the search so the user can
    ''' look for further rows; with nothing selected, it only shows a hint. Any exception is shown
    ''' through DialogService instead of propagating into the command.
    ''' </summary>
    Private Sub Cmd_Zwischenablage(ByVal pObj As Object)
        Try

            If FindListVM.SelectedItems.Count = 0 Then
                System.Windows.MessageBox.Show("Bitte wählen Sie einen Eintrag aus.", "Auswahl...", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Asterisk)
            Else
                ClipboardItems.AddRange(FindListVM.SelectedItems)
                ' With search-as-you-type on, the flag is dropped while the term is cleared and
                ' restored afterwards; with it off, the empty term is applied explicitly through
                ' ApplySearchTerm.
                If FindListVM.SearchAsYouType Then
                    FindListVM.SearchAsYouType = False
                    FindListVM.SearchTerm = String.Empty
                    FindListVM.SearchAsYouType = True
                Else
                    FindListVM.SearchTerm = String.Empty
                    FindListVM.ApplySearchTerm()
                End If
                ' The single selection is cleared after parking; the parked rows stay reachable
                ' through SelectedItems.
                FindListVM.SelectedItem = Nothing
                ' The clipboard count is part of WindowTitle, so the title has to be announced
                ' again after rows are added.
                OnPropertyChanged(WindowTitlePropertyName)
            End If

        Catch ex As Exception
            ' -------------------------------------------------------------------
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

        End Try
    End Sub

#End Region ' Kommandos

#Region "Ereignishandler"

    ''' <summary>
    ''' Reacts only to a change of SelectedKatalog; the filter is ensured first, the search term is
    ''' nudged, and the title is re-announced because it shows the catalogue.
    ''' </summary>
    Private Sub Evt_ExtraSettingsVM_PropertyChanged(ByVal sender As Object, e As PropertyChangedEventArgs)
        Try

            '------------------------------------------------------------------------
            Select Case e.PropertyName
                Case NameOf(ArtikelLeistungsSucheExtraSettingsViewModel.SelectedKatalog)
                    KatalogFilterAktualisieren()
                    ' Only once the view is loaded is a Nothing search term replaced by an empty
                    ' string; a term that is already set, even an empty one, is left untouched.
                    If FindListVM.IsViewLoaded Then
                        If IsNothing(FindListVM.SearchTerm) Then
                            FindListVM.SearchTerm = String.Empty
                        End If
                    End If
                    Me.OnPropertyChanged(WindowTitlePropertyName)
            End Select
            '------------------------------------------------------------------------

        Catch ex As Exception
            ' -------------------------------------------------------------------
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

        End Try
    End Sub

    ''' <summary>
    ''' Re-raises FindListVM's title change under this object's name so bindings to the composed
    ''' WindowTitle, with its catalogue and clipboard parts, update too.
    ''' </summary>
    Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)

        Select Case e.PropertyName
            Case WindowTitlePropertyName
                Me.OnPropertyChanged(WindowTitlePropertyName)
        End Select

    End Sub

    ''' <summary>
    ''' The same CancelEventArgs instance is passed on, so a Cancel set by a subscriber here is
    ''' visible to FindListVM after the call returns.
    ''' </summary>
    Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As CancelEventArgs)
        RaiseEvent SelectionRequested(Me, e)
    End Sub

#End Region ' Ereignishandler

#Region "Methoden"

    ''' <summary>
    ''' Keeps rows whose kind is switched on. The composite is created once with two descriptors
    ''' joined by OR, and both expressions are reassigned on every call. With ArtikelSuche True and
    ''' LeistungsSuche False, a row holding an Artikel passes descriptor 0, while a row holding only
    ''' a Leistung fails both and is hidden.
    ''' </summary>
    Private Sub ArtikelLeistungFilterAktualisieren()

        If IsNothing(_ArtikelLeistungFilter) Then
            _ArtikelLeistungFilter = New CompositeFilterDescriptor()
            With _ArtikelLeistungFilter
                .LogicalOperator = FilterCompositionLogicalOperator.Or
                .FilterDescriptors.Add(New FilterDescriptor(Of ArtikelLeistung))
                .FilterDescriptors.Add(New FilterDescriptor(Of ArtikelLeistung))
            End With
        End If
        ' The lambdas read ArtikelSuche and LeistungsSuche at evaluation time, not at assignment
        ' time.
        DirectCast(_ArtikelLeistungFilter.FilterDescriptors(0), FilterDescriptor(Of ArtikelLeistung)).FilteringExpression = Function(al) ArtikelSuche And Not IsNothing(al.Artikel)
        DirectCast(_ArtikelLeistungFilter.FilterDescriptors(1), FilterDescriptor(Of ArtikelLeistung)).FilteringExpression = Function(al) LeistungsSuche And Not IsNothing(al.Leistung)

        ' Skipped while the find list has no collection view yet; otherwise the Contains check
        ' adds the composite only once, and the first row still visible becomes the selection
        ' (Nothing if none is left).
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_ArtikelLeistungFilter) Then
                FindListVM.ItemsQCV.FilterDescriptors.Add(_ArtikelLeistungFilter)
            End If
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault()
        End If

    End Sub

    ''' <summary>
    ''' Delegates entirely to FindListVM; the master list and the clipboard rows are not touched.
    ''' </summary>
    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
        FindListVM.ClearItems()
    End Sub

    ''' <summary>
    ''' Restricts rows to those whose Nr starts with the selected catalogue, ignoring case under the
    ''' invariant culture; an empty or Nothing catalogue lets every row through. For example,
    ''' catalogue "AB" keeps Nr "ab123" but drops "xAB1". After the first call, later calls only
    ''' ensure the descriptor is attached and reselect the first visible row.
    ''' </summary>
    Private Sub KatalogFilterAktualisieren()

        If IsNothing(_KatalogFilter) Then
            _KatalogFilter = New FilterDescriptor(Of ArtikelLeistung)()
            _KatalogFilter.FilteringExpression = Function(al As ArtikelLeistung) _
                String.IsNullOrEmpty(ExtraSettingsVM.SelectedKatalog) OrElse
                al.Nr.StartsWith(ExtraSettingsVM.SelectedKatalog, StringComparison.InvariantCultureIgnoreCase)
        End If

        ' Same attach-once and reselect rule as the kind filter; nothing happens before FindListVM
        ' has a collection view.
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_KatalogFilter) Then
                FindListVM.ItemsQCV.FilterDescriptors.Add(_KatalogFilter)
            End If
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault()
        End If

    End Sub

    Private Sub LoadArtikelAsync(pCancellationToken As System.Threading.CancellationToken)

        ' Alle Artikel laden
        FindListVM.Items = New List(Of ArtikelLeistung) From {New ArtikelLeistung(New Artikel() With {.Kurztext = "Lade Daten..."})}
        ' Before this, a single placeholder row "Lade Daten..." replaces Items. The dispatcher is
        ' captured here, on the calling thread, because the continuation runs on a pool thread and
        ' must marshal list changes back to it.
        Dim strErrMessage As String = ""
        Dim CurrentDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        ' GetList runs on a background task with the shared cancellation token; the continuation
        ' runs whether the task succeeded, faulted or was cancelled.
        Task.Factory.StartNew(Of List(Of Artikel))(Function() New ArtikelRepository(DA).GetList(strErrMessage, pCancellationToken)).ContinueWith(
            Sub(t As Task(Of List(Of Artikel)))
                Try
                    If t.IsFaulted Then
                        ' A fault holding exactly one inner exception is rethrown unwrapped, so a
                        ' cancellation surfaces as OperationCanceledException below and other
                        ' errors are logged with their own message rather than the aggregate.
                        If Not IsNothing(t.Exception.InnerException) And (t.Exception.InnerExceptions.Count = 1) Then
                            Throw t.Exception.InnerException
                        Else
                            Throw t.Exception
                        End If
                    Else
                        ' strErrMessage is read only after GetList has finished, and a non-empty
                        ' text is logged as an error while the returned list is still used.
                        If Not String.IsNullOrEmpty(strErrMessage) Then
                            Logger.WriteEntry("Fehler beim Laden der Artikel" & vbCrLf & vbCrLf & strErrMessage, System.Diagnostics.TraceEventType.Error, "")
                        End If

                        CurrentDispatcher.BeginInvoke(
                            Sub()
                                ' Checked again on the UI thread so two overlapping article loads
                                ' cannot append the articles twice.
                                If IsNothing(Me.ArtikelLeistungen.Find(Function(al As ArtikelLeistung) Not (IsNothing(al.Artikel)))) Then
                                    ' Each article is wrapped in its own ArtikelLeistung row and
                                    ' appended after any service rows already present.
                                    Me.ArtikelLeistungen.AddRange(t.Result.Select(Function(a) New ArtikelLeistung(a)))
                                    ' The whole master list is handed over again, replacing the
                                    ' placeholder and keeping previously loaded services visible;
                                    ' the filters are then re-applied to the new view.
                                    FindListVM.Items = Me.ArtikelLeistungen
                                    '' Neuen Filter setzen
                                    ArtikelLeistungFilterAktualisieren()
                                    KatalogFilterAktualisieren()
                                End If
                            End Sub)
                    End If

                Catch exC As OperationCanceledException 'normaler Abbruch durch Benutzer
                    ' A user cancellation is logged as information only, and the row list is left
                    ' as it was, which is the placeholder if nothing had been loaded before.
                    Logger.WriteEntry("Laden der Artikel abgebrochen", System.Diagnostics.TraceEventType.Information, "")
                    GC.Collect()
                Catch exOth As Exception
                    ' Any other failure is only logged; the user sees no dialog, and Items keeps
                    ' the placeholder row.
                    Logger.WriteEntry("Fehler beim Laden der Artikel" & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(exOth, False), System.Diagnostics.TraceEventType.Error, "")
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' Cancels the shared token source, affecting whichever loads are running.
    ''' </summary>
    Public Sub CancelLoadItems()

        Me._CTS.Cancel()

    End Sub

    ''' <summary>
    ''' Articles are set before services; each setter may start its own background load, so both
    ''' loads can run at once and append to the shared list in whatever order they finish on the UI
    ''' thread. The extra settings load their items after both flags are set.
    ''' </summary>
    Public Sub LoadItems(ByVal pbolArtikelSuche As Boolean, ByVal pbolLeistungsSuche As Boolean)

        Me.ArtikelSuche = pbolArtikelSuche
        Me.LeistungsSuche = pbolLeistungsSuche
        Me.ExtraSettingsVM.LoadItems()

    End Sub

    ''' <summary>
    ''' Same flow as LoadArtikelAsync but for services; the placeholder row replaces Items even when
    ''' article rows are already displayed, until this load's continuation reassigns the full master
    ''' list.
    ''' </summary>
    Private Sub LoadLeistungenAsync(pCancellationToken As System.Threading.CancellationToken)

        ' Alle Leistungen laden
        FindListVM.Items = New List(Of ArtikelLeistung) From {New ArtikelLeistung(New Leistung() With {.Kurztext = "Lade Daten..."})}
        ' The dispatcher is captured on the calling thread so the list changes in the continuation
        ' run on that thread.
        Dim strErrMessage As String = ""
        Dim CurrentDispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher
        Task.Factory.StartNew(Of List(Of Leistung))(Function() New LeistungRepository(DA).GetList(strErrMessage, pCancellationToken)).ContinueWith(
            Sub(t As Task(Of List(Of Leistung)))
                Try
                    If t.IsFaulted Then
                        ' A single inner exception is unwrapped so cancellation is recognised by
                        ' the typed Catch below.
                        If Not IsNothing(t.Exception.InnerException) And (t.Exception.InnerExceptions.Count = 1) Then
                            Throw t.Exception.InnerException
                        Else
                            Throw t.Exception
                        End If
                    Else
                        ' A non-empty error text is logged, but any services returned are still
                        ' added.
                        If Not String.IsNullOrEmpty(strErrMessage) Then
                            Logger.WriteEntry("Fehler beim Laden der Leistungen" & vbCrLf & vbCrLf & strErrMessage, System.Diagnostics.TraceEventType.Error, "")
                        End If

                        CurrentDispatcher.BeginInvoke(
                            Sub()
                                ' Re-checked on the UI thread so a second service load that
                                ' finishes later does not add the services again.
                                If IsNothing(Me.ArtikelLeistungen.Find(Function(al As ArtikelLeistung) Not (IsNothing(al.Leistung)))) Then
                                    ' Service rows are appended after any article rows already
                                    ' present; ArtikelSuche and LeistungsSuche decide which of
                                    ' them stay visible.
                                    Me.ArtikelLeistungen.AddRange(t.Result.Select(Function(l) New ArtikelLeistung(l)))
                                    FindListVM.Items = Me.ArtikelLeistungen
                                    '' Neuen Filter setzen
                                    ArtikelLeistungFilterAktualisieren()
                                    KatalogFilterAktualisieren()
                                End If
                            End Sub)
                    End If

                Catch exC As OperationCanceledException 'normaler Abbruch durch Benutzer
                    ' Cancellation is treated as a normal outcome and logged as information.
                    Logger.WriteEntry("Laden der Leistungen abgebrochen", System.Diagnostics.TraceEventType.Information, "")
                    GC.Collect()
                Catch exOth As Exception
                    ' Errors are only logged, and the find list keeps showing the placeholder row.
                    Logger.WriteEntry("Fehler beim Laden der Leistungen" & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(exOth, False), System.Diagnostics.TraceEventType.Error, "")
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' FindListVM and the extra settings restore their own state first. Then 16 show/search flag
    ''' pairs are read under StorageKey with the same keys SaveSettings writes; a key that returns
    ''' Nothing leaves that flag at its current value.
    ''' </summary>
    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings

        ' -----------------------------------------------------------------------
        FindListVM.LoadSettings()
        ExtraSettingsVM.LoadSettings()

        Dim lobj As Object = Nothing

        ' -----------------------------------------------------------------------
        lobj = Settings.ReadSetting(StorageKey, "EAN_NummerAnzeigen", GetType(Boolean))
        ' ReadSetting is asked for Boolean, and CBool converts the returned object; this pattern
        ' repeats for every flag below.
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.EAN_NummerAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "EAN_NummerSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.EAN_NummerSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "EHPreisAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.EHPreisAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "EHPreisSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.EHPreisSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "FremdkostenAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.FremdkostenAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "FremdkostenSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.FremdkostenSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "GeändertWannAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.GeändertWannAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "GeändertWannSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.GeändertWannSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "KurztextAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.KurztextAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "KurztextSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.KurztextSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "LagerpreisAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LagerpreisAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "LagerpreisSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LagerpreisSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "LagerbestandAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LagerbestandAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "LagerbestandSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LagerbestandSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "LohnminutenAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LohnminutenAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "LohnminutenSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.LohnminutenSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "MatchCodeAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MatchCodeAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "MatchCodeSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MatchCodeSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "MatKostenAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MatKostenAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "MatKostenSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MatKostenSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "MengeneinheitAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MengeneinheitAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "MengeneinheitSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.MengeneinheitSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "NettoEKAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.NettoEKAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "NettoEKSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.NettoEKSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "FestpreisAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.FestpreisAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "FestpreisSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.FestpreisSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "NrAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.NrAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "NrSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.NrSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "StreckenpreisAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.StreckenpreisAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "StreckenpreisSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.StreckenpreisSuchen = CBool(lobj)

        lobj = Settings.ReadSetting(StorageKey, "WarengruppeAnzeigen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.WarengruppeAnzeigen = CBool(lobj)
        lobj = Settings.ReadSetting(StorageKey, "WarengruppeSuchen", GetType(Boolean))
        If Not IsNothing(lobj) Then Me.ArtikelLeistungFieldInfos.WarengruppeSuchen = CBool(lobj)

    End Sub

    ''' <summary>
    ''' Writes the find list, extra settings and all 16 show/search flag pairs inside one
    ''' transaction scope, using the same keys LoadSettings reads.
    ''' </summary>
    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings

        Using lTransactionScope As Transactions.ITransactionScope = Transactions.TransactionScopeFactory.CreateScope()

            ' -------------------------------------------------------------------
            FindListVM.SaveSettings()
            ' The extra settings are saved inside the same scope as the flags, so they are part of
            ' the same transaction.
            ExtraSettingsVM.SaveSettings()

            ' -------------------------------------------------------------------
            Settings.WriteSetting(StorageKey, "EAN_NummerAnzeigen", Me.ArtikelLeistungFieldInfos.EAN_NummerAnzeigen)
            Settings.WriteSetting(StorageKey, "EAN_NummerSuchen", Me.ArtikelLeistungFieldInfos.EAN_NummerSuchen)

            Settings.WriteSetting(StorageKey, "EHPreisAnzeigen", Me.ArtikelLeistungFieldInfos.EHPreisAnzeigen)
            Settings.WriteSetting(StorageKey, "EHPreisSuchen", Me.ArtikelLeistungFieldInfos.EHPreisSuchen)

            Settings.WriteSetting(StorageKey, "FremdkostenAnzeigen", Me.ArtikelLeistungFieldInfos.FremdkostenAnzeigen)
            Settings.WriteSetting(StorageKey, "FremdkostenSuchen", Me.ArtikelLeistungFieldInfos.FremdkostenSuchen)

            Settings.WriteSetting(StorageKey, "GeändertWannAnzeigen", Me.ArtikelLeistungFieldInfos.GeändertWannAnzeigen)
            Settings.WriteSetting(StorageKey, "GeändertWannSuchen", Me.ArtikelLeistungFieldInfos.GeändertWannSuchen)

            Settings.WriteSetting(StorageKey, "KurztextAnzeigen", Me.ArtikelLeistungFieldInfos.KurztextAnzeigen)
            Settings.WriteSetting(StorageKey, "KurztextSuchen", Me.ArtikelLeistungFieldInfos.KurztextSuchen)

            Settings.WriteSetting(StorageKey, "LagerpreisAnzeigen", Me.ArtikelLeistungFieldInfos.LagerpreisAnzeigen)
            Settings.WriteSetting(StorageKey, "LagerpreisSuchen", Me.ArtikelLeistungFieldInfos.LagerpreisSuchen)

            Settings.WriteSetting(StorageKey, "LagerbestandAnzeigen", Me.ArtikelLeistungFieldInfos.LagerbestandAnzeigen)
            Settings.WriteSetting(StorageKey, "LagerbestandSuchen", Me.ArtikelLeistungFieldInfos.LagerbestandSuchen)

            Settings.WriteSetting(StorageKey, "LohnminutenAnzeigen", Me.ArtikelLeistungFieldInfos.LohnminutenAnzeigen)
            Settings.WriteSetting(StorageKey, "LohnminutenSuchen", Me.ArtikelLeistungFieldInfos.LohnminutenSuchen)

            Settings.WriteSetting(StorageKey, "MatchCodeAnzeigen", Me.ArtikelLeistungFieldInfos.MatchCodeAnzeigen)
            Settings.WriteSetting(StorageKey, "MatchCodeSuchen", Me.ArtikelLeistungFieldInfos.MatchCodeSuchen)

            Settings.WriteSetting(StorageKey, "MatKostenAnzeigen", Me.ArtikelLeistungFieldInfos.MatKostenAnzeigen)
            Settings.WriteSetting(StorageKey, "MatKostenSuchen", Me.ArtikelLeistungFieldInfos.MatKostenSuchen)

            Settings.WriteSetting(StorageKey, "MengeneinheitAnzeigen", Me.ArtikelLeistungFieldInfos.MengeneinheitAnzeigen)
            Settings.WriteSetting(StorageKey, "MengeneinheitSuchen", Me.ArtikelLeistungFieldInfos.MengeneinheitSuchen)

            Settings.WriteSetting(StorageKey, "NettoEKAnzeigen", Me.ArtikelLeistungFieldInfos.NettoEKAnzeigen)
            Settings.WriteSetting(StorageKey, "NettoEKSuchen", Me.ArtikelLeistungFieldInfos.NettoEKSuchen)

            Settings.WriteSetting(StorageKey, "FestpreisAnzeigen", Me.ArtikelLeistungFieldInfos.FestpreisAnzeigen)
            Settings.WriteSetting(StorageKey, "FestpreisSuchen", Me.ArtikelLeistungFieldInfos.FestpreisSuchen)

            Settings.WriteSetting(StorageKey, "NrAnzeigen", Me.ArtikelLeistungFieldInfos.NrAnzeigen)
            Settings.WriteSetting(StorageKey, "NrSuchen", Me.ArtikelLeistungFieldInfos.NrSuchen)

            Settings.WriteSetting(StorageKey, "StreckenpreisAnzeigen", Me.ArtikelLeistungFieldInfos.StreckenpreisAnzeigen)
            Settings.WriteSetting(StorageKey, "StreckenpreisSuchen", Me.ArtikelLeistungFieldInfos.StreckenpreisSuchen)

            Settings.WriteSetting(StorageKey, "WarengruppeAnzeigen", Me.ArtikelLeistungFieldInfos.WarengruppeAnzeigen)
            ' Complete is reached only when every write before it returned without an exception;
            ' an exception leaves the Using block without completing the scope.
            Settings.WriteSetting(StorageKey, "WarengruppeSuchen", Me.ArtikelLeistungFieldInfos.WarengruppeSuchen)

            ' -------------------------------------------------------------------
            lTransactionScope.Complete()

        End Using

    End Sub

#End Region ' Methoden

End Class
End Namespace
