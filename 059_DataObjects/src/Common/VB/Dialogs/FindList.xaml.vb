' Shows a modal search-and-select window over an IFindListViewModel and returns the items the user
' chose. The shared ShowFindList overloads build a FindListUserControlViewModel from raw items and
' field infos when needed, size and optionally parent the window, show it with ShowDialog and then
' read the result. The Cancel flag starts True and is cleared only by ApplySelection once at least
' one item is selected, so closing the window any other way yields an empty list. A selection can
' be confirmed through the Übernehmen command or the view model's SelectionRequested event, and
' both paths go through ApplySelection.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces
Imports Common.VB.UserControls.FindListUserControl

Namespace Common.VB.Dialogs

Public Class FindList
    Inherits ModalInteropWindow

    Implements IViewStateManagerClient

#Region "Private Members"
    Private _AbbrechenCommand As New Telerik.Windows.Controls.DelegateCommand(AddressOf Cmd_Abbrechen)
    ''' <summary>
    ''' Stays True unless ApplySelection succeeds; callers read it after ShowDialog to tell a
    ''' confirmed selection from an abort.
    ''' </summary>
    Private _Cancel As Boolean = True

    Private _VSM As Common.VB.Classes.ViewStateManager.ViewStateManager

    Private _ÜbernehmenCommand As New Telerik.Windows.Controls.DelegateCommand(AddressOf Cmd_Übernehmen)
#End Region

#Region "Properties & Commands"
    Public ReadOnly Property AbbrechenCommand As Telerik.Windows.Controls.DelegateCommand
        Get
            Return _AbbrechenCommand
        End Get
    End Property

    Public Property Cancel As Boolean
        Get
            Return _Cancel
        End Get
        Set(value As Boolean)
            _Cancel = value
        End Set
    End Property

    Public ReadOnly Property SelectedItems As List(Of Object)
        Get
            ' A confirmed selection is copied into a new list; after an abort the caller gets an
            ' empty list instead of whatever the view model still has selected.
            If Not _Cancel Then
                Return VM.SelectedItems.ToList()
            Else
                Return New List(Of Object)
            End If
        End Get
    End Property

    Public Property VM As IFindListViewModel
        Get
            ' The view model lives in DataContext; the getter returns Nothing when the context is
            ' not an IFindListViewModel.
            Return TryCast(DataContext, IFindListViewModel)
        End Get
        Set(value As IFindListViewModel)
            ' The handler is detached from the old view model before the context is replaced and
            ' attached to the new one, so only the current view model can confirm this window.
            If Not IsNothing(VM) Then RemoveHandler VM.SelectionRequested, AddressOf Evt_VM_SelectionRequested
            DataContext = value
            If Not IsNothing(VM) Then AddHandler VM.SelectionRequested, AddressOf Evt_VM_SelectionRequested
        End Set
    End Property

    Private ReadOnly Property IViewStateManagerClient_VSM As Common.VB.Classes.ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
        Get
            ' Created on first access and reused afterwards; this reads VM, so the view model must
            ' be set before the manager is requested. Without a storage key the manager holds no
            ' view state.
            If IsNothing(_VSM) Then
                _VSM = New Common.VB.Classes.ViewStateManager.ViewStateManager

                If Not String.IsNullOrEmpty(VM.StorageKey) Then
                    _VSM.ViewStates.Add(New WindowViewState(VM.StorageKey, VM.Settings))
                End If
            End If

            Return _VSM
        End Get
    End Property

    Public ReadOnly Property ÜbernehmenCommand As Telerik.Windows.Controls.DelegateCommand
        Get
            Return _ÜbernehmenCommand
        End Get
    End Property
#End Region

#Region "Commands"
    Private Sub Cmd_Abbrechen(pObj As Object)
        Try
            ' Closing here leaves Cancel True, so the caller receives an empty list.
            Me.Close()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Cmd_Übernehmen(pObj As Object)
        Try
            Call Me.ApplySelection()
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Construction and Destruction"
    Public Sub New()
        Call Me.InitializeComponent()
    End Sub
#End Region

#Region "Event Handlers"
    Private Sub Evt_FindList_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            ' Turns off Telerik touch handling globally when the window loads; any failure is
            ' ignored, so the window still opens.
            Telerik.Windows.Input.Touch.TouchManager.IsTouchEnabled = False
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Evt_VM_SelectionRequested(sender As Object, e As CancelEventArgs)
        Try
            Call Me.ApplySelection()
            ' Reports back to the view model whether the request was refused: after an empty
            ' selection Cancel is still True, so e.Cancel becomes True and the window stays open.
            e.Cancel = Me.Cancel
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
#End Region

