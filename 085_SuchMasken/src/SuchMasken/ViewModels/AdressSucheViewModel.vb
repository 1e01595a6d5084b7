' Provides an address search built on a generic find-list view model. Addresses for one or more
' database names are loaded on a background task, each name is mapped to an address group, and the
' merged list is handed to the find list on the UI thread. An optional contact search runs a
' second find list over contacts and narrows the address list to addresses whose
' AdressgruppeKuerzel plus KundenNr matches a found contact. Show and search flags for each field
' are persisted under a key derived from the caller's key, and LoadSettings and SaveSettings use
' the same names. Event handlers on the inner find list and its extra-settings model are attached
' when FindListVM is first read, so changes reach this class only after that first read.
Imports Common.VB.Interfaces
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Telerik.Windows.Data

Namespace SuchMasken.ViewModels

  ''' <summary>
  ''' Implements IFindListViewModel mostly by delegating to FindListVM: SelectedItems and
  ''' WindowTitle come from it, and its SelectionRequested is raised again with this instance as
  ''' sender.
  ''' </summary>
  Public Class AdressSucheViewModel
    Inherits PropertyChangedBase
    Implements IFindListViewModel

    ''' <summary>
    ''' The string must equal the inner find list's title property name, because
    ''' Evt_FindListVM_PropertyChanged matches on it to pass title changes on.
    ''' </summary>
    Public Const WindowTitlePropertyName As String = "WindowTitle"

#Region "Events"

    Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

#End Region

#Region "Fields"

    Private _AdresseFieldInfos As AdresseFieldInfos
    ''' <summary>
    ''' Created on the first contact search and then reused, so the Contains check in
    ''' APSucheFilterAktualisieren recognises it in the view's FilterDescriptors; later calls only
    ''' swap its expression.
    ''' </summary>
    Private _APSucheFilter As FilterDescriptor(Of Classes.Adresse)
    Private _APSucheFilterVM As AnsprechpartnerSucheViewModel
    Private _DA As DataAccess
    Private _DBNames() As String
    Private _FindListVM As FindListUserControlViewModel
    Private _Settings As ISettings
    Private _StorageKey As String

#End Region

#Region "Properties"

    Public ReadOnly Property AdresseFieldInfos() As AdresseFieldInfos
      Get
        ' Created once and reused; its FieldInfos list is the one handed to FindListVM, so flags
        ' set in LoadSettings act directly on the find list.
        If IsNothing(_AdresseFieldInfos) Then
          _AdresseFieldInfos = New AdresseFieldInfos
        End If
        Return _AdresseFieldInfos
      End Get
    End Property

    Public ReadOnly Property APSucheFilterVM As AnsprechpartnerSucheViewModel
      Get
        If IsNothing(_APSucheFilterVM) Then
          ' Uses the same DataAccess, no settings object and an empty storage key; the names are
          ' joined again, e.g. {"SKUNDE","SLIEFE"} becomes "SKUNDE;SLIEFE". Any first access,
          ' including one from ClearItems, creates this model and loads contacts.
          _APSucheFilterVM = New AnsprechpartnerSucheViewModel(DA, Nothing, "", String.Join(";", DBNames))
          With _APSucheFilterVM
            .FindListVM.SearchAsYouType = False 'Nur beim Apply Filter aktualisieren
            ' All filter flags are switched off before name search is switched on, so contacts are
            ' matched on their name alone.
            .AnsprechpartnerFieldInfos.FieldInfos.ForEach(Sub(fi) fi.IsFilterActive = False)
            .AnsprechpartnerFieldInfos.NameSuchen = True
            .LoadItems(False)
          End With
        End If
        Return _APSucheFilterVM
      End Get
    End Property

    Public ReadOnly Property DA() As DataAccess
      Get
        Return _DA
      End Get
    End Property

    Public ReadOnly Property DBNames() As String()
      Get
        Return _DBNames
      End Get
    End Property

    Public ReadOnly Property ExtraSettingsVM() As AdressSucheExtraSettingsViewModel
      Get
        ' The cast holds as long as ExtraSettingsVM keeps the AdressSucheExtraSettingsViewModel
        ' that the FindListVM getter assigns; a different type there would make this throw.
        Return CType(FindListVM.ExtraSettingsVM, AdressSucheExtraSettingsViewModel)
      End Get
    End Property

    Public ReadOnly Property FindListVM() As FindListUserControlViewModel
      Get
        If IsNothing(_FindListVM) Then
          ' The extra-settings model shares Settings and StorageKey with the find list, so both
          ' store their values under the same key.
          Dim vm As New AdressSucheExtraSettingsViewModel(Settings, StorageKey)
          _FindListVM = New FindListUserControlViewModel(Settings, StorageKey) With
                                                        {.FieldInfos = AdresseFieldInfos.FieldInfos,
                                                         .SearchAsYouType = True,
                                                         .ExtraSettingsVM = vm
                                                        }
          ' Handlers are attached only when the instance is created, so each one is registered
          ' exactly once.
          AddHandler _FindListVM.PropertyChanged, AddressOf Evt_FindListVM_PropertyChanged
          AddHandler _FindListVM.SelectionRequested, AddressOf Evt_FindListVM_SelectionRequested
          AddHandler vm.PropertyChanged, AddressOf Evt_ExtraSettingsVM_PropertyChanged
        End If
        Return _FindListVM
      End Get
    End Property

    Public ReadOnly Property MehrereDatenbanken() As Boolean
      Get
        ' Never Nothing, because the constructor always splits a string; an empty input gives one
        ' empty name, Count 1, so this returns False.
        Return DBNames.Count > 1
      End Get
    End Property

    Public ReadOnly Property SelectedItems() As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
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

    Public ReadOnly Property WindowTitle() As String Implements IFindListViewModel.WindowTitle
      Get
        Return FindListVM.WindowTitle
      End Get
    End Property

