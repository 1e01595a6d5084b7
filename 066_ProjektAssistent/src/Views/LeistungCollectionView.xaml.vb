' Code-behind for a WPF view that shows a Telerik RadGridView (radgrdLeistungen) of
' LeistungViewModel items and forwards work to the LeistungCollectionViewModel held in
' DataContext. On Loaded it attaches drag-and-drop handlers to the grid and registers Messenger
' handlers under the view model's token, while each data row gets DragOver and mouse-up handlers
' as it loads. A drag packs the selected items into a payload and announces them under ViewId. A
' drop inserts them at the index of the view model's current item, and completion clears the
' selection. Key handling moves the current cell, keeps SelectedItem in step and opens editors,
' while messages let the view model clear sorting, rebind, query grid items or set the selection.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GalaSoft.MvvmLight.Messaging
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.DragDrop.Behaviors
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Classes.Telerik
Imports ProjektAssistent.Messages
Imports ProjektAssistent.ViewModels

Namespace Views
''' <summary>
''' Interaction logic for LeistungCollectionView.xaml
''' </summary>
Public Class LeistungCollectionView
  Inherits ViewBase


  ''' <summary>
  ''' A new upper-case GUID string is created once per type load and shared by all instances; it is
  ''' the Messenger token for DragStartedMessage, so only recipients registered with this exact
  ''' token receive it.
  ''' </summary>
  Public Shared ReadOnly ViewId As String = Guid.NewGuid.ToString.ToUpper
  ''' <summary>
  ''' Reset to False when a drag starts and set to True once the drag passes over a data row; Drop
  ''' uses it to ignore a drop of the grid's own rows that never hovered a row.
  ''' </summary>
  Private Property DragOverOccured As Boolean = False

  Private ReadOnly Property VM As LeistungCollectionViewModel
    Get
      ' Throws InvalidCastException if DataContext holds another type and returns Nothing if
      ' DataContext is Nothing; each handler's Try block turns such failures into an error dialog.
      Return CType(Me.DataContext, LeistungCollectionViewModel)
    End Get
  End Property

#Region "Events"

