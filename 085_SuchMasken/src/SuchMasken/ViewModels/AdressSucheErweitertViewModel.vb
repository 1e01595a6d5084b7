' Combines an address search and a contact-person search into one view model for a find-list
' window, with the contact list showing the contacts of the address chosen in the address list.
' Both child view models are built lazily, and building the address one also builds the contact
' one, because it is handed the contact list's field-info object. Property-change handlers tie
' them together. A new address selection resets the contact selection and, while the right area is
' expanded, filters the contact list by that address's customer key. An applied address search
' term is copied to the contact search when contact searching is switched on. Selection requests
' from either child are re-raised as this class's own, and reading SelectedItems attaches the
' chosen contacts to the current address.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports Common.VB.Interfaces
Imports SuchMasken.Classes

Imports Common.VB.Classes
Imports Common.VB.UserControls.FindListUserControl

Namespace SuchMasken.ViewModels
Public Class AdressSucheErweitertViewModel
    Inherits Common.VB.Classes.PropertyChangedBase
    Implements IFindListViewModel

#Region "Member"
    Public Const AdressSucheVMPropertyName As String = "AdressSucheVM"
    Public Const AnsprechpartnerSuchePropertyName As String = "AnsprechpartnerSuche"
    Public Const APSucheVMPropertyName As String = "APSucheVM"
    Public Const RightAreaExpandedPropertyName As String = "RightAreaExpanded"
    Public Const WindowTitlePropertyName As String = "WindowTitle"

    Private _AdressSucheVM As AdressSucheViewModel
#Disable Warning IDE1006
    Public ReadOnly Property AdressSucheVM As AdressSucheViewModel
#Enable Warning IDE1006
        Get
            If IsNothing(Me._AdressSucheVM) Then
                ' The storage key already ends in _AdressSucheErweitert when non-empty, and the
                ' suffix is added again here. For example, key X becomes X_AdressSucheErweitert in
                ' the constructor and X_AdressSucheErweitert_AdressSucheErweitert for this child,
                ' while an empty key gives _AdressSucheErweitert.
                Me._AdressSucheVM = New AdressSucheViewModel(Me.DA, Me.Settings, Me.StorageKey & "_AdressSucheErweitert", Me.Datenbanken)
                ' Reading APSucheVM here creates and loads the contact view model first. The
                ' address filter then works on the very same field-info object, so column switches
                ' in the contact list also reach the address filter.
                Me._AdressSucheVM.APSucheFilterVM.AnsprechpartnerFieldInfos = Me.APSucheVM.AnsprechpartnerFieldInfos
                AddHandler Me._AdressSucheVM.PropertyChanged, AddressOf Evt_AdressSucheVM_PropertyChanged
                AddHandler Me._AdressSucheVM.SelectionRequested, AddressOf Evt_AdressSucheVM_SelectionRequested
                AddHandler Me._AdressSucheVM.FindListVM.PropertyChanged, AddressOf Evt_AdressSucheVM_FindListVM_PropertyChanged
            End If
            Return Me._AdressSucheVM
        End Get
    End Property

    Private _AnsprechpartnerSuche As Boolean = False
    Public Property AnsprechpartnerSuche As Boolean
        Get
            Return Me._AnsprechpartnerSuche
        End Get
        Set(value As Boolean)
            If value = Me._AnsprechpartnerSuche Then
                Return
            End If
            Me._AnsprechpartnerSuche = value
            ' Touching APSucheVM from the setter creates the contact view model if needed.
            ' CanUserSelect then follows the flag, which also decides whether the contact list's
            ' selection requests are forwarded.
            Me.APSucheVM.FindListVM.CanUserSelect = Me._AnsprechpartnerSuche
            Me.OnPropertyChanged(AnsprechpartnerSuchePropertyName)
        End Set
    End Property
    Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested


    Private _APSucheVM As AnsprechpartnerSucheViewModel
#Disable Warning IDE1006
    Public ReadOnly Property APSucheVM As AnsprechpartnerSucheViewModel
