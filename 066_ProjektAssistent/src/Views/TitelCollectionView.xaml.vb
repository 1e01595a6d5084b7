' Code-behind for a Telerik RadGridView that lists title view models. Once the view is loaded it
' wires up drag-and-drop and Messenger handlers, and it passes view-model requests for sorting,
' rebinding, selection and the visible items on to the grid. A drag from the grid selects the
' dragged row if it is not already selected, packs the view model's selected titles into a payload
' under "DragData", and announces the drag with a DragStartedMessage tagged with ViewId. Each data
' row's DragOver selects that row and sets DragOverOccured. Drop reads that flag to decide whether
' titles already in the list are inserted again at the current title's position.
Imports ProjektAssistent.ViewModels
Imports GalaSoft.MvvmLight.Messaging
Imports System.Windows.Input
Imports ProjektAssistent.Classes.Telerik
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Controls
Imports Telerik.Windows.DragDrop
Imports System.Windows
Imports System.Collections.Generic
Imports Telerik.Windows.Data
Imports ProjektAssistent.Messages
Imports ProjektAssistent.Classes

Namespace Views
    Public Class TitelCollectionView
        Inherits ViewBase

        'Declarations
        Public Shared ReadOnly ViewId As String = Guid.NewGuid.ToString.ToUpper
        ''' <summary>
        ''' Reset at each drag start and set when the drag passes over a data row. Drop ignores
        ''' titles dragged back onto this list unless this flag is set.
        ''' </summary>
        Private Property DragOverOccured As Boolean = False

        Public Sub New()
            ' This call is required by the designer.
            InitializeComponent()

        End Sub

        Private ReadOnly Property VM() As TitelCollectionViewModel
            Get
                ' CType throws if DataContext holds another type and yields Nothing if DataContext
                ' is Nothing.
                Return CType(DataContext, TitelCollectionViewModel)
            End Get
        End Property