#End Region

#Region "Constructor"

    Sub New(pDA As DataAccess,
            pSettings As ISettings,
            pstrStorageKey As String,
            pstrDatenbanken As String)
      _DA = pDA
      _Settings = pSettings
      ' A key of "Main" becomes "Main_AdressSuche"; a null or empty key stays empty instead of
      ' getting the suffix.
      _StorageKey = If(String.IsNullOrEmpty(pstrStorageKey),
                       String.Empty,
                       pstrStorageKey & "_AdressSuche")
      ' Nothing is treated as "". "SKUNDE;SLIEFE" gives two names, and "" gives one empty name,
      ' which AdressenLaden maps to Manuell.
      _DBNames = If(pstrDatenbanken, "").Split(";"c)
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs on a worker thread from LoadItemsAsync. It returns the combined list for all names, or
    ''' an empty list with prefstrErrMsg set once a repository reports an error. Lists already
    ''' loaded for earlier names are then dropped.
    ''' </summary>
    Private Function AdressenLaden(ByRef prefstrErrMsg As String) As List(Of Adresse)
      Dim lenmAdressgruppe As EnumAdressgruppe
      Dim llstAdressen As List(Of Adresse)
      Dim llstGesamt As List(Of Adresse)

      prefstrErrMsg = ""
      Try
        llstGesamt = New List(Of Adresse)
        For Each strDBName As String In DBNames
          ' ToUpper makes the match case-insensitive, so "skunde" works too; any other name,
          ' including an empty one, falls to Manuell.
          Select Case strDBName.ToUpper()

            Case "SKUNDE"
              lenmAdressgruppe = EnumAdressgruppe.Kunde

            Case "SLIEFE"
              lenmAdressgruppe = EnumAdressgruppe.Lieferant

            Case "SARCHI"
              lenmAdressgruppe = EnumAdressgruppe.Architekt

            Case "SINTER"
              lenmAdressgruppe = EnumAdressgruppe.Interessent

            Case "SADRES"
              lenmAdressgruppe = EnumAdressgruppe.Sonstige

            Case Else
              lenmAdressgruppe = EnumAdressgruppe.Manuell

          End Select

          ' A new repository is made for each name, bound to the group chosen above.
          With New AdresseRepository(DA, lenmAdressgruppe)
            llstAdressen = .GetList(prefstrErrMsg)

            ' The repository writes its error into the same ByRef variable, so a non-empty message
            ' here also reaches the caller.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
              Return New List(Of Adresse)
            End If

            llstGesamt.AddRange(llstAdressen)

          End With
        Next

        Return llstGesamt

      Catch ex As Exception
        ' Exceptions become a message and an empty list, so callers always get a list and never
        ' Nothing.
        prefstrErrMsg = ErrorHelper.GetErrMsg(ex, True)
        Return New List(Of Adresse)
      End Try
    End Function

    ''' <summary>
    ''' Keeps the address view in step with the contact search. When APSuche is on, the address
    ''' search term is run against the contacts, and addresses are kept only when their key matches
    ''' one found. When it is off, the filter is taken out of the view.
    ''' </summary>
    Private Sub APSucheFilterAktualisieren()
      Try
        If ExtraSettingsVM.APSuche Then

          APSucheFilterVM.FindListVM.SearchTerm = FindListVM.SearchTerm
          APSucheFilterVM.FindListVM.ApplySearchTerm()
          ' Keys join AdressgruppeKuerzel and KundenNr: a contact with "K" and "100" gives "K100".
          ' Distinct removes repeats when several contacts share one address.
          Dim KundenNrn As List(Of String) = APSucheFilterVM.FindListVM.ItemsGefiltert.OfType(Of Ansprechpartner).Select(Function(ap) ap.AdressgruppeKuerzel & ap.KundenNr).Distinct.ToList
          If IsNothing(_APSucheFilter) Then _APSucheFilter = New FilterDescriptor(Of Adresse)
          ' The lambda captures this call's KundenNrn list, so every call puts a fresh key set in
          ' place of the old one.
          _APSucheFilter.FilteringExpression = Function(a) KundenNrn.Contains(a.AdressgruppeKuerzel & a.KundenNr)
          If Not IsNothing(FindListVM.ItemsQCV) Then
            ' The check keeps the same descriptor from being added twice when the term is applied
            ' again.
            If Not FindListVM.ItemsQCV.FilterDescriptors.Contains(_APSucheFilter) Then
              FindListVM.ItemsQCV.FilterDescriptors.Add(_APSucheFilter)
            End If
            ' Selects the first remaining address, or Nothing if no address matches.
            FindListVM.SelectedItem = FindListVM.ItemsGefiltert.FirstOrDefault
          End If
        Else
          If Not IsNothing(_APSucheFilter) And Not IsNothing(FindListVM.ItemsQCV) Then
            ' Removing the descriptor brings back the unfiltered address list; if it was never
            ' added, nothing happens.
            FindListVM.ItemsQCV.FilterDescriptors.Remove(_APSucheFilter)
          End If
        End If
      Catch ex As Exception
        DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
      End Try
    End Sub

    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
      ' Both lists are cleared, so the contact filter cannot act on stale contacts.
      APSucheFilterVM.ClearItems()
      FindListVM.ClearItems()
    End Sub

    Public Sub LoadItems()
      LoadItemsAsync()
    End Sub

    Private Sub LoadItemsAsync()
      ' A single placeholder address is shown while the real data loads.
      FindListVM.Items = New List(Of Adresse) From {New Adresse With {.Name1 = "Lade Daten..."}}
      Dim lstrErrMsg As String = ""
      ' The calling thread's dispatcher is captured, so this must be called from the UI thread for
      ' the results to be applied there.
      Dim currentDispatcher As Dispatcher = Dispatcher.CurrentDispatcher

      ' lstrErrMsg is captured by both lambdas; the continuation reads it only after AdressenLaden
      ' has finished writing it.
      Task.Factory.
           StartNew(Function() AdressenLaden(lstrErrMsg)).
           ContinueWith(
             Sub(t)
               Try
                 ' A faulted task is rethrown and ends in the catch below, where it is logged and
                 ' the placeholder stays in place.
                 If t.IsFaulted Then Throw t.Exception
                 ' A reported load error is only logged; the empty list from AdressenLaden is
                 ' still assigned below.
                 If Not String.IsNullOrEmpty(lstrErrMsg) Then
                   Logging.Logger.WriteEntry("Fehler beim Laden der Adressen" & vbCrLf & vbCrLf & lstrErrMsg,
                                             TraceEventType.Error, "")
                 End If
                 currentDispatcher.BeginInvoke(
                             Sub()
                               ' Newly loaded items carry the raw note text, so the current
                               ' multi-line setting is applied to them straight after assignment.
                               FindListVM.Items = t.Result
                               MehrzeiligkeitAktualisieren(NameOf(ExtraSettingsVM.NotizenMehrzeilig),
                                                           ExtraSettingsVM.NotizenMehrzeilig)
                             End Sub)
               Catch ex As Exception
                 Logging.Logger.WriteEntry("Fehler beim Laden der Adressen" & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(ex, False),
                                           TraceEventType.Error, "")
               End Try
             End Sub)
    End Sub

    ''' <summary>
    ''' Loads the find-list and extra-settings values first, then each field flag. A setting that
    ''' returns Nothing keeps the flag's current value. The keys are property names via NameOf, so
    ''' renaming a property changes its key and loses its stored value.
    ''' </summary>
    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
      'Festwerte
      FindListVM.LoadSettings()
      ExtraSettingsVM.LoadSettings()
      'Felder
      Dim lvntVar As Object = Nothing
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.AdressgruppeBezAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.AdressgruppeBezAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.AdressgruppeBezSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.AdressgruppeBezSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.BrancheAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.BrancheAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.BrancheSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.BrancheSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.KundenNrAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.KundenNrAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.KundenNrSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.KundenNrSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name1Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name1Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name1Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name1Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name2Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name2Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name2Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name2Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name3Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name3Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name3Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name3Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name4Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name4Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Name4Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Name4Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.NKZAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.NKZAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.NKZSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.NKZSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.NotizenAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.NotizenAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.NotizenSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.NotizenSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.OrtAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.OrtAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.OrtSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.OrtSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.PLZ1Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.PLZ1Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.PLZ1Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.PLZ1Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.PostfachAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.PostfachAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.PostfachSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.PostfachSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.StraßeAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.StraßeAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.StraßeSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.StraßeSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.TelefaxAnzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.TelefaxAnzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.TelefaxSuchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.TelefaxSuchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon1Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Telefon1Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon1Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Telefon1Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon2Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Telefon2Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon2Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Telefon2Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil1Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Mobil1Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil1Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Mobil1Suchen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil2Anzeigen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Mobil2Anzeigen = CBool(lvntVar)
      lvntVar = Settings.ReadSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil2Suchen), GetType(Boolean))
      If Not IsNothing(lvntVar) Then AdresseFieldInfos.Mobil2Suchen = CBool(lvntVar)

    End Sub

    ''' <summary>
    ''' Switches the line breaks in Notizen between carriage returns and no-break spaces (U+00A0).
    ''' With pbolMehrzeilig False, "a" &amp; vbCr &amp; "b" becomes "a" &amp; ChrW(&amp;HA0) &amp;
    ''' "b", shown on one line; True reverses this. Only the NotizenMehrzeilig name is acted on.
    ''' </summary>
    Private Sub MehrzeiligkeitAktualisieren(pstrPropertyName As String, pbolMehrzeilig As Boolean)
      Dim strNeu As String = If(pbolMehrzeilig, ChrW(&HA0), vbCr)
      Dim strAlt As String = If(pbolMehrzeilig, vbCr, ChrW(&HA0))
      Dim llstAdressen As List(Of Adresse)

      ' Items may still be unset before the first load; in that case nothing is changed.
      If Not IsNothing(FindListVM.Items) Then
        llstAdressen = FindListVM.Items.OfType(Of Adresse).ToList
        For Each la As Adresse In llstAdressen
          Select Case pstrPropertyName
            Case NameOf(ExtraSettingsVM.NotizenMehrzeilig)
              la.Notizen = la.Notizen.Replace(strNeu, strAlt)

          End Select
        Next
        ' Refreshing the view makes the grid show and filter again on the changed note texts.
        FindListVM.ItemsQCV.Refresh()
      End If
    End Sub

    ''' <summary>
    ''' Writes the same keys that LoadSettings reads, inside one transaction scope. Complete is
    ''' reached only if every write ran without throwing.
    ''' </summary>
    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
      Using scope As ITransactionScope = TransactionScopeFactory.CreateScope()
        'Festwerte
        FindListVM.SaveSettings()
        ExtraSettingsVM.SaveSettings()
        'Felder
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.AdressgruppeBezAnzeigen), AdresseFieldInfos.AdressgruppeBezAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.AdressgruppeBezSuchen), AdresseFieldInfos.AdressgruppeBezSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.BrancheAnzeigen), AdresseFieldInfos.BrancheAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.BrancheSuchen), AdresseFieldInfos.BrancheSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.KundenNrAnzeigen), AdresseFieldInfos.KundenNrAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.KundenNrSuchen), AdresseFieldInfos.KundenNrSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name1Anzeigen), AdresseFieldInfos.Name1Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name1Suchen), AdresseFieldInfos.Name1Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name2Anzeigen), AdresseFieldInfos.Name2Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name2Suchen), AdresseFieldInfos.Name2Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name3Anzeigen), AdresseFieldInfos.Name3Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name3Suchen), AdresseFieldInfos.Name3Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name4Anzeigen), AdresseFieldInfos.Name4Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Name4Suchen), AdresseFieldInfos.Name4Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.NKZAnzeigen), AdresseFieldInfos.NKZAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.NKZSuchen), AdresseFieldInfos.NKZSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.NotizenAnzeigen), AdresseFieldInfos.NotizenAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.NotizenSuchen), AdresseFieldInfos.NotizenSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.OrtAnzeigen), AdresseFieldInfos.OrtAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.OrtSuchen), AdresseFieldInfos.OrtSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.PLZ1Anzeigen), AdresseFieldInfos.PLZ1Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.PLZ1Suchen), AdresseFieldInfos.PLZ1Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.PostfachAnzeigen), AdresseFieldInfos.PostfachAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.PostfachSuchen), AdresseFieldInfos.PostfachSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.StraßeAnzeigen), AdresseFieldInfos.StraßeAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.StraßeSuchen), AdresseFieldInfos.StraßeSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.TelefaxAnzeigen), AdresseFieldInfos.TelefaxAnzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.TelefaxSuchen), AdresseFieldInfos.TelefaxSuchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon1Anzeigen), AdresseFieldInfos.Telefon1Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon1Suchen), AdresseFieldInfos.Telefon1Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon2Anzeigen), AdresseFieldInfos.Telefon2Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Telefon2Suchen), AdresseFieldInfos.Telefon2Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil1Anzeigen), AdresseFieldInfos.Mobil1Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil1Suchen), AdresseFieldInfos.Mobil1Suchen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil2Anzeigen), AdresseFieldInfos.Mobil2Anzeigen)
        Settings.WriteSetting(StorageKey, NameOf(AdresseFieldInfos.Mobil2Suchen), AdresseFieldInfos.Mobil2Suchen)
        ' Reached only after every write succeeded; an exception skips it and leaves the scope
        ' uncompleted when it is disposed.
        scope.Complete()
      End Using
    End Sub