#Enable Warning IDE1006
        Get
            If IsNothing(Me._APSucheVM) Then

                ' The contact child gets its own key suffix so its settings are stored apart from
                ' the address child's; with key X this becomes
                ' X_AdressSucheErweitert_AdressSucheErweitertAP.
                Me._APSucheVM = New AnsprechpartnerSucheViewModel(Me.DA, Me.Settings, Me.StorageKey & "_AdressSucheErweitertAP", Me.Datenbanken)
                With Me._APSucheVM
                    ' The contact list starts with no customer and no search term, and only gets a
                    ' customer once an address selection sets KundenNr.
                    .KundenNr = String.Empty
                    'Spalten von AnsprechpartnerSucheViewModel
                    .OptionsAreaExpanded = False
                    'Spalten von AnsprechpartnerExtraSettingsViewModel
                    .ExtraSettingsVM.Height = 28
                    .ExtraSettingsVM.AktKunde = True
                    .ExtraSettingsVM.NotizenMehrzeilig = False
                    .ExtraSettingsVM.DisplayAktKunde = False
                    .ExtraSettingsVM.DisplayNotizenMehrzeilig = False
                    'Spalten von FindListViewModel(Of Ansprechpartner)
                    .FindListVM.SearchTerm = String.Empty
                    .FindListVM.IsFilterEnabled = False
                    'Spalten von FindListGenericViewModel
                    .FindListVM.SelectionMode = System.Windows.Controls.SelectionMode.Single
                    ' Reads the flag at creation time; later changes are pushed by the
                    ' AnsprechpartnerSuche setter.
                    .FindListVM.CanUserSelect = Me.AnsprechpartnerSuche
                    .FindListVM.DisplaySearchTerm = True
                    .FindListVM.DisplaySearchAsYouType = False
                    .FindListVM.DisplayGrouping = False
                    .FindListVM.DisplayHighlighting = False
                    .FindListVM.HighlightingEnabled = True
                    'Spalten von FindListViewModel
                    .AnsprechpartnerFieldInfos.FieldInfos.ForEach(Sub(fi As FieldInfo)
                                                                      fi.IsFilterActive = False
                                                                  End Sub)
                    ' Every field is first made unfiltered and hidden, so the five columns
                    ' switched on below are the only visible ones regardless of the field-info
                    ' defaults.
                    .AnsprechpartnerFieldInfos.FieldInfos.ForEach(Sub(fi As FieldInfo)
                                                                      fi.IsVisible = False
                                                                  End Sub)
                    .AnsprechpartnerFieldInfos.AnredeAnzeigen = True
                    .AnsprechpartnerFieldInfos.AutotelefonAnzeigen = True
                    .AnsprechpartnerFieldInfos.eMailAnzeigen = True
                    .AnsprechpartnerFieldInfos.NameAnzeigen = True
                    .AnsprechpartnerFieldInfos.TelefonAnzeigen = True
                    'das Laden der Items wird benötigt, da ansonsten weder die Spalten beim ersten Aufruf angezeigt werden,
                    'noch das Laden der Spalten mit den korrekten Breiten geschieht.
                    Me._APSucheVM.LoadItems(True)
                End With
                ' The handlers are attached after the setup above, so the configuration changes
                ' made during creation do not rerun the address search.
                AddHandler Me._APSucheVM.AnsprechpartnerFieldInfos.PropertyChanged, AddressOf Evt_APSucheVM_AnsprechpartnerFieldInfos_PropertyChanged
                AddHandler Me._APSucheVM.FindListVM.PropertyChanged, AddressOf Evt_APSucheVM_FindListVM_PropertyChanged
                AddHandler Me._APSucheVM.SelectionRequested, AddressOf Evt_APSucheVM_SelectionRequested
            End If
            Return Me._APSucheVM
        End Get
    End Property

    Public ReadOnly Property DA As DataAccess
    Private ReadOnly Property Datenbanken As String

    Private _RightAreaExpanded As Boolean = False
    Public Property RightAreaExpanded As Boolean
        Get
            Return Me._RightAreaExpanded
        End Get
        Set(value As Boolean)
            If value = Me._RightAreaExpanded Then
                Return
            End If
            Me._RightAreaExpanded = value
            If Me._RightAreaExpanded Then
                ' While the area is collapsed, the selection handler does not update the contact
                ' list. So the current address is cleared and set again, making the handler run
                ' with the area expanded and load that address's contacts.
                Dim selItem As Object = Me.AdressSucheVM.FindListVM.SelectedItem
                Me.AdressSucheVM.FindListVM.SelectedItem = Nothing
                Me.AdressSucheVM.FindListVM.SelectedItem = selItem
            End If
            Me.OnPropertyChanged(RightAreaExpandedPropertyName)
        End Set
    End Property

    ''' <summary>
    ''' Reading this property changes data. Every selected address loses its Ansprechpartner list,
    ''' then only the focused address (FindListVM.SelectedItem) gets the contacts selected at that
    ''' moment. For example, with addresses A and B selected, A focused and contact P1 selected, A
    ''' ends with [P1] and B with Nothing.
    ''' </summary>
    Public ReadOnly Property SelectedItems As ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
        Get
            'Alle Adressen bekommen genau einen Ansprechpartner, der zur Zeit des Aufrufs selektiert ist
            Me.AdressSucheVM.SelectedItems.ToList.OfType(Of Adresse).ToList.ForEach(Sub(a As Adresse)
                                                                                        a.Ansprechpartner = Nothing
                                                                                    End Sub)
            ' DirectCast accepts Nothing, so with no focused address the step is skipped; any
            ' other focused item must be an Adresse.
            Dim adr As Adresse = DirectCast(Me.AdressSucheVM.FindListVM.SelectedItem, Adresse)
            If Not IsNothing(adr) Then
                adr.Ansprechpartner = Me.APSucheVM.SelectedItems.ToList.OfType(Of Ansprechpartner).ToList
            End If
            Return Me.AdressSucheVM.SelectedItems
        End Get
    End Property

    Public ReadOnly Property Settings As ISettings Implements IFindListViewModel.Settings
    Public ReadOnly Property StorageKey As String Implements IFindListViewModel.StorageKey

    Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
        Get
            Return Me.AdressSucheVM.WindowTitle
        End Get
    End Property