#Region "View"
  ''' <summary>
  ''' Attached per data row in RowLoaded. If the drag data holds no LeistungViewModel list, the drop
  ''' effect is set to None, but the hovered row is still selected and DragOverOccured is still set.
  ''' </summary>
  Private Sub Evt_GridViewRow_DragOver(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragEventArgs)
    Try
      If IsNothing(GetDragDropData(e)) Then
        e.Effects = Windows.DragDropEffects.None
        e.Handled = True
      End If
      Dim _row = TryCast(sender, GridViewRow)
      If TypeOf _row Is GridViewRow Then
        DragOverOccured = True
        radgrdLeistungen.SelectedItem = _row.DataContext
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Toggles IsSelected on the row's item when Ctrl is held or the click lands in the column at
  ''' display index 0. This builds a multi-selection in the view model independently of the grid's
  ''' own selection.
  ''' </summary>
  Private Sub Evt_GridViewRow_PreviewMouseLeftButtonUpEvent(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
    Try
      Dim _row = TryCast(sender, GridViewRow)
      If IsNothing(_row) Then Exit Sub

      Dim hasExpander As Boolean = False
      Dim _origSrc = TryCast(e.OriginalSource, FrameworkElement)
      If Not IsNothing(_origSrc) Then
        ' Walks up the visual tree from the clicked element to the cell that contains it; clicks
        ' outside any cell leave hasExpander False.
        Dim _cell = _origSrc.ParentOfType(Of GridViewCell)
        If Not IsNothing(_cell) Then
          If _cell.Column.DisplayIndex = 0 Then
            hasExpander = True
          End If
        End If
      End If

      If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Or hasExpander Then
        Dim _lstgVM = TryCast(_row.DataContext, LeistungViewModel)
        If Not IsNothing(_lstgVM) Then _lstgVM.IsSelected = Not _lstgVM.IsSelected
      End If

    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

#End Region 'View

#Region "Grid"
  ''' <summary>
  ''' Loaded can fire more than once, for example when the view is re-attached, so AddEventHandlers
  ''' removes each handler before adding it. The keyboard command provider is replaced on every
  ''' load.
  ''' </summary>
  Private Sub Evt_LeistungCollectionView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    Try
      AddEventHandlers()
      radgrdLeistungen.KeyboardCommandProvider = New ProjektAssistent.Classes.Telerik.CdKeyboardCommandProvider(radgrdLeistungen)
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Runs during tunnelling, before the grid sees the key, and only for Up, Down, PageUp and
  ''' PageDown with no modifier keys. Each case moves the current cell, copies its item into
  ''' SelectedItem so selection follows the cursor, and marks the key handled so the grid's default
  ''' navigation does not run as well. PageUp and PageDown also open the editor.
  ''' </summary>
  Private Sub Evt_LeistungCollectionView_PreviewKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.PreviewKeyDown
    Try
      With radgrdLeistungen
        If e.KeyboardDevice.Modifiers = ModifierKeys.None Then
          Select Case e.Key
            Case Key.Down
              ' Cleared first so commands queued earlier are not executed together with this move.
              .PendingCommands.Clear()
              .PendingCommands.Add(RadGridViewCommands.MoveDown)
              .ExecutePendingCommand()
              If Not IsNothing(.CurrentCellInfo) Then .SelectedItem = .CurrentCellInfo.Item
              e.Handled = True
            Case Key.Up
              .PendingCommands.Clear()
              .PendingCommands.Add(RadGridViewCommands.MoveUp)
              .ExecutePendingCommand()
              If Not IsNothing(.CurrentCellInfo) Then .SelectedItem = .CurrentCellInfo.Item
              e.Handled = True
            Case Key.PageDown
              .PendingCommands.Clear()
              .PendingCommands.Add(RadGridViewCommands.MovePageDown)
              .PendingCommands.Add(RadGridViewCommands.BeginEdit)
              .ExecutePendingCommand()
              If Not IsNothing(.CurrentCellInfo) Then .SelectedItem = .CurrentCellInfo.Item
              e.Handled = True
            Case Key.PageUp
              .PendingCommands.Clear()
              .PendingCommands.Add(RadGridViewCommands.MovePageUp)
              .PendingCommands.Add(RadGridViewCommands.BeginEdit)
              .ExecutePendingCommand()
              If Not IsNothing(.CurrentCellInfo) Then .SelectedItem = .CurrentCellInfo.Item
              e.Handled = True
          End Select
        End If
      End With
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Evt_radgrdLeistungen_CellEditEnded(sender As Object, e As GridViewCellEditEndedEventArgs) Handles radgrdLeistungen.CellEditEnded
    ' Moves keyboard focus from the closed cell editor back to the view element itself.
    Keyboard.Focus(Me)
  End Sub

  ''' <summary>
  ''' Every change to a non-null current cell, whether by mouse or by the key handling above, opens
  ''' that cell for editing at once.
  ''' </summary>
  Private Sub Evt_radgrdLeistungen_CurrentCellChanged(sender As Object, e As Telerik.Windows.Controls.GridViewCurrentCellChangedEventArgs) Handles radgrdLeistungen.CurrentCellChanged
    Try
      If Not IsNothing(e.NewCell) Then
        radgrdLeistungen.BeginEdit()
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Evt_radgrdLeistungen_RowLoaded(sender As Object, e As RowLoadedEventArgs) Handles radgrdLeistungen.RowLoaded
    ' Header, new-item and footer rows carry no LeistungViewModel, so only data rows get drag and
    ' click handlers.
    If TypeOf e.Row Is GridViewHeaderRow Then Exit Sub
    If TypeOf e.Row Is GridViewNewRow Then Exit Sub
    If TypeOf e.Row Is GridViewFooterRow Then Exit Sub

    Dim _row = TryCast(e.Row, GridViewRow)
    If Not IsNothing(_row) Then
      ' Remove-then-add keeps exactly one subscription per row, even when RowLoaded fires again
      ' for the same row container.
      DragDropManager.RemoveDragOverHandler(_row, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_GridViewRow_DragOver)) 'sicherheitshalber 
      DragDropManager.AddDragOverHandler(_row, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_GridViewRow_DragOver))
      e.Row.RemoveHandler(Windows.UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent)) 'sicherheitshalber
      e.Row.AddHandler(Windows.UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent), True) 'handledEventsToo=True
    End If

  End Sub

