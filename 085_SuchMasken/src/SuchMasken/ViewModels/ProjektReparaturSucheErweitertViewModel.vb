' Combines a project/repair search with a dependent position search behind one find-list view
' model. Both child view models are built on first access with the same data access, settings and
' a storage key suffixed for this combined view, and this class subscribes to their events. While
' the position pane is expanded, each selection change in the project/repair list reloads
' positions for that entry; collapsing the pane empties the position list. Search terms applied in
' the upper list can be copied into the position search. Clear, load and save calls go to both
' children, and saving runs inside one transaction scope.
Imports System.ComponentModel
Imports System.Transactions
Imports Common.VB.Classes
Imports Common.VB.Classes.Transactions
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl
Imports SuchMasken.Classes

Namespace SuchMasken.ViewModels

    Public Class ProjektReparaturSucheErweitertViewModel
        Inherits PropertyChangedBase
        Implements IFindListViewModel

        ''' <summary>
        ''' Raised again with this object as sender but the same CancelEventArgs instance, so a
        ''' handler that sets Cancel changes the args the child sees.
        ''' </summary>
        Public Event SelectionRequested As EventHandler(Of CancelEventArgs) Implements IFindListViewModel.SelectionRequested

        ''' <summary>
        ''' Names passed to OnPropertyChanged; WindowTitlePropertyName is also compared with the
        ''' child's own change notifications.
        ''' </summary>
        Public Const PosSucheExpandedPropertyName = "PosSucheExpanded"
        Public Const PosSucheVMPropertyName = "PosSucheVM"
        Public Const PosSucheExpanderHeaderPropertyName = "PosSucheExpanderHeader"
        Public Const ProjektReparaturSucheVMPropertyName = "ProjektReparaturSucheVM"
        Public Const WindowTitlePropertyName = "WindowTitle"

        Private _DA As DataAccess
        Private _PosSucheExpanded As Boolean = False
        Private _PosSucheVM As PositionsSucheViewModel
        Private _ProjektReparaturSucheVM As ProjektReparaturSucheViewModel
        Private _Settings As ISettings
        Private _StorageKey As String

