' Provides the search view model for contact persons (Ansprechpartner) and wraps a generic
' FindListUserControlViewModel, which it creates lazily together with an
' AnsprechpartnerSucheExtraSettingsViewModel. Loading reads one repository per configured database
' name, merges the results, and hands them to SetLoadedItems on the UI thread, either
' synchronously or through a background task. SetLoadedItems then applies the current-customer
' filter and converts line breaks in the notes. Changes in the extra settings (AktKunde,
' NotizenMehrzeilig) and in KundenNr flow back into that filter and conversion through event
' handlers. Column visibility and search flags are saved and restored under StorageKey by
' LoadSettings and SaveSettings, which use matching key names.
Imports System.ComponentModel
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports DBAccess = Common.VB.Classes.DataAccess
Imports SuchMasken.Classes

Namespace SuchMasken.ViewModels
''' <summary>
''' Also implements IFindListViewModel, so a host can drive it through the same interface as the
''' other search masks: loading and saving settings, clearing items, and reacting to
''' SelectionRequested.
''' </summary>
Public Class AnsprechpartnerSucheViewModel
    Inherits PropertyChangedBase
    Implements IFindListViewModel

    Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

    ''' <summary>
    ''' Created once on first use by AktKundeFilterAktualisieren and then reused, so that the view's
    ''' FilterDescriptors collection never holds more than one copy of it.
    ''' </summary>
    Private _AktKundeFilter As Telerik.Windows.Data.FilterDescriptor(Of Ansprechpartner)
    Private _AnsprechpartnerFieldInfos As AnsprechpartnerFieldInfos
    Private _DA As DBAccess
    ''' <summary>
    ''' Filled only by the constructor from the ';'-separated database list; each entry selects one
    ''' address group when loading.
    ''' </summary>
    Private _DBNames() As String
    Private _FindListVM As FindListUserControlViewModel
    ''' <summary>
    ''' Starts as "" rather than Nothing, and the setter keeps it non-null, so the filter predicate
    ''' always compares against a string.
    ''' </summary>
    Private _KundenNr As String = ""
    Private _OptionsAreaExpanded As Boolean = True
    Private _Settings As ISettings
    Private _StorageKey As String

#Region "Properties"

    ''' <summary>
    ''' The getter creates a default instance on first read, so LoadSettings and SaveSettings can
    ''' use it without a prior assignment. The setter pushes the new field list into FindListVM,
    ''' creating FindListVM if it does not exist yet.
    ''' </summary>
    Public Property AnsprechpartnerFieldInfos() As AnsprechpartnerFieldInfos
        Get
            If IsNothing(_AnsprechpartnerFieldInfos) Then _AnsprechpartnerFieldInfos = New AnsprechpartnerFieldInfos
            Return _AnsprechpartnerFieldInfos
        End Get
        Set(value As AnsprechpartnerFieldInfos)
            _AnsprechpartnerFieldInfos = value
            FindListVM.FieldInfos = _AnsprechpartnerFieldInfos.FieldInfos
        End Set
    End Property

    Public ReadOnly Property DA() As DBAccess
        Get
            Return _DA
        End Get
    End Property

    Public ReadOnly Property DBNames() As String()
        Get
            Return _DBNames
        End Get
    End Property

    Public ReadOnly Property ExtraSettingsVM() As AnsprechpartnerSucheExtraSettingsViewModel
        Get
            Return DirectCast(FindListVM.ExtraSettingsVM, AnsprechpartnerSucheExtraSettingsViewModel)
        End Get
    End Property

    ''' <summary>
    ''' Built on first access with Settings and StorageKey, so the constructor must have run before
    ''' anything touches this property. The three handlers are attached only in this one creation
    ''' branch, which means each one is wired exactly once for the lifetime of this instance.
    ''' </summary>
    Public ReadOnly Property FindListVM() As FindListUserControlViewModel
        Get
            If IsNothing(_FindListVM) Then
                ' This extra-settings instance is the only object cast back by ExtraSettingsVM,
                ' and the DirectCast there depends on this type. Its PropertyChanged drives the
                ' AktKunde filter and the notes conversion.
                Dim objExtraSettingsVM As New AnsprechpartnerSucheExtraSettingsViewModel(Settings, StorageKey) With {.Height = 15}
                _FindListVM = New FindListUserControlViewModel(Settings, StorageKey) _
                    With {.FieldInfos = AnsprechpartnerFieldInfos.FieldInfos, .SearchAsYouType = True, .ExtraSettingsVM = objExtraSettingsVM}

                AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
                AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested
                AddHandler objExtraSettingsVM.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
            End If
            Return _FindListVM
        End Get
    End Property

    Public Const KundenNrPropertyName As String = "KundenNr"
    Public Property KundenNr() As String
        Get
            Return _KundenNr
        End Get
        Set(value As String)
            ' Nothing is normalised to "", so assigning Nothing when the value is already ""
            ' raises no change notification.
            value = If(value, "")

            ' The comparison is ordinal and case-sensitive, so "ar1001" after "AR1001" counts as a
            ' change and re-runs the filter, even though the filter itself ignores case.
            If Not String.Equals(value, _KundenNr) Then
                _KundenNr = value
                OnPropertyChanged(KundenNrPropertyName)

                ' The filter is refreshed only while the current-customer option is on. When the
                ' option is off, the predicate lets every row through, so a new number has no
                ' visible effect until AktKunde is switched on.
                If ExtraSettingsVM.AktKunde Then AktKundeFilterAktualisieren()
            End If
        End Set
    End Property

    ''' <summary>
    ''' A Nothing or empty database string still gives a one-element array (""), so this is False in
    ''' that case and True only when at least one ';' was given.
    ''' </summary>
    Public ReadOnly Property MehrereDatenbanken As Boolean
        Get
            Return DBNames.Count > 1
        End Get
    End Property

    ''' <summary>
    ''' Public name constants let Evt_FindListVM_PropertyChanged and other callers match
    ''' notification names without string literals.
    ''' </summary>
    Public Const OptionsAreaExpandedPropertyName As String = "OptionsAreaExpanded"
    Public Property OptionsAreaExpanded() As Boolean
        Get
            Return _OptionsAreaExpanded
        End Get
        Set(value As Boolean)
            If value = _OptionsAreaExpanded Then Return
            _OptionsAreaExpanded = value
            OnPropertyChanged(OptionsAreaExpandedPropertyName)
        End Set
    End Property

    Public ReadOnly Property SelectedItems() As Collections.ObjectModel.ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
        Get
            Return FindListVM.SelectedItems
        End Get
    End Property

    Public ReadOnly Property Settings() As ISettings Implements IFindListViewModel.Settings
        Get
            Return _Settings
        End Get
    End Property

    Public ReadOnly Property StorageKey() As String Implements IFindListViewModel.StorageKey
        Get
            Return _StorageKey
        End Get
    End Property

    Public Const WindowTitlePropertyName As String = "WindowTitle"
    Public ReadOnly Property WindowTitle() As String Implements IFindListViewModel.WindowTitle
        Get
            Return FindListVM.WindowTitle
        End Get
    End Property

#End Region ' Properties

#Region "Event Handling"

    Private Sub Evt_ExtraSettingsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                ' Toggling the option re-applies the filter. The window title is re-announced as
                ' well, because its text can depend on this setting.
                Case "AktKunde"
                    AktKundeFilterAktualisieren()
                    OnPropertyChanged(WindowTitlePropertyName)
                Case "NotizenMehrzeilig"
                    ' Converts the notes of every loaded item between multi-line and single-line
                    ' form whenever the user flips the option.
                    MehrzeiligkeitAktualisieren("NotizenMehrzeilig", ExtraSettingsVM.NotizenMehrzeilig)
            End Select
        Catch ex As Exception
            ' Any error during filtering or conversion is reported to the user in a dialog instead
            ' of escaping the PropertyChanged raise.
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try
    End Sub

    Private Sub Evt_FindListVM_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Select Case e.PropertyName
            ' Only the title change is forwarded, so bindings on this view model see the wrapped
            ' title update.
            Case WindowTitlePropertyName
                OnPropertyChanged(WindowTitlePropertyName)
        End Select
    End Sub

    Private Sub Evt_FindListVM_SelectionRequested(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The same CancelEventArgs instance is passed on with this object as sender. If a
        ' subscriber sets Cancel, the wrapped find list sees it after the raise returns.
        RaiseEvent SelectionRequested(Me, e)
    End Sub

#End Region ' Event Handling

#Region "Constructor"

    Public Sub New(ByVal pDA As DBAccess, ByVal pSettings As ISettings, ByVal pstrStorageKey As String, ByVal pstrDatenbanken As String)

        _DA = pDA
        _Settings = pSettings
        ' An example: "Kunden" becomes "Kunden_AnsprechpartnerSuche", and Nothing or "" becomes
        ' "". The suffix keeps these settings apart from other masks that share the same base key.
        _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_AnsprechpartnerSuche", String.Empty)
        ' An example: "SKUNDE;SARCHI" gives two names. A trailing ';' adds an empty entry, which
        ' later maps to the Manuell group.
        _DBNames = If(pstrDatenbanken, "").Split(";"c)

    End Sub

#End Region ' Constructor

#Region "Private Methods"

    Private Sub AktKundeFilterAktualisieren()
        If IsNothing(_AktKundeFilter) Then
            _AktKundeFilter = New Telerik.Windows.Data.FilterDescriptor(Of Ansprechpartner)
            ' The lambda reads ExtraSettingsVM.AktKunde and KundenNr each time it is evaluated
            ' rather than capturing their values. The single descriptor therefore serves every
            ' later call, and with AktKunde off it accepts all rows. KundenNr must carry the group
            ' prefix: a contact with Kuerzel "AR" and KundenNr "1001" matches "AR1001" or
            ' "ar1001", but not "1001".
            _AktKundeFilter.FilteringExpression =
                Function(ap As Ansprechpartner) Not ExtraSettingsVM.AktKunde OrElse
                    String.Equals(ap.AdressgruppeKuerzel & ap.KundenNr, KundenNr, StringComparison.InvariantCultureIgnoreCase)   ' Adressgruppenkürzel prüfen: Für Kundennummer "1001" können sonst auch etwa die Ansprechpartner der Architektennummer "AR1001" selektiert werden
        End If

        ' Before any items have been loaded there is no view to filter. SetLoadedItems calls this
        ' method again after assigning Items, so the filter is attached then.
        If Not IsNothing(FindListVM.ItemsQCV) Then
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_AktKundeFilter) Then FindListVM.ItemsQCV.FilterDescriptors.Add(_AktKundeFilter)
            ' Moves the selection to the first row that passes the filters, or to Nothing if none
            ' do, so that a stale selection from a filtered-out row does not remain.
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
        End If
    End Sub

    ''' <summary>
    ''' Merges the contacts of all configured databases in DBNames order. Errors come back through
    ''' prefstrErrMsg rather than as exceptions: on the first group that reports a message, or on
    ''' any exception, the result is an empty list, and groups read earlier are discarded.
    ''' </summary>
    Private Function AnsprechpartnerLaden(ByRef prefstrErrMsg As String) As List(Of Ansprechpartner)

        prefstrErrMsg = ""

        Try
            Dim lisAnsprechpartner As New List(Of Ansprechpartner)
            For Each strDBName As String In DBNames
                Dim g As EnumAdressgruppe

                ' Matching ignores case through ToUpper, so "skunde" also selects Kunde. Any
                ' unrecognised or empty name falls back to Manuell.
                Select Case strDBName.ToUpper
                    Case "SKUNDE"
                        g = EnumAdressgruppe.Kunde
                    Case "SLIEFE"
                        g = EnumAdressgruppe.Lieferant
                    Case "SARCHI"
                        g = EnumAdressgruppe.Architekt
                    Case "SINTER"
                        g = EnumAdressgruppe.Interessent
                    Case "SADRES"
                        g = EnumAdressgruppe.Sonstige
                    Case Else
                        g = EnumAdressgruppe.Manuell
                End Select

                Dim objAnsprechpartnerRepo As New AnsprechpartnerRepository(DA, g)
                Dim lisListForGroup As List(Of Ansprechpartner) = objAnsprechpartnerRepo.GetList(prefstrErrMsg)
                ' A repository reports failure only through the message, so a non-empty message
                ' ends the whole load. The message stays in prefstrErrMsg for the caller to log.
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of Ansprechpartner)
                lisAnsprechpartner.AddRange(lisListForGroup)
            Next
            Return lisAnsprechpartner
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
            Return New List(Of Ansprechpartner)
        End Try

    End Function