#Region "Drag und Drop"
  ''' <summary>
  ''' Cancels the drag when the element under the pointer has no LeistungViewModel as its
  ''' DataContext, for example a header. Dragging an unselected row replaces the selection with that
  ''' row. Dragging an already selected row carries the whole selection. Example: with A and B
  ''' selected, dragging C moves only C, while dragging B moves A and B.
  ''' </summary>
  Private Sub Evt_radgrdLeistungen_DragInitialize(ByVal sender As Object, ByVal e As DragInitializeEventArgs)
    Try
      DragOverOccured = False

      ' A non-FrameworkElement source makes CType throw; the Catch shows the error.
      Dim _obj = CType(e.OriginalSource, Windows.FrameworkElement).DataContext

      Dim _lstgVM As LeistungViewModel = TryCast(_obj, LeistungViewModel)
      If IsNothing(_lstgVM) Then
        e.Cancel = True
        Exit Sub
      End If
      ' Any open editor is cancelled, so a drag never starts while a cell is in edit mode.
      radgrdLeistungen.CancelEdit()

      If Not _lstgVM.IsSelected Then
        VM.ClearSelection(True)
        _lstgVM.IsSelected = True
      End If

      Dim _payload = DragDropPayloadManager.GeneratePayload(New LeistungViewModelListDragDropConverter)
      ' Stored under the key "DragData", which GetDragDropData reads first.
      _payload.SetData("DragData", VM.SelektierteLeistungen)
      e.Data = _payload

      e.DragVisual = New Telerik.Windows.DragDrop.DragVisual With {.Content = VM.SelektierteLeistungenText,
                                                                   .ContentTemplate = TryCast(radgrdLeistungen.Resources("DraggedItemTemplate"), DataTemplate)}
      ' Places the drag visual 15 pixels right of and 5 pixels above the point where the drag
      ' started.
      e.DragVisualOffset = New Point(e.RelativeStartPoint.X + 15, e.RelativeStartPoint.Y - 5)
      e.AllowedEffects = DragDropEffects.All

      Dim _msg As New DragStartedMessage(Of List(Of LeistungViewModel))(Me, VM.SelektierteLeistungen)
      Messenger.Default.Send(_msg, ViewId)

    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Evt_radgrdLeistungen_GiveFeedback(sender As Object, e As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
    ' Marking the event handled keeps the hand cursor for the whole drag instead of the default
    ' drag cursors.
    e.SetCursor(Cursors.Hand)
    e.Handled = True
  End Sub

  Private Sub Evt_radgrdLeistungen_Drop(sender As System.Object, e As Telerik.Windows.DragDrop.DragEventArgs)
    Try
      Dim _lstDroppedLeistungen = GetDragDropData(e)
      If IsNothing(_lstDroppedLeistungen) OrElse _lstDroppedLeistungen.Count = 0 Then Exit Sub

      ' If the first dropped item is already in Leistungen, the drop counts as a move within this
      ' grid. Such a move is ignored when no row was hovered, and also while any sort is active,
      ' because the displayed order then need not match the collection order.
      Dim _dropOnGridViewRow As Boolean = (VM.Leistungen.IndexOf(_lstDroppedLeistungen(0)) >= 0)
      If _dropOnGridViewRow And Not DragOverOccured Then Exit Sub

      Dim _checkSort As Boolean = Not IsNothing(radgrdLeistungen.SortDescriptors) AndAlso radgrdLeistungen.SortDescriptors.Count > 0
      If _dropOnGridViewRow And _checkSort Then Exit Sub

      ' The insertion point is the current item's position. Example: with three items, no current
      ' item and items dragged in from elsewhere, _i becomes 3 and they are appended. The same
      ' case for an internal move exits without change.
      Dim _i As Integer = VM.Leistungen.IndexOf(VM.AktuelleLeistung)
      If _i < 0 And Not _dropOnGridViewRow Then _i = VM.Leistungen.Count 'bei Neueinfügen des ersten Arbeitsgangs ist '_i' < 0
      If _i < 0 Then Exit Sub

      VM.LeistungenVMsEinfuegen(_lstDroppedLeistungen.ToList, _i)

    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Evt_radgrdLeistungen_DragDropCompleted(sender As System.Object, e As Telerik.Windows.DragDrop.DragDropCompletedEventArgs)
    Try
      ' Runs after every drag that this grid initialised, whether or not a drop happened, so no
      ' items remain selected.
      VM.ClearSelection(True)
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub
#End Region 'Drag und Drop

#End Region 'Grid

#End Region 'Events

#Region "Messenger"

  Private Sub Msg_GetListControlItemsMessage(ByVal pMsg As GetListControlItemsMessage(Of LeistungViewModel))
    Try
      ' Answers only queries that name this grid. The result follows the grid's displayed order,
      ' and because OfType is deferred it is evaluated only when the receiver enumerates it.
      If pMsg.ListControlName = radgrdLeistungen.Name Then
        Dim listControlItems = radgrdLeistungen.Items.OfType(Of LeistungViewModel)
        pMsg.ListControlItems = listControlItems
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Msg_VM_ClearSorting(pMsg As Messages.ClearSortingMessage)
    Try
      ' With no sort descriptors left, Drop accepts moves within the grid again.
      radgrdLeistungen.SortDescriptors.Clear()
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Msg_VM_Refresh(ByVal pMsg As RefreshMessage)
    Try
      ' Refresh messages for any other property are ignored.
      If pMsg.PropertyName = "Leistungen" Then
        radgrdLeistungen.Rebind()
      End If
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  Private Sub Msg_SetSelectedItem(ByVal pMsg As SetSelectedItemMessage)
    Try
      ' A message item that is not a LeistungViewModel becomes Nothing and clears the grid
      ' selection; scrolling is done only for a valid item.
      Dim _tmp = TryCast(pMsg.Item, LeistungViewModel)
      radgrdLeistungen.SelectedItem = _tmp
      If pMsg.ScrollIntoView And Not IsNothing(_tmp) Then radgrdLeistungen.ScrollIntoView(_tmp)
    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

#End Region 'Messenger

#Region "private"

  ''' <summary>
  ''' Called on every Loaded. Unregister or remove with the same delegate before each add, so
  ''' repeated loads never double a subscription. All Messenger handlers use
  ''' LeistungCollectionViewModel.ViewModelId as their token, so only messages sent with that token
  ''' reach this view.
  ''' </summary>
  Private Sub AddEventHandlers()
    Try
      DragDropManager.RemoveDragInitializeHandler(radgrdLeistungen, New DragInitializeEventHandler(AddressOf Evt_radgrdLeistungen_DragInitialize)) 'sicherheitshalber
      DragDropManager.AddDragInitializeHandler(radgrdLeistungen, New DragInitializeEventHandler(AddressOf Evt_radgrdLeistungen_DragInitialize))
      DragDropManager.RemoveGiveFeedbackHandler(radgrdLeistungen, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf Evt_radgrdLeistungen_GiveFeedback))
      DragDropManager.AddGiveFeedbackHandler(radgrdLeistungen, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf Evt_radgrdLeistungen_GiveFeedback))
      DragDropManager.RemoveDropHandler(radgrdLeistungen, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_radgrdLeistungen_Drop))
      DragDropManager.AddDropHandler(radgrdLeistungen, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_radgrdLeistungen_Drop))
      DragDropManager.RemoveDragDropCompletedHandler(radgrdLeistungen, New DragDropCompletedEventHandler(AddressOf Evt_radgrdLeistungen_DragDropCompleted))
      DragDropManager.AddDragDropCompletedHandler(radgrdLeistungen, New DragDropCompletedEventHandler(AddressOf Evt_radgrdLeistungen_DragDropCompleted))

      Messenger.Default.Unregister(Of RefreshMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
      Messenger.Default.Register(Of RefreshMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)

      Messenger.Default.Unregister(Of ClearSortingMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)
      Messenger.Default.Register(Of ClearSortingMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)

      Messenger.Default.Unregister(Of GetListControlItemsMessage(Of LeistungViewModel))(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
      Messenger.Default.Register(Of GetListControlItemsMessage(Of LeistungViewModel))(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)

      Messenger.Default.Unregister(Of SetSelectedItemMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)
      Messenger.Default.Register(Of SetSelectedItemMessage)(Me, LeistungCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)

    Catch ex As Exception
      DialogService.Instance.ShowErr(ex)
    End Try
  End Sub

  ''' <summary>
  ''' Reads the list stored under "DragData" by this grid's own drags, then falls back to the key
  ''' named after the list type's full name. It returns Nothing when neither key holds an IList(Of
  ''' LeistungViewModel); DragOver and Drop rely on that Nothing to reject foreign data.
  ''' </summary>
  Private Function GetDragDropData(e As Telerik.Windows.DragDrop.DragEventArgs) As IList(Of LeistungViewModel)
    Dim _lstVMs As IList(Of LeistungViewModel) = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, "DragData"), IList(Of LeistungViewModel))
    If IsNothing(_lstVMs) Then _lstVMs = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, GetType(IList(Of LeistungViewModel)).FullName), IList(Of LeistungViewModel))
    Return _lstVMs
  End Function

#End Region 'private

End Class 'LeistungCollectionView
End Namespace