#Region "Methods"
    Private Sub ApplySelection()
        ' An empty selection shows a hint and returns without closing, keeping Cancel True so the
        ' user can pick again.
        If Me.VM.SelectedItems.Count = 0 Then
            MessageBox.Show("Bitte wählen Sie einen Eintrag aus.", "Auswahl...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
            Exit Sub
        End If

        ' Cancel must be cleared before Close so that SelectedItems and the caller see the
        ' confirmed state.
        _Cancel = False
        Me.Close()
    End Sub

    Public Shared Function ShowFindList(plisItemsSource As List(Of Object), plisFieldInfos As List(Of FieldInfo), pstrTitle As String, penuSelectionMode As SelectionMode, pbolDisplayGrouping As Boolean, pstrSuchbegriff As String, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolDisplayHighlighting As Boolean = False, Optional pstrStorageKey As String = "", Optional pSettings As ISettings = Nothing, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
        ' Passing 0 as the parent handle means no owner window is set, because ModalInteropWindow
        ' parents only on a non-zero handle.
        Return FindList.ShowFindList(0, plisItemsSource, plisFieldInfos, pstrTitle, penuSelectionMode, pbolDisplayGrouping, pstrSuchbegriff, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolDisplayHighlighting, pstrStorageKey, pSettings, pbolShowWindowIcon)
    End Function

    Public Shared Function ShowFindList(pDataContext As IFindListViewModel, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
        Return FindList.ShowFindList(0, pDataContext, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolShowWindowIcon)
    End Function

    Public Shared Function ShowFindList(pintHwndParent As Integer, pDataContext As IFindListViewModel, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
        Try
            ' VM is assigned first in the initializer, which wires SelectionRequested before the
            ' window is shown; a non-zero handle parents the window immediately.
            Dim lviwFindList As New FindList() With {.VM = pDataContext, .HwndParent = pintHwndParent, .SynchronizeParentWindowState = pbolSynchronizeParentWindowState}

            With lviwFindList
                ' Zero or negative sizes fall back to a 600-high by 1024-wide window.
                .Height = If(pintHeight > 0, pintHeight, 600)
                .Width = If(pintWidth > 0, pintWidth, 1024)

                ' The info panel is collapsed when no info text is given.
                .stpInfotext.Visibility = If(Not String.IsNullOrEmpty(pstrInfotext), Visibility.Visible, Visibility.Collapsed)
                .txbInfotext.Text = If(Not String.IsNullOrEmpty(pstrInfotext), pstrInfotext, "")
            End With

            If pbolShowWindowIcon Then
                Dim lasmCodex As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
                Dim lstrAsmName As String = If(Not IsNothing(lasmCodex), lasmCodex.GetName().Name, "")

                ' The icon is loaded as a pack resource from the executing assembly, so the image
                ' must be compiled into that assembly at this path.
                If Not String.IsNullOrEmpty(lstrAsmName) Then lviwFindList.Icon = New System.Windows.Media.Imaging.BitmapImage(New Uri(String.Format("pack://application:,,,/{0};component/common/dialogs/findlist/graphics/search_16.png", lstrAsmName)))
            End If


            ' Blocks until the window closes through a command, SelectionRequested or the title
            ' bar.
            lviwFindList.ShowDialog()

            If lviwFindList.Cancel Then
                Return New List(Of Object)
            Else
                Return lviwFindList.SelectedItems
            End If
        Catch ex As Exception
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of Object)
        End Try
    End Function

    Public Shared Function ShowFindList(pintHwndParent As Integer, plisItemsSource As List(Of Object), plisFieldInfos As List(Of FieldInfo), pstrTitle As String, penuSelectionMode As SelectionMode, pbolDisplayGrouping As Boolean, pstrSuchbegriff As String, Optional pstrInfotext As String = "", Optional pintWidth As Integer = 0, Optional pintHeight As Integer = 0, Optional pbolSynchronizeParentWindowState As Boolean = False, Optional pbolDisplayHighlighting As Boolean = False, Optional pstrStorageKey As String = "", Optional pSettings As ISettings = Nothing, Optional pbolShowWindowIcon As Boolean = False) As List(Of Object)
        Try
            ' An empty search term becomes Nothing; search-as-you-type is always on and the
            ' highlighting option is always displayed, while highlighting itself follows the
            ' caller's flag.
            Dim lDataContext As New FindListUserControlViewModel(pSettings, pstrStorageKey) With {.FieldInfos = plisFieldInfos,
                                                                                                 .Items = plisItemsSource,
                                                                                                 .SelectionMode = penuSelectionMode,
                                                                                                 .DisplayGrouping = pbolDisplayGrouping,
                                                                                                 .SearchTerm = If(String.IsNullOrEmpty(pstrSuchbegriff), Nothing, pstrSuchbegriff),
                                                                                                 .SearchAsYouType = True,
                                                                                                 .DisplaySearchAsYouType = True,
                                                                                                 .HighlightingEnabled = pbolDisplayHighlighting,
                                                                                                 .DisplayHighlighting = True,
                                                                                                 .Title = pstrTitle}
            ' Saved settings are loaded only when the view model reports a storage key, and this
            ' happens before the window exists.
            If Not String.IsNullOrEmpty(lDataContext.StorageKey) Then Call lDataContext.LoadSettings()
            Return FindList.ShowFindList(pintHwndParent, lDataContext, pstrInfotext, pintWidth, pintHeight, pbolSynchronizeParentWindowState, pbolShowWindowIcon)
        Catch ex As Exception
            ' Errors are shown in a message box and the caller receives an empty list, the same as
            ' after a cancel.
            Call CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of Object)
        End Try
    End Function
#End Region
End Class
End Namespace
