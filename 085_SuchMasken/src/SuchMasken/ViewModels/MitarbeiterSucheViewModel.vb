' Runs a search list of Mitarbeiter records by wrapping a lazily created
' FindListUserControlViewModel. It loads the records on a background task and hands them back to
' the dispatcher thread. On top of the list it adds three things: a clipboard of collected entries
' that is merged into SelectedItems and the window title, a filter on GetIstAusgetreten, and a
' switch between line breaks and ChrW(160) in NotizenAdresse. Property changes and
' SelectionRequested from the inner view models pass through handlers here before reaching this
' object's bindings. All settings are read and written under one StorageKey shared with the inner
' view models.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.Transactions
Imports SuchMasken.Classes
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data

Namespace SuchMasken.ViewModels

Public Class MitarbeiterSucheViewModel
    Inherits PropertyChangedBase
    Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel

    ''' <summary>
    ''' Entries gathered by Cmd_Zwischenablage. Nothing in this class removes them, so they stay
    ''' across searches and are placed ahead of the current selection in SelectedItems.
    ''' </summary>
    Private _ClipboardItems As New List(Of Object)
    Private _DA As DataAccess
    Private _ExtraButtonsVM As MitarbeiterSucheExtraButtonsViewModel
    Private _FindListVM As Common.VB.UserControls.FindListUserControl.FindListUserControlViewModel
    Private _MitarbeiterFieldInfos As MitarbeiterFieldInfos
    Private _Settings As Common.VB.Interfaces.ISettings
    Private _StorageKey As String

    ''' <summary>
    ''' Created once and then reused, so the Contains check in
    ''' AusgetreteneMitarbeiterFilterAktualisieren finds the same instance on later calls. Its
    ''' lambda reads ExtraSettingsVM each time it is evaluated, not a copied value.
    ''' </summary>
    Private _AusgetreteneMitarbeiterFilter As FilterDescriptor(Of Mitarbeiter)

    ''' <summary>
    ''' Nothing is loaded or created here; FindListVM and its handlers come into being on first
    ''' access. Storage key example: "Main" becomes "Main_MitarbeiterSuche", while Nothing or ""
    ''' becomes String.Empty.
    ''' </summary>
    Public Sub New(pDA As DataAccess, pSettings As Common.VB.Interfaces.ISettings, pstrStorageKey As String)
        _DA = pDA
        _Settings = pSettings
        _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey), String.Empty, pstrStorageKey & "_MitarbeiterSuche")
    End Sub