#Region "GridView Events"
        Private Sub Evt_TitelCollectionView_Loaded(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

            Try
                ' Loaded can fire more than once, so AddEventHandlers removes each handler before
                ' adding it.
                AddEventHandlers()

                radgrdTitel.KeyboardCommandProvider = New CdKeyboardCommandProvider(radgrdTitel)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)
            End Try

        End Sub

        ''' <summary>
        ''' Attached to each data row in RowLoaded. When the payload is not a title list, the drop
        ''' effect is set to None. The hovered row's item still becomes the grid's selected item.
        ''' </summary>
        Private Sub Evt_GridViewRow_DragOver(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragEventArgs)

            Try

                If IsNothing(GetDragDropData(e)) Then
                    e.Effects = System.Windows.DragDropEffects.None
                    e.Handled = True

                End If

                Dim pTarget As GridViewRow = TryCast(sender, GridViewRow)
                If IsNothing(pTarget) Then Exit Sub

                DragOverOccured = True
                radgrdTitel.SelectedItem = pTarget.DataContext
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        ''' <summary>
        ''' Registered with handledEventsToo, so it runs even when the grid has already handled the
        ''' click. Example: a plain click in a column other than the first does not toggle anything;
        ''' the same click with Ctrl held flips IsSelected.
        ''' </summary>
        Private Sub Evt_GridViewRow_PreviewMouseLeftButtonUpEvent(sender As Object, e As MouseButtonEventArgs)

            Try
                Dim pRow As GridViewRow = TryCast(sender, GridViewRow)
                If IsNothing(pRow) Then Exit Sub

                Dim pInDragIcon As Boolean = False
                Dim pSrcElement = TryCast(e.OriginalSource, FrameworkElement)

                If Not IsNothing(pSrcElement) Then
                    ' Walks up from the clicked element to its enclosing cell; the result is
                    ' Nothing when the click landed outside any cell.
                    Dim pCell As GridViewCell = pSrcElement.ParentOfType(Of GridViewCell)()
                    If Not IsNothing(pCell) Then
                        If pCell.Column.DisplayIndex = 0 Then pInDragIcon = True
                    End If
                End If

                If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Or pInDragIcon Then ' hinzufügen

                    Dim pViewModel As TitelViewModel = TryCast(pRow.DataContext, TitelViewModel)
                    If Not IsNothing(pViewModel) Then
                        pViewModel.IsSelected = Not pViewModel.IsSelected
                    End If

                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub

#End Region

#Region "RadGridView Events"
        Private Sub Evt_radgrdTitel_CellEditEnded(sender As Object, e As GridViewCellEditEndedEventArgs) Handles radgrdTitel.CellEditEnded
            ' cell edit ended
            Keyboard.Focus(Me)
        End Sub
        Private Sub Evt_radgrdTitel_CurrentCellChanged(ByVal sender As Object, ByVal e As GridViewCurrentCellChangedEventArgs) Handles radgrdTitel.CurrentCellChanged

            Try

                ' Every move of the current cell starts editing at once; NewCell is Nothing when
                ' the current cell is cleared.
                If Not IsNothing(e.NewCell) Then radgrdTitel.BeginEdit()

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        ''' <summary>
        ''' Only data rows get drag and click handlers. Remove-then-add means a row that is loaded
        ''' again still carries each handler only once.
        ''' </summary>
        Private Sub Evt_radgrdTitel_RowLoaded(sender As Object, e As Telerik.Windows.Controls.GridView.RowLoadedEventArgs) Handles radgrdTitel.RowLoaded

            ' vermeiden das DragOver auch bei nicht geöffneten Detail-Fenstern kommt
            If TypeOf e.Row Is GridViewHeaderRow Then Exit Sub
            If TypeOf e.Row Is GridViewNewRow Then Exit Sub
            If TypeOf e.Row Is GridViewFooterRow Then Exit Sub

            Dim pRow As GridViewRow = TryCast(e.Row, GridViewRow)
            If IsNothing(pRow) Then Exit Sub

            DragDropManager.RemoveDragOverHandler(pRow, AddressOf Evt_GridViewRow_DragOver)
            DragDropManager.AddDragOverHandler(pRow, AddressOf Evt_GridViewRow_DragOver)

            e.Row.RemoveHandler(UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent))
            ' The final True also delivers mouse-up events that are already marked handled.
            e.Row.AddHandler(UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent), True)

        End Sub

#End Region

#Region "DragDrop Events"
        Private Sub Evt_radgrdTitel_DragInitialize(sender As Object, e As DragInitializeEventArgs)

            Try

                ' <<< neue Drag&Drop-Quelle >>>
                DragOverOccured = False

                ' DirectCast throws when the source is not a FrameworkElement, and the Catch below
                ' reports it. A source whose DataContext is not a title, such as a header, cancels
                ' the drag.
                Dim pItem As Object = DirectCast(e.OriginalSource, FrameworkElement).DataContext
                Dim pViewModel As TitelViewModel = TryCast(pItem, TitelViewModel)

                If IsNothing(pViewModel) Then
                    e.Cancel = True
                    Return
                End If

                radgrdTitel.CancelEdit()

                ' Example: with A and B selected, dragging C leaves only C selected and dragged,
                ' while dragging B drags both A and B.
                If Not pViewModel.IsSelected Then
                    VM.ClearSelection(True)
                    pViewModel.IsSelected = True
                End If

                'welche Items sollen übertragen werden
                Dim pPayload As Telerik.Windows.DragDrop.Behaviors.IDragPayload = Telerik.Windows.DragDrop.DragDropPayloadManager.GeneratePayload(New TitelViewModelListDragDropConverter())

                ' The key "DragData" is the first one GetDragDropData looks up.
                pPayload.SetData("DragData", VM.SelektierteTitel)
                e.Data = pPayload

                ' the library will use this visual parameter in order to visualize the drag
                e.DragVisual = New Telerik.Windows.DragDrop.DragVisual() With {
                    .Content = VM.SelektierteTitelText, .ContentTemplate = TryCast(radgrdTitel.Resources("DraggedItemTemplate"), DataTemplate)
                }
                ' The drag visual sits 15 units right of and 5 above the press point; a start at
                ' (40,10) gives (55,5).
                e.DragVisualOffset = New Point(e.RelativeStartPoint.X + 15, e.RelativeStartPoint.Y - 5)

                e.AllowedEffects = System.Windows.DragDropEffects.All

                Dim pMsg As New DragStartedMessage(Of List(Of TitelViewModel))(Me, VM.SelektierteTitel, Nothing)
                ' Only recipients registered with this view's ViewId token receive the message.
                Messenger.Default.Send(pMsg, ViewId)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        Private Sub Evt_radgrdTitel_GiveFeedback(sender As Object, e As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
            ' Marking the event handled keeps the hand cursor for the whole drag instead of the
            ' default drag cursors.
            e.SetCursor(Cursors.Hand)
            e.Handled = True
        End Sub
        Private Sub Evt_radgrdTitel_Drop(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragEventArgs)

            Try

                Dim pPayload As IList(Of TitelViewModel) = GetDragDropData(e)
                If IsNothing(pPayload) OrElse pPayload.Count = 0 Then Exit Sub

                ' Only the first payload item is tested to decide whether the drag came from this
                ' list.
                Dim contains = VM.Titel.IndexOf(pPayload(0)) >= 0
                If contains And Not DragOverOccured Then Exit Sub

                ' bei gesetztem Filter ebenso raus
                Dim HasFilter As Boolean = Not IsNothing(radgrdTitel.SortDescriptors) AndAlso radgrdTitel.SortDescriptors.Count > 0
                If contains And HasFilter Then Exit Sub

                Dim pPosition As Integer = VM.Titel.IndexOf(VM.AktuellerTitel)
                ' Foreign titles with no current title are appended; for example, with 5 titles
                ' and none current the position becomes 5. Titles from this list with no current
                ' title are dropped without change.
                If pPosition < 0 And Not contains Then pPosition = VM.Titel.Count
                If pPosition < 0 Then Exit Sub

                VM.TitelVMsEinfuegen(pPayload.ToList, pPosition)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        Private Sub Evt_radgrdTitel_DragDropCompleted(sender As Object, e As Telerik.Windows.DragDrop.DragDropCompletedEventArgs)

            Try
                ' The selection is cleared only when the completed drag started on a grid row that
                ' still carries an item.
                Dim pCancel As Boolean = True
                Dim pSrcRow As GridViewRow = TryCast(e.OriginalSource, GridViewRow)
                If Not IsNothing(pSrcRow) Then
                    If Not IsNothing(pSrcRow.Item) Then pCancel = False
                End If

                If Not pCancel Then
                    VM.ClearSelection(True)
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try


        End Sub

#End Region

#Region "Msg Events"

        Private Sub Msg_GetListControlItemsMessage(pMsg As GetListControlItemsMessage(Of TitelViewModel))

            Try
                ' Several grids may share the token, so only a request naming this grid is
                ' answered.
                If pMsg.ListControlName <> radgrdTitel.Name Then Exit Sub

                ' OfType is lazy; the grid's items are enumerated only when the requester reads
                ' ListControlItems.
                Dim pListControlItems As IEnumerable(Of TitelViewModel) = radgrdTitel.Items.OfType(Of TitelViewModel)
                pMsg.ListControlItems = pListControlItems

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        Private Sub Msg_VM_ClearSorting(pMsg As ClearSortingMessage)

            Try
                ' Clearing the sort makes internal reordering by drop possible again.
                radgrdTitel.SortDescriptors.Clear()
            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try

        End Sub
        Private Sub Msg_VM_Refresh(pMsg As RefreshMessage)

            Try
                ' Only a refresh for the "Titel" property rebinds the grid.
                If pMsg.PropertyName <> "Titel" Then Exit Sub
                radgrdTitel.Rebind()

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try


        End Sub
        Private Sub Msg_SetSelectedItem(pMsg As SetSelectedItemMessage)

            Try

                Dim pVM As TitelViewModel = TryCast(pMsg.Item, TitelViewModel)

                ' An item that is not a TitelViewModel clears the grid selection, and nothing is
                ' scrolled.
                radgrdTitel.SelectedItem = pVM
                If pMsg.ScrollIntoView And Not IsNothing(pVM) Then
                    radgrdTitel.ScrollIntoView(pVM)

                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex)

            End Try


        End Sub

#End Region

#Region "Private Functions"
        ''' <summary>
        ''' Each handler is removed before it is added, so repeated Loaded events never attach it
        ''' twice.
        ''' </summary>
        Private Sub AddEventHandlers()

            DragDropManager.RemoveDragInitializeHandler(radgrdTitel, AddressOf Evt_radgrdTitel_DragInitialize)
            DragDropManager.AddDragInitializeHandler(radgrdTitel, AddressOf Evt_radgrdTitel_DragInitialize)
            DragDropManager.RemoveGiveFeedbackHandler(radgrdTitel, AddressOf Evt_radgrdTitel_GiveFeedback)
            DragDropManager.AddGiveFeedbackHandler(radgrdTitel, AddressOf Evt_radgrdTitel_GiveFeedback)
            DragDropManager.RemoveDropHandler(radgrdTitel, AddressOf Evt_radgrdTitel_Drop)
            DragDropManager.AddDropHandler(radgrdTitel, AddressOf Evt_radgrdTitel_Drop)
            DragDropManager.RemoveDragDropCompletedHandler(radgrdTitel, AddressOf Evt_radgrdTitel_DragDropCompleted)
            DragDropManager.AddDragDropCompletedHandler(radgrdTitel, AddressOf Evt_radgrdTitel_DragDropCompleted)


            ' The Messenger handlers listen on the view model's ViewModelId token, while
            ' drag-start messages go out on this view's own ViewId.
            Messenger.Default.Unregister(Of GetListControlItemsMessage(Of TitelViewModel))(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
            Messenger.Default.Register(Of GetListControlItemsMessage(Of TitelViewModel))(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
            Messenger.Default.Unregister(Of ClearSortingMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)
            Messenger.Default.Register(Of ClearSortingMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)
            Messenger.Default.Unregister(Of RefreshMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
            Messenger.Default.Register(Of RefreshMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
            Messenger.Default.Unregister(Of SetSelectedItemMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)
            Messenger.Default.Register(Of SetSelectedItemMessage)(Me, TitelCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)

        End Sub
        ''' <summary>
        ''' The "DragData" key set in DragInitialize is tried first, then the full type name of
        ''' IList(Of TitelViewModel). The result is Nothing when neither yields a title list, and
        ''' DragOver then shows no drop effect.
        ''' </summary>
        Private Function GetDragDropData(e As Telerik.Windows.DragDrop.DragEventArgs) As IList(Of TitelViewModel)

            Dim pPayload As IList(Of TitelViewModel)
            pPayload = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, "DragData"), IList(Of TitelViewModel))

            If IsNothing(pPayload) Then
                pPayload = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, GetType(IList(Of TitelViewModel)).FullName), IList(Of TitelViewModel))

            End If

            Return pPayload

        End Function

#End Region

    End Class
End Namespace