#Region "Properties"

        Public ReadOnly Property DA As DataAccess
            Get
                Return _DA
            End Get
        End Property

        Public ReadOnly Property ExtraButtonsVM As ProjektReparaturSucheExtraButtonsViewModel
            Get
                ' Reading this property creates the project/repair child view model if it does not
                ' exist yet.
                Return ProjektReparaturSucheVM.ExtraButtonsVM
            End Get
        End Property

        Public Property PosSucheExpanded As Boolean
            Set
                ' Acts only on a real change, so setting the same value twice neither reloads nor
                ' clears positions.
                If Value <> _PosSucheExpanded Then
                    _PosSucheExpanded = Value

                    If _PosSucheExpanded Then
                        ' The field is already True here, which the SelectedItem handler checks
                        ' before it loads positions.
                        Dim objTempSelItem = ProjektReparaturSucheVM.FindListVM.SelectedItem

                        ' Setting SelectedItem to Nothing and then back signals a "SelectedItem"
                        ' change even though the selection ends up the same, so positions for the
                        ' current entry load as soon as the pane opens.
                        ProjektReparaturSucheVM.FindListVM.SelectedItem = Nothing
                        ProjektReparaturSucheVM.FindListVM.SelectedItem = objTempSelItem
                    Else
                        ' Positions are discarded on collapse and are loaded again the next time
                        ' the pane expands.
                        PosSucheVM.FindListVM.Items = New List(Of Position)
                    End If

                    OnPropertyChanged(PosSucheExpandedPropertyName)
                    ' The header text depends on the expanded state, so it is refreshed along with
                    ' it.
                    OnPropertyChanged(PosSucheExpanderHeaderPropertyName)
                End If
            End Set
            Get
                Return _PosSucheExpanded
            End Get
        End Property

        ''' <summary>
        ''' Expanded gives an empty header. Collapsed with ProjektReparaturWahl False,
        ''' ReparaturSuche True and ProjektSuche False gives "Reparatur-Positionen". Any other
        ''' combination, for example both searches True, gives "Projekt-Positionen".
        ''' </summary>
        Public ReadOnly Property PosSucheExpanderHeader As String
            Get
                If PosSucheExpanded Then
                    Return String.Empty
                ElseIf _
                    ((Not ProjektReparaturSucheVM.ProjektReparaturWahl) And (ProjektReparaturSucheVM.ReparaturSuche) And
                     Not ProjektReparaturSucheVM.ProjektSuche) Then
                    Return "Reparatur-Positionen"
                Else
                    Return "Projekt-Positionen"
                End If
            End Get
        End Property

        Public ReadOnly Property PosSucheVM As PositionsSucheViewModel
            Get
                ' Created on first access and set up to show the search term with
                ' search-as-you-type, without filter, grouping or user selection.
                If IsNothing(_PosSucheVM) Then
                    _PosSucheVM = New PositionsSucheViewModel(DA, Settings, StorageKey)

                    With _PosSucheVM
                        .FindListVM.ExtraSettingsVM = New PlatzhalterViewModel() With { .Height = 15 }
                        .FindListVM.SearchTerm = String.Empty
                        .FindListVM.IsFilterEnabled = False
                        .FindListVM.CanUserSelect = False
                        .FindListVM.SelectionMode = System.Windows.Controls.SelectionMode.Single
                        .FindListVM.DisplaySearchTerm = True
                        .FindListVM.DisplaySearchAsYouType = True
                        .FindListVM.DisplayGrouping = False
                        .FindListVM.DisplayHighlighting = False
                        .FindListVM.HighlightingEnabled = True
                    End With

                    ' The handler is attached inside the Nothing check, so it is attached only
                    ' once for the lifetime of this instance.
                    AddHandler _PosSucheVM.FindListVM.PropertyChanged, AddressOf Evt_PosSucheVM_FindListVM_PropertyChanged
                End If

                Return _PosSucheVM
            End Get
        End Property

        Public ReadOnly Property ProjektReparaturSucheVM As ProjektReparaturSucheViewModel
            Get
                If IsNothing(_ProjektReparaturSucheVM) Then
                    ' The same lazy pattern applies here; three handlers link the child's title,
                    ' header inputs, selection and search term to this class.
                    _ProjektReparaturSucheVM = New ProjektReparaturSucheViewModel(DA, Settings, StorageKey)

                    AddHandler _ProjektReparaturSucheVM.PropertyChanged, AddressOf Evt_ProjektReparaturSucheVM_PropertyChanged
                    AddHandler _ProjektReparaturSucheVM.SelectionRequested,
                               AddressOf Evt_ProjektReparaturSucheVM_SelectionRequested
                    AddHandler _ProjektReparaturSucheVM.FindListVM.PropertyChanged,
                               AddressOf Evt_ProjektReparaturSucheVM_FindListVM_PropertyChanged
                End If

                Return _ProjektReparaturSucheVM
            End Get
        End Property

        Public ReadOnly Property SelectedItems As ObjectModel.ObservableCollection(Of Object) Implements IFindListViewModel.SelectedItems
            Get
                Return ProjektReparaturSucheVM.SelectedItems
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

        Public ReadOnly Property WindowTitle As String Implements IFindListViewModel.WindowTitle
            Get
                Return ProjektReparaturSucheVM.WindowTitle
            End Get
        End Property

#End Region

#Region "Event-Handlers"

        Private Sub Evt_PosSucheVM_FindListVM_PropertyChanged(ByVal sender As Object,
                                                              ByVal e As PropertyChangedEventArgs)
            Try
                Select Case e.PropertyName
                    Case "SearchTermApplied"
                        ' Applying a new position search term clears the current position
                        ' selection.
                        PosSucheVM.FindListVM.SelectedItem = Nothing
                End Select
            Catch ex As Exception
                ' Exceptions are shown in an error dialog instead of propagating back to the code
                ' that raised the event.
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub

        Private Sub Evt_ProjektReparaturSucheVM_FindListVM_PropertyChanged(ByVal sender As Object,
                                                                           ByVal e As PropertyChangedEventArgs)
            Try
                Select Case e.PropertyName
                    Case "SelectedItem"
                        If PosSucheExpanded Then
                            Dim objProjektReparatur = TryCast(ProjektReparaturSucheVM.FindListVM.SelectedItem,
                                                              ProjektReparatur)

                            ' With no entry selected, or one without PrjNr, LoadItems receives the
                            ' fixed arguments "|", False and 0.
                            If IsNothing(objProjektReparatur) OrElse
                               String.IsNullOrEmpty(objProjektReparatur.PrjNr) Then
                                PosSucheVM.LoadItems("|", False, 0)
                            Else
                                ' The second argument is True when the selected entry has a
                                ' Reparatur, and AktVariante selects the variant.
                                PosSucheVM.LoadItems(objProjektReparatur.PrjNr,
                                                     Not IsNothing(objProjektReparatur.Reparatur),
                                                     objProjektReparatur.AktVariante)
                            End If
                        End If
                    Case "SearchTermApplied"
                        ' Only with PosBezSuche on is the applied upper search term copied into
                        ' the position search; ApplySearchTerm is called explicitly only when
                        ' SearchAsYouType is off.
                        If ProjektReparaturSucheVM.ExtraSettingsVM.PosBezSuche Then
                            PosSucheVM.FindListVM.SearchTerm = ProjektReparaturSucheVM.FindListVM.SearchTermApplied
                            If Not PosSucheVM.FindListVM.SearchAsYouType Then PosSucheVM.FindListVM.ApplySearchTerm()
                        End If
                End Select
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub

        Private Sub Evt_ProjektReparaturSucheVM_PropertyChanged(ByVal sender As Object,
                                                                ByVal e As PropertyChangedEventArgs)
            ' There is no exception handling here, unlike the FindListVM handlers.
            Select Case e.PropertyName
                Case WindowTitlePropertyName
                    OnPropertyChanged(WindowTitlePropertyName)
                ' These three child properties feed PosSucheExpanderHeader, so a change in any of
                ' them refreshes the header.
                Case "ProjektReparaturWahl", "ProjektSuche",
                    "ReparaturSuche"
                    OnPropertyChanged(PosSucheExpanderHeaderPropertyName)
            End Select
        End Sub

        Private Sub Evt_ProjektReparaturSucheVM_SelectionRequested(ByVal sender As Object,
                                                                   ByVal e As System.ComponentModel.CancelEventArgs)
            RaiseEvent SelectionRequested(Me, e)
        End Sub

#End Region

#Region "Konstruktor(en)"

        Public Sub New(ByVal pDA As DataAccess, ByVal pSettings As ISettings, ByVal pstrStorageKey As String)
            _DA = pDA
            _Settings = pSettings
            ' Example: "Main" becomes "Main_ProjektReparaturSucheErweitert", while Nothing or an
            ' empty key stays empty. The children are not created here; they are created on first
            ' property access.
            _StorageKey = If(Not String.IsNullOrEmpty(pstrStorageKey),
                             pstrStorageKey & "_ProjektReparaturSucheErweitert",
                             String.Empty)
        End Sub

#End Region

#Region "Method(s)"

        Public Sub ClearItems() Implements IFindListViewModel.ClearItems
            ' Calling these methods creates either child if it has not been created yet; the
            ' project/repair child is always handled first.
            ProjektReparaturSucheVM.ClearItems()

            PosSucheVM.ClearItems()
        End Sub

        Public Sub LoadSettings() Implements IFindListViewModel.LoadSettings
            ProjektReparaturSucheVM.LoadSettings()

            PosSucheVM.LoadSettings()
        End Sub

        Public Sub SaveSettings() Implements IFindListViewModel.SaveSettings
            ' Complete is reached only after both saves return, so if either save throws, the
            ' scope is disposed without being completed and the saves are not committed together.
            Using objTRC = TransactionScopeFactory.CreateScope()
                ProjektReparaturSucheVM.SaveSettings()

                PosSucheVM.SaveSettings()

                objTRC.Complete()
            End Using
        End Sub

#End Region

    End Class

End Namespace