#Region "Properties"

    Public ReadOnly Property DA As DataAccess
        Get
            Return _DA
        End Get
    End Property

    ''' <summary>
    ''' Guard that recreates the list if the field was ever set to Nothing, so callers never get
    ''' Nothing back.
    ''' </summary>
    Private ReadOnly Property ClipboardItems As List(Of Object)
        Get
            If IsNothing(_ClipboardItems) Then _ClipboardItems = New List(Of Object)
            Return _ClipboardItems
        End Get
    End Property

    ''' <summary>
    ''' Created on first access, with the clipboard command bound to Cmd_Zwischenablage.
    ''' </summary>
    Public ReadOnly Property ExtraButtonsVM As MitarbeiterSucheExtraButtonsViewModel
        Get
            If IsNothing(_ExtraButtonsVM) Then
                _ExtraButtonsVM = New MitarbeiterSucheExtraButtonsViewModel With {
                    .ZwischenablageCommand = New DelegateCommand(AddressOf Cmd_Zwischenablage)
                }
            End If
            Return _ExtraButtonsVM
        End Get
    End Property

    ''' <summary>
    ''' Has no field of its own: it casts the inner view model's ExtraSettingsVM, so reading it
    ''' forces FindListVM to be created. If another type were ever assigned there, DirectCast would
    ''' throw.
    ''' </summary>
    Public ReadOnly Property ExtraSettingsVM As MitarbeiterSucheExtraSettingsViewModel
        Get
            Return DirectCast(FindListVM.ExtraSettingsVM, MitarbeiterSucheExtraSettingsViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Handlers are attached only in the creation branch, so each one is subscribed exactly once.
    ''' The inner view model and the extra settings get the same Settings and StorageKey as this
    ''' class, which puts their stored values under the same key.
    ''' </summary>
    Public ReadOnly Property FindListVM As Common.VB.UserControls.FindListUserControl.FindListUserControlViewModel
        Get
            If IsNothing(_FindListVM) Then
                Dim EVM As New MitarbeiterSucheExtraSettingsViewModel(Settings, StorageKey)
                _FindListVM = New Common.VB.UserControls.FindListUserControl.FindListUserControlViewModel(Settings, StorageKey) With {
                    .FieldInfos = MitarbeiterFieldInfos.FieldInfos,
                    .SearchAsYouType = True,
                    .ExtraSettingsVM = EVM
                }
                AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
                AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested

                ' Needed so that toggling the multi-line note option or the Ausgetretene option in
                ' the extra settings reaches this view model.
                AddHandler EVM.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
            End If
            Return _FindListVM
        End Get
    End Property

    Public ReadOnly Property MitarbeiterFieldInfos As MitarbeiterFieldInfos
        Get
            If IsNothing(_MitarbeiterFieldInfos) Then _MitarbeiterFieldInfos = New MitarbeiterFieldInfos
            Return _MitarbeiterFieldInfos
        End Get
    End Property

    ''' <summary>
    ''' Builds a fresh collection on every call: clipboard entries first, then the current list
    ''' selection. For example, 2 clipboard entries plus 1 selected row give 3 items. Duplicates are
    ''' kept, and changing the returned collection does not affect either source.
    ''' </summary>
    Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.SelectedItems
        Get
            Dim tmp As New List(Of Object)
            tmp.AddRange(ClipboardItems)
            tmp.AddRange(FindListVM.SelectedItems)

            Return New System.Collections.ObjectModel.ObservableCollection(Of Object)(tmp)
        End Get
    End Property

    Public ReadOnly Property Settings As Common.VB.Interfaces.ISettings Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.Settings
        Get
            Return _Settings
        End Get
    End Property

    Public ReadOnly Property StorageKey As String Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.StorageKey
        Get
            Return _StorageKey
        End Get
    End Property

    ''' <summary>
    ''' Name passed to OnPropertyChanged for WindowTitle; it must stay equal to the property's name
    ''' or bindings will not refresh.
    ''' </summary>
    Public Const WindowTitlePropertyName As String = "WindowTitle"
    ''' <summary>
    ''' Appends the clipboard count to the inner title. With a base title "X", 1 entry gives "X - 1
    ''' Eintrag in der Zwischenablage" and 3 entries give "X - 3 Einträge in der Zwischenablage". An
    ''' empty clipboard leaves "X" unchanged.
    ''' </summary>
    Public ReadOnly Property WindowTitle As String Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.WindowTitle
        Get
            Dim tmp = FindListVM.WindowTitle

            If ClipboardItems.Count > 0 Then
                tmp &= String.Format(" - {0} {1} in der Zwischenablage", ClipboardItems.Count, If(ClipboardItems.Count = 1, "Eintrag", "Einträge"))
            End If

            Return tmp
        End Get
    End Property

#End Region 'Properties

#Region "Events"

    ''' <summary>
    ''' Reacts to the extra settings. The multi-line option rewrites the notes of the loaded items,
    ''' and the Ausgetretene option re-runs the filter update and announces a WindowTitle change.
    ''' Errors are shown in a dialog rather than thrown back into the settings object that raised
    ''' the event.
    ''' </summary>
    Private Sub Evt_ExtraSettingsVM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case NameOf(ExtraSettingsVM.NotizenAdresseMehrzeilig)
                    MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenAdresseMehrzeilig), ExtraSettingsVM.NotizenAdresseMehrzeilig)

                Case NameOf(ExtraSettingsVM.AusgetreteneMitarbeiter)
                    AusgetreteneMitarbeiterFilterAktualisieren()
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Forwards only title changes, so anything bound to this class's WindowTitle refreshes when
    ''' the inner title or the clipboard count changes.
    ''' </summary>
    Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case NameOf(FindListVM.WindowTitle)
                    OnPropertyChanged(WindowTitlePropertyName)
            End Select

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Public Event SelectionRequested As EventHandler(Of System.ComponentModel.CancelEventArgs) Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.SelectionRequested
    ''' <summary>
    ''' Passes on the same CancelEventArgs instance, so a Cancel set by a subscriber here is visible
    ''' to the inner view model once RaiseEvent returns.
    ''' </summary>
    Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As System.ComponentModel.CancelEventArgs)
        RaiseEvent SelectionRequested(Me, e)
    End Sub

#End Region 'Events

#Region "Functions"

    ''' <summary>
    ''' Adds the filter to the list's collection view. The lambda keeps a record when
    ''' AusgetreteneMitarbeiter is True or when GetIstAusgetreten(Date.Today) is False. For example,
    ''' with the option off, a record for which it returns True is hidden.
    ''' </summary>
    Private Sub AusgetreteneMitarbeiterFilterAktualisieren()
        If IsNothing(_AusgetreteneMitarbeiterFilter) Then
            _AusgetreteneMitarbeiterFilter = New FilterDescriptor(Of Mitarbeiter)
            _AusgetreteneMitarbeiterFilter.FilteringExpression = Function(m) (ExtraSettingsVM.AusgetreteneMitarbeiter OrElse Not m.GetIstAusgetreten(Date.Today))
        End If

        ' While ItemsQCV is Nothing, nothing is added. The load continuation therefore calls this
        ' again after Items has been set.
        If Not IsNothing(FindListVM.ItemsQCV) Then
            ' Prevents adding the same descriptor twice when this runs after every load and every
            ' toggle.
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_AusgetreteneMitarbeiterFilter) Then
                FindListVM.ItemsQCV.FilterDescriptors.Add(_AusgetreteneMitarbeiterFilter)
            End If

            ' Moves the selection to the first visible record, or to Nothing when the filtered
            ' list is empty.
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
        End If
    End Sub

    Public Sub ClearItems() Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.ClearItems
        FindListVM.ClearItems()
    End Sub

    ''' <summary>
    ''' Returns at once; the records arrive later through the dispatcher. It must be called on the
    ''' UI thread, because that thread's dispatcher is captured.
    ''' </summary>
    Public Sub LoadItems()
        LoadItemsAsync()
    End Sub

    Private Sub LoadItemsAsync()
        ' A placeholder record whose Name1 shows the loading text. It sits in Items as a real
        ' Mitarbeiter until the continuation replaces it.
        FindListVM.Items = New List(Of Mitarbeiter) From {
            New Mitarbeiter() With {.Name1 = "Lade Daten..."}
        }

        ' Captured by the task lambda and filled ByRef inside MitarbeiterLaden. The continuation
        ' reads it only after the task has finished.
        Dim strErrMsg = ""
        ' CurrentDispatcher belongs to the calling thread. This is why the call has to come from
        ' the UI thread for the later BeginInvoke to update the list there.
        Dim dispatcher = System.Windows.Threading.Dispatcher.CurrentDispatcher

        ' The continuation runs whatever the task's outcome, so both faults and reported errors
        ' pass through the Try below.
        System.Threading.Tasks.Task.Factory.StartNew(
            Function() MitarbeiterLaden(strErrMsg)
        ).ContinueWith(
            Sub(t)
                Try
                    If t.IsFaulted Then
                        ' Rethrows the task's exception so the Catch below logs it and t.Result is
                        ' never read.
                        Throw t.Exception
                    End If

                    ' A reported error is only logged; the returned list, possibly empty, is still
                    ' shown.
                    If Not String.IsNullOrEmpty(strErrMsg) Then
                        Logger.WriteEntry("Fehler beim Laden der Mitarbeiter" & vbNewLine & vbNewLine & strErrMsg, System.Diagnostics.TraceEventType.Error)
                    End If

                    ' Items must be set on the dispatcher thread. The note rewrite and the filter
                    ' run after the assignment so they act on the loaded records, not on the
                    ' placeholder.
                    dispatcher.BeginInvoke(
                        Sub()
                            FindListVM.Items = t.Result

                            MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenAdresseMehrzeilig), ExtraSettingsVM.NotizenAdresseMehrzeilig)

                            AusgetreteneMitarbeiterFilterAktualisieren()
                        End Sub
                    )
                Catch ex As Exception
                    ' Catches only errors raised before BeginInvoke queues its work. Exceptions
                    ' inside the queued delegate happen later on the dispatcher and are not caught
                    ' here.
                    Logger.WriteEntry("Fehler beim Laden der Mitarbeiter" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error)
                End Try
            End Sub
        )
    End Sub

    ''' <summary>
    ''' Copies the current selection to the clipboard, clears the search and the selection, and
    ''' refreshes the title. With no selection it shows an information box and changes nothing.
    ''' </summary>
    Private Sub Cmd_Zwischenablage(pObj As Object)
        Try
            If FindListVM.SelectedItems.Count = 0 Then
                MessageBox.Show("Bitte wählen Sie einen Eintrag aus.", "Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Adds references with no duplicate check, so adding the same record twice counts it
            ' twice in WindowTitle and SelectedItems.
            ClipboardItems.AddRange(FindListVM.SelectedItems)

            ' Both branches end with an empty SearchTerm and SearchAsYouType at its previous
            ' value. The live-search branch switches the flag off around the assignment; the other
            ' branch applies the empty term with ApplySearchTerm.
            If FindListVM.SearchAsYouType Then
                FindListVM.SearchAsYouType = False
                FindListVM.SearchTerm = String.Empty
                FindListVM.SearchAsYouType = True
            Else
                FindListVM.SearchTerm = String.Empty
                FindListVM.ApplySearchTerm()
            End If

            ' Without clearing the selection, the records just copied would appear twice in
            ' SelectedItems: once from the clipboard and once from the selection.
            FindListVM.SelectedItem = Nothing

            OnPropertyChanged(WindowTitlePropertyName)

        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the inner list's settings first, then the extra settings, then each field flag. A
    ''' Nothing result means no stored value, and the current MitarbeiterFieldInfos value is kept.
    ''' The keys come from NameOf and must match those in SaveSettings.
    ''' </summary>
    Public Sub LoadSettings() Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.LoadSettings
        FindListVM.LoadSettings()
        ExtraSettingsVM.LoadSettings()

        Dim obj As Object = Nothing

        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NummerAnzeigen), GetType(Boolean))
        ' obj is typed Object, so this assignment depends on late-bound conversion to Boolean; the
        ' same holds for every flag below.
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NummerAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NummerSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NummerSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name1Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name1Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name1Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name1Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name2Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name2Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name2Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name2Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name3Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name3Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name3Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name3Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name4Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name4Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name4Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Name4Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NKZAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NKZAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NKZSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NKZSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NotizenAdresseAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NotizenAdresseAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NotizenAdresseSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.NotizenAdresseSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.OrtAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.OrtAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.OrtSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.OrtSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PLZ1Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.PLZ1Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PLZ1Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.PLZ1Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PostfachAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.PostfachAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PostfachSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.PostfachSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.StraßeAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.StraßeAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.StraßeSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.StraßeSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon1Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Telefon1Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon1Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Telefon1Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon2Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Telefon2Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon2Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Telefon2Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil1Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Mobil1Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil1Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Mobil1Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil2Anzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Mobil2Anzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil2Suchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.Mobil2Suchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumEintrittAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.DatumEintrittAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumEintrittSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.DatumEintrittSuchen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumAustrittAnzeigen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.DatumAustrittAnzeigen = obj
        obj = Settings.ReadSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumAustrittSuchen), GetType(Boolean))
        If Not IsNothing(obj) Then MitarbeiterFieldInfos.DatumAustrittSuchen = obj
    End Sub

    ''' <summary>
    ''' Swaps one separator for the other in each record's NotizenAdresse. With pbolMehrzeilig True,
    ''' "A" &amp; ChrW(160) &amp; "B" becomes "A" &amp; vbCr &amp; "B"; with False, the reverse
    ''' happens. Only vbCr is exchanged, so a vbLf after it is left in place.
    ''' </summary>
    Private Sub MehrzeiligkeitAktualisieren(pstrPropertyName As String, pbolMehrzeilig As Boolean)
        Dim strLeer = If(pbolMehrzeilig, ChrW(160), vbCr)
        Dim strNeuerZeilenumbruchZeichen = If(pbolMehrzeilig, vbCr, ChrW(160))

        If Not IsNothing(FindListVM.Items) Then
            ' OfType skips entries that are not Mitarbeiter. ToList takes a snapshot to loop over,
            ' while the objects themselves are changed in place.
            Dim tmpItems = FindListVM.Items.OfType(Of Mitarbeiter).ToList

            For Each tmpMitarbeiter In tmpItems
                ' Only the NotizenAdresseMehrzeilig name changes anything; any other name leaves
                ' the records as they are but still refreshes the view.
                Select Case pstrPropertyName
                    Case NameOf(ExtraSettingsVM.NotizenAdresseMehrzeilig)
                        tmpMitarbeiter.NotizenAdresse = tmpMitarbeiter.NotizenAdresse.Replace(strLeer, strNeuerZeilenumbruchZeichen)

                End Select
            Next

            ' The records were changed in place rather than replaced, so the view is refreshed to
            ' show the new text.
            FindListVM.ItemsQCV.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the background task and does not pass exceptions to the caller. A failure is turned
    ''' into error text in the ByRef argument plus an empty list. The repository may also write an
    ''' error there while still returning a list.
    ''' </summary>
    Private Function MitarbeiterLaden(ByRef prefstrErrMsg As String) As List(Of Mitarbeiter)
        prefstrErrMsg = ""
        Try
            Dim rep As New MitarbeiterRepository(DA)
            Return rep.GetList(prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            Return New List(Of Mitarbeiter)
        End Try
    End Function

    ''' <summary>
    ''' All writes share one scope, and ts.Complete is reached only when every write has succeeded.
    ''' An exception skips it before Using disposes the scope.
    ''' </summary>
    Public Sub SaveSettings() Implements Common.VB.UserControls.FindListUserControl.IFindListViewModel.SaveSettings
        Using ts = TransactionScopeFactory.CreateScope
            FindListVM.SaveSettings()
            ExtraSettingsVM.SaveSettings()

            ' Keys and order mirror LoadSettings; a flag added there must also be added here, or
            ' it will never be stored.
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NummerAnzeigen), MitarbeiterFieldInfos.NummerAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NummerSuchen), MitarbeiterFieldInfos.NummerSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name1Anzeigen), MitarbeiterFieldInfos.Name1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name1Suchen), MitarbeiterFieldInfos.Name1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name2Anzeigen), MitarbeiterFieldInfos.Name2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name2Suchen), MitarbeiterFieldInfos.Name2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name3Anzeigen), MitarbeiterFieldInfos.Name3Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name3Suchen), MitarbeiterFieldInfos.Name3Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name4Anzeigen), MitarbeiterFieldInfos.Name4Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Name4Suchen), MitarbeiterFieldInfos.Name4Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NKZAnzeigen), MitarbeiterFieldInfos.NKZAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NKZSuchen), MitarbeiterFieldInfos.NKZSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NotizenAdresseAnzeigen), MitarbeiterFieldInfos.NotizenAdresseAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.NotizenAdresseSuchen), MitarbeiterFieldInfos.NotizenAdresseSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.OrtAnzeigen), MitarbeiterFieldInfos.OrtAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.OrtSuchen), MitarbeiterFieldInfos.OrtSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PLZ1Anzeigen), MitarbeiterFieldInfos.PLZ1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PLZ1Suchen), MitarbeiterFieldInfos.PLZ1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PostfachAnzeigen), MitarbeiterFieldInfos.PostfachAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.PostfachSuchen), MitarbeiterFieldInfos.PostfachSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.StraßeAnzeigen), MitarbeiterFieldInfos.StraßeAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.StraßeSuchen), MitarbeiterFieldInfos.StraßeSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon1Anzeigen), MitarbeiterFieldInfos.Telefon1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon1Suchen), MitarbeiterFieldInfos.Telefon1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon2Anzeigen), MitarbeiterFieldInfos.Telefon2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Telefon2Suchen), MitarbeiterFieldInfos.Telefon2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil1Anzeigen), MitarbeiterFieldInfos.Mobil1Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil1Suchen), MitarbeiterFieldInfos.Mobil1Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil2Anzeigen), MitarbeiterFieldInfos.Mobil2Anzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.Mobil2Suchen), MitarbeiterFieldInfos.Mobil2Suchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumEintrittAnzeigen), MitarbeiterFieldInfos.DatumEintrittAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumEintrittSuchen), MitarbeiterFieldInfos.DatumEintrittSuchen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumAustrittAnzeigen), MitarbeiterFieldInfos.DatumAustrittAnzeigen)
            Settings.WriteSetting(StorageKey, NameOf(MitarbeiterFieldInfos.DatumAustrittSuchen), MitarbeiterFieldInfos.DatumAustrittSuchen)

            ts.Complete()
        End Using
    End Sub


#End Region 'Functions

End Class

End Namespace