#End Region

#Region "Event Handler"

    Private Sub Evt_AdressSucheVM_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case "SelectedItem"
                    If Me.RightAreaExpanded Then
                        Dim strTemp As String = String.Empty
                        Dim adr As Adresse = TryCast(Me.AdressSucheVM.FindListVM.SelectedItem, Adresse)
                        If Not IsNothing(adr) Then
                            ' The contact list is keyed by group abbreviation followed directly by
                            ' customer number; for example, K and 1001 give K1001. With no address
                            ' the key is empty.
                            strTemp = adr.AdressgruppeKuerzel & adr.KundenNr
                        End If
                        Me.APSucheVM.KundenNr = strTemp
                    End If
                    ' Runs even when collapsed, so a contact picked for one address is not kept
                    ' after another address is chosen.
                    Me.APSucheVM.FindListVM.SelectedItem = Nothing
                Case "SearchTermApplied"
                    If Me.AdressSucheVM.ExtraSettingsVM.APSuche Then
                        'Die Suche wird ausgeführt, indem der SearchTerm der APSucheVM auf den SearchTermApplied 
                        'der Adressen gesetzt wird, was genauso funktioniert, wie wenn der SearchTerm von Hand eingeben würde
                        Me.APSucheVM.FindListVM.SearchTerm = Me.AdressSucheVM.FindListVM.SearchTermApplied
                        ' When the contact list does not search as you type, the copied term is
                        ' applied explicitly here.
                        If Not Me.APSucheVM.FindListVM.SearchAsYouType Then

                            Me.APSucheVM.FindListVM.ApplySearchTerm()
                        End If
                    End If
                Case Else
                    'nichts zu tun
            End Select
        Catch ex As Exception
            ' Errors inside handlers are shown in a dialog instead of escaping into the code that
            ' raised the property change.
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_AdressSucheVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Select Case e.PropertyName
            Case WindowTitlePropertyName
                ' WindowTitle is read from the address child, so its change notification is
                ' repeated by this object for bindings on it.
                Me.OnPropertyChanged(WindowTitlePropertyName)
            Case Else
                'nichts zu tun
        End Select
    End Sub
    Private Sub Evt_AdressSucheVM_SelectionRequested(sender As Object, e As CancelEventArgs)
        ' Passes the same CancelEventArgs on, so a listener that sets Cancel affects the child's
        ' request.
        RaiseEvent SelectionRequested(Me, e)
    End Sub

    Private Sub Evt_APSucheVM_AnsprechpartnerFieldInfos_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            ' Any property change of the contact field infos reruns the address search, but only
            ' while ExtraSettingsVM.APSuche is on.
            If Me.AdressSucheVM.ExtraSettingsVM.APSuche Then
                Me.AdressSucheVM.FindListVM.ApplySearchTerm()
            End If
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub
    Private Sub Evt_APSucheVM_FindListVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Try
            Select Case e.PropertyName
                Case "SearchTermApplied"
                    ' A newly applied contact search drops the previous contact selection.
                    Me.APSucheVM.FindListVM.SelectedItem = Nothing
                Case Else
                    'nichts zu tun
            End Select
        Catch ex As Exception
            DialogService.Instance.ShowErr(ex)
        End Try
    End Sub
    Private Sub Evt_APSucheVM_SelectionRequested(sender As Object, e As CancelEventArgs)
        ' Requests from the contact list are forwarded only in contact-search mode; otherwise they
        ' are ignored.
        If Me.AnsprechpartnerSuche Then
            RaiseEvent SelectionRequested(Me, e)
        End If
    End Sub

#End Region

#Region "Konstruktor"
    Public Sub New(ByVal pDA As DataAccess, ByVal pSettings As ISettings, ByVal pstrStorageKey As String, ByVal pstrDatenbanken As String)
        Me._DA = pDA
        Me._Settings = pSettings
        ' The suffix is added only for a non-empty key, so an empty key stays empty here.
        Me._StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey), pstrStorageKey & "_AdressSucheErweitert", String.Empty)
        Me._Datenbanken = pstrDatenbanken
    End Sub
#End Region

#Region "Methoden"

    Public Sub ClearItems() Implements IFindListViewModel.ClearItems
        ' Reading AdressSucheVM first also creates the contact child if it does not exist yet.
        Me.AdressSucheVM.ClearItems()
        Me.APSucheVM.ClearItems()
    End Sub

    Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
        Me.AdressSucheVM.LoadSettings()
        Me.APSucheVM.LoadSettings()
    End Sub

    Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
        ' Both children save inside one transaction scope. Complete is reached only when both
        ' saves return, so an exception from either leaves the scope uncompleted.
        Using ts As Transactions.ITransactionScope = Transactions.TransactionScopeFactory.CreateScope()
            Me.AdressSucheVM.SaveSettings()
            Me.APSucheVM.SaveSettings()
            ts.Complete()
        End Using
    End Sub

#End Region

End Class
End Namespace