#End Region

#Region "Eventhandling"

    ''' <summary>
    ''' Reacts to the extra-settings model. Turning APSuche on disables the normal field filter and
    ''' plain-formats highlights, since matches then come from contacts. Turning it off restores
    ''' both, and notes react to NotizenMehrzeilig.
    ''' </summary>
    Private Sub Evt_ExtraSettingsVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      Try
        Select Case e.PropertyName
          Case NameOf(ExtraSettingsVM.APSuche)
            FindListVM.IsFilterEnabled = Not ExtraSettingsVM.APSuche
            ' Static locals keep the saved highlight style across calls; their first values come
            ' from the find list the first time this line runs.
            Static sHighlightColor As Color = FindListVM.HighlightColor
            Static sHighlightFontWeight As FontWeight = FindListVM.HighlightFontWeight
            If ExtraSettingsVM.APSuche Then
              sHighlightColor = FindListVM.HighlightColor
              sHighlightFontWeight = FindListVM.HighlightFontWeight
              FindListVM.HighlightColor = Colors.Black
              FindListVM.HighlightFontWeight = FontWeights.Normal
            Else
              ' The saved colour is restored only if the highlight is still black, so a colour
              ' chosen while contact search was on is kept.
              If Color.Equals(FindListVM.HighlightColor, Colors.Black) Then
                FindListVM.HighlightColor = sHighlightColor
              End If
              If Object.Equals(FindListVM.HighlightFontWeight, FontWeights.Normal) Then
                FindListVM.HighlightFontWeight = sHighlightFontWeight
              End If
            End If
            ' The contact filter is updated before the search term is applied again, so the
            ' address view is re-evaluated with the correct descriptors.
            APSucheFilterAktualisieren()
            FindListVM.ApplySearchTerm()

          Case NameOf(ExtraSettingsVM.NotizenMehrzeilig)
            MehrzeiligkeitAktualisieren(e.PropertyName, ExtraSettingsVM.NotizenMehrzeilig)

        End Select
      Catch ex As Exception
        DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
      End Try
    End Sub

    Private Sub Evt_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      Try
        Select Case e.PropertyName
          Case NameOf(FindListVM.SearchTermApplied)
            ' Each applied address search term is passed on to the contact search, keeping both
            ' lists in step.
            APSucheFilterAktualisieren()

          Case WindowTitlePropertyName
            ' Raised again so bindings on this model's WindowTitle, which reads the inner title,
            ' update too.
            OnPropertyChanged(WindowTitlePropertyName)

        End Select
      Catch ex As Exception
        DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
      End Try
    End Sub

    Private Sub Evt_FindListVM_SelectionRequested(sender As Object, e As CancelEventArgs)
      ' The same CancelEventArgs object is passed on, so a handler that sets Cancel here is seen
      ' by the inner find list.
      RaiseEvent SelectionRequested(Me, e)
    End Sub

#End Region

  End Class

End Namespace