#End Region

#Region "Public Methods"

    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
        FindListVM.ClearItems()
    End Sub

    ''' <summary>
    ''' pbolAsync decides whether the caller waits for the database reads. Both paths end in
    ''' SetLoadedItems.
    ''' </summary>
    Public Sub LoadItems(pbolAsync As Boolean)
        If pbolAsync Then
            LoadItemsAsync()
        Else
            LoadItemsSync()
        End If
    End Sub

    Private Sub LoadItemsAsync()

        ' A single placeholder row shows a loading text in the list until the real data replaces
        ' it. If the background task faults, this placeholder stays in the list.
        FindListVM.Items = New List(Of Ansprechpartner) From { _
            New Ansprechpartner With {.Name = "Lade Daten..."}}

        ' Captured by the lambda and filled through the ByRef parameter on the worker thread. It
        ' is read only in the continuation, after that work has finished.
        Dim strErrMsg = ""

        ' Must be taken on the UI thread that calls LoadItems, because the continuation runs on a
        ' pool thread and must marshal SetLoadedItems back to the thread that owns FindListVM.
        Dim objDispatcher As Dispatcher = Dispatcher.CurrentDispatcher
        Task.Factory.StartNew(Function() AnsprechpartnerLaden(strErrMsg)) _
            .ContinueWith(Sub(t)
                              Try
                                  ' Rethrowing sends a faulted load into the logging catch below,
                                  ' so that t.Result, which would throw as well, is never read.
                                  If t.IsFaulted Then Throw t.Exception
                                  If Not String.IsNullOrEmpty(strErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Ansprechpartner" & vbNewLine & vbNewLine & strErrMsg, TraceEventType.Error, "")
                                  ' An error message is only logged here. The (empty) result is
                                  ' still applied, so the placeholder row is replaced by an empty
                                  ' list.
                                  objDispatcher.BeginInvoke(Sub() SetLoadedItems(t.Result))
                              Catch ex1 As Exception
                                  Logging.Logger.WriteEntry("Fehler beim Laden der Ansprechpartner" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex1, False), TraceEventType.Error, "")
                              End Try
                          End Sub)

    End Sub

    ''' <summary>
    ''' Runs the same load on the calling thread. An error message is logged, and the list is still
    ''' replaced with whatever AnsprechpartnerLaden returned.
    ''' </summary>
    Private Sub LoadItemsSync()
        Try
            Dim strErrMsg = ""
            Dim lisData As List(Of Ansprechpartner) = AnsprechpartnerLaden(strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then Logging.Logger.WriteEntry("Fehler beim Laden der Ansprechpartner" & vbNewLine & vbNewLine & strErrMsg, TraceEventType.Error, "")
            SetLoadedItems(lisData)
        Catch ex As Exception
            Logging.Logger.WriteEntry("Fehler beim Laden der Ansprechpartner" & vbNewLine & vbNewLine & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' The wrapped list and the extra settings restore their own state first. Each key below is
    ''' applied only when a stored value exists, so an absent key keeps the current default of
    ''' AnsprechpartnerFieldInfos. The key names must stay identical to those in SaveSettings, or
    ''' the values will not round-trip.
    ''' </summary>
    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings

        FindListVM.LoadSettings()
        ExtraSettingsVM.LoadSettings()

        Dim obj = Settings.ReadSetting(StorageKey, "radexpOptionen", GetType(Boolean))
        If Not IsNothing(obj) Then OptionsAreaExpanded = CBool(obj)

        obj = Settings.ReadSetting(StorageKey, "AbteilungAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AbteilungAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "AbteilungSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AbteilungSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "AnredeAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AnredeAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "AnredeSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AnredeSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "AutotelefonAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AutotelefonAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "AutotelefonSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.AutotelefonSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "eMailAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.eMailAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "eMailSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.eMailSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "ErreichbarAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.ErreichbarAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "ErreichbarSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.ErreichbarSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "GeburtstagAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.GeburtstagAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "GeburtstagSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.GeburtstagSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "KundenNameAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.KundenNameAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "KundenNameSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.KundenNameSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "KundenNrAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.KundenNrAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "KundenNrSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.KundenNrSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NameAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NameAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NameSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NameSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name2Anzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name2Anzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name2Suchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name2Suchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name3Anzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name3Anzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name3Suchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name3Suchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name4Anzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name4Anzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "Name4Suchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.Name4Suchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NKZAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NKZAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NKZSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NKZSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NotizenAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NotizenAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "NotizenSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.NotizenSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "OrtAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.OrtAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "OrtSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.OrtSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "PLZAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.PLZAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "PLZSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.PLZSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "RecordNrAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.RecordNrAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "RecordNrSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.RecordNrSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "StraßeAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.StraßeAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "StraßeSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.StraßeSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TelefaxAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TelefaxAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TelefaxSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TelefaxSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TelefonAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TelefonAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TelefonSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TelefonSuchen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TitelAnzeigen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TitelAnzeigen = CBool(obj)
        obj = Settings.ReadSetting(StorageKey, "TitelSuchen", GetType(Boolean))
        If Not IsNothing(obj) Then AnsprechpartnerFieldInfos.TitelSuchen = CBool(obj)

    End Sub

    ''' <summary>
    ''' Swaps carriage returns and non-breaking spaces in the chosen text property. With multi-line
    ''' on, ChrW(160) becomes vbCr; with it off, "a" &amp; vbCr &amp; "b" becomes "a" &amp;
    ''' ChrW(160) &amp; "b". Each call converts in one direction only, so running it twice with the
    ''' same flag changes nothing further.
    ''' </summary>
    Private Sub MehrzeiligkeitAktualisieren(pstrPropertyName As String, pbolMehrzeilig As Boolean)

        Dim strPlaceHolder = If(pbolMehrzeilig, ChrW(160), vbCr)
        Dim strActualPlaceHolder = If(pbolMehrzeilig, vbCr, ChrW(160))

        If Not IsNothing(FindListVM.Items) Then
            ' Only Ansprechpartner items are converted; OfType skips anything else in Items. The
            ' objects are changed in place, so the list shown by the view is updated directly.
            Dim lisItems = FindListVM.Items.OfType(Of Ansprechpartner)().ToList
            For Each asp In lisItems
                Select Case pstrPropertyName
                    Case "NotizenMehrzeilig"
                        asp.Notizen = asp.Notizen.Replace(strPlaceHolder, strActualPlaceHolder)
                End Select
            Next
            ' The view is refreshed because the items are edited directly, and the grid would
            ' otherwise keep showing the old notes text.
            FindListVM.ItemsQCV.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' All writes happen inside one transaction scope. If any write throws, Complete is never
    ''' reached, so the scope is disposed without being completed. The key names mirror LoadSettings
    ''' one for one.
    ''' </summary>
    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
        Using tx = TransactionScopeFactory.CreateScope
            FindListVM.SaveSettings()
            ExtraSettingsVM.SaveSettings()

            Settings.WriteSetting(StorageKey, "radexpOptionen", OptionsAreaExpanded)
            Settings.WriteSetting(StorageKey, "AbteilungAnzeigen", AnsprechpartnerFieldInfos.AbteilungAnzeigen)
            Settings.WriteSetting(StorageKey, "AbteilungSuchen", AnsprechpartnerFieldInfos.AbteilungSuchen)
            Settings.WriteSetting(StorageKey, "AnredeAnzeigen", AnsprechpartnerFieldInfos.AnredeAnzeigen)
            Settings.WriteSetting(StorageKey, "AnredeSuchen", AnsprechpartnerFieldInfos.AnredeSuchen)
            Settings.WriteSetting(StorageKey, "AutotelefonAnzeigen", AnsprechpartnerFieldInfos.AutotelefonAnzeigen)
            Settings.WriteSetting(StorageKey, "AutotelefonSuchen", AnsprechpartnerFieldInfos.AutotelefonSuchen)
            Settings.WriteSetting(StorageKey, "eMailAnzeigen", AnsprechpartnerFieldInfos.eMailAnzeigen)
            Settings.WriteSetting(StorageKey, "eMailSuchen", AnsprechpartnerFieldInfos.eMailSuchen)
            Settings.WriteSetting(StorageKey, "ErreichbarAnzeigen", AnsprechpartnerFieldInfos.ErreichbarAnzeigen)
            Settings.WriteSetting(StorageKey, "ErreichbarSuchen", AnsprechpartnerFieldInfos.ErreichbarSuchen)
            Settings.WriteSetting(StorageKey, "GeburtstagAnzeigen", AnsprechpartnerFieldInfos.GeburtstagAnzeigen)
            Settings.WriteSetting(StorageKey, "GeburtstagSuchen", AnsprechpartnerFieldInfos.GeburtstagSuchen)
            Settings.WriteSetting(StorageKey, "KundenNameAnzeigen", AnsprechpartnerFieldInfos.KundenNameAnzeigen)
            Settings.WriteSetting(StorageKey, "KundenNameSuchen", AnsprechpartnerFieldInfos.KundenNameSuchen)
            Settings.WriteSetting(StorageKey, "KundenNrAnzeigen", AnsprechpartnerFieldInfos.KundenNrAnzeigen)
            Settings.WriteSetting(StorageKey, "KundenNrSuchen", AnsprechpartnerFieldInfos.KundenNrSuchen)
            Settings.WriteSetting(StorageKey, "NameAnzeigen", AnsprechpartnerFieldInfos.NameAnzeigen)
            Settings.WriteSetting(StorageKey, "NameSuchen", AnsprechpartnerFieldInfos.NameSuchen)
            Settings.WriteSetting(StorageKey, "Name2Anzeigen", AnsprechpartnerFieldInfos.Name2Anzeigen)
            Settings.WriteSetting(StorageKey, "Name2Suchen", AnsprechpartnerFieldInfos.Name2Suchen)
            Settings.WriteSetting(StorageKey, "Name3Anzeigen", AnsprechpartnerFieldInfos.Name3Anzeigen)
            Settings.WriteSetting(StorageKey, "Name3Suchen", AnsprechpartnerFieldInfos.Name3Suchen)
            Settings.WriteSetting(StorageKey, "Name4Anzeigen", AnsprechpartnerFieldInfos.Name4Anzeigen)
            Settings.WriteSetting(StorageKey, "Name4Suchen", AnsprechpartnerFieldInfos.Name4Suchen)
            Settings.WriteSetting(StorageKey, "NKZAnzeigen", AnsprechpartnerFieldInfos.NKZAnzeigen)
            Settings.WriteSetting(StorageKey, "NKZSuchen", AnsprechpartnerFieldInfos.NKZSuchen)
            Settings.WriteSetting(StorageKey, "NotizenAnzeigen", AnsprechpartnerFieldInfos.NotizenAnzeigen)
            Settings.WriteSetting(StorageKey, "NotizenSuchen", AnsprechpartnerFieldInfos.NotizenSuchen)
            Settings.WriteSetting(StorageKey, "OrtAnzeigen", AnsprechpartnerFieldInfos.OrtAnzeigen)
            Settings.WriteSetting(StorageKey, "OrtSuchen", AnsprechpartnerFieldInfos.OrtSuchen)
            Settings.WriteSetting(StorageKey, "PLZAnzeigen", AnsprechpartnerFieldInfos.PLZAnzeigen)
            Settings.WriteSetting(StorageKey, "PLZSuchen", AnsprechpartnerFieldInfos.PLZSuchen)
            Settings.WriteSetting(StorageKey, "RecordNrAnzeigen", AnsprechpartnerFieldInfos.RecordNrAnzeigen)
            Settings.WriteSetting(StorageKey, "RecordNrSuchen", AnsprechpartnerFieldInfos.RecordNrSuchen)
            Settings.WriteSetting(StorageKey, "StraßeAnzeigen", AnsprechpartnerFieldInfos.StraßeAnzeigen)
            Settings.WriteSetting(StorageKey, "StraßeSuchen", AnsprechpartnerFieldInfos.StraßeSuchen)
            Settings.WriteSetting(StorageKey, "TelefaxAnzeigen", AnsprechpartnerFieldInfos.TelefaxAnzeigen)
            Settings.WriteSetting(StorageKey, "TelefaxSuchen", AnsprechpartnerFieldInfos.TelefaxSuchen)
            Settings.WriteSetting(StorageKey, "TelefonAnzeigen", AnsprechpartnerFieldInfos.TelefonAnzeigen)
            Settings.WriteSetting(StorageKey, "TelefonSuchen", AnsprechpartnerFieldInfos.TelefonSuchen)
            Settings.WriteSetting(StorageKey, "TitelAnzeigen", AnsprechpartnerFieldInfos.TitelAnzeigen)
            Settings.WriteSetting(StorageKey, "TitelSuchen", AnsprechpartnerFieldInfos.TitelSuchen)

            tx.Complete()
        End Using
    End Sub

    ''' <summary>
    ''' The order matters. Items must be assigned first so that the view used by the filter exists;
    ''' the filter then picks the first visible row. The notes conversion runs last, so newly loaded
    ''' text matches the current multi-line setting.
    ''' </summary>
    Private Sub SetLoadedItems(plisLoadedItems As List(Of Ansprechpartner))

        FindListVM.Items = plisLoadedItems
        AktKundeFilterAktualisieren()
        MehrzeiligkeitAktualisieren("NotizenMehrzeilig", ExtraSettingsVM.NotizenMehrzeilig)

    End Sub

#End Region ' Public Methods

End Class
End Namespace
