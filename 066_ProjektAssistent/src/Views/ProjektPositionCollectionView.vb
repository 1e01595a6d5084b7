Imports ProjektAssistent.ViewModels
Imports System.Runtime.InteropServices.Marshal
Imports ProjektAssistent.Messages
Imports System.Windows
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Telerik.Windows.DragDrop
Imports GalaSoft.MvvmLight.Messaging
Imports Common.Interfaces

Namespace Views
	''' <summary>
	''' Code-behind for the position grid. It handles drag and drop of selected rows, keyboard
	''' navigation, editing on cell change, and replies to view-model messages.
	''' </summary>
	Public Class ProjektPositionCollectionView

		''' <summary>
		''' Created once per process from a new GUID, so it differs on every start and must not be
		''' stored.
		''' </summary>
		Public Shared ReadOnly ViewId As String = System.Guid.NewGuid.ToString.ToUpper

		''' <summary> Wird benötigt, damit es umgekehrt zu keiner Endlosschleife kommt, wenn 
		''' in der ItemsSource eine SortDescripton eingetragen wird. </summary>
		Private Property DragOverOccured As Boolean = False

#Region "Properties"

		''' <summary>
		''' Nothing while no DataContext is set. A DataContext of another type throws
		''' InvalidCastException, which the handlers' Catch blocks turn into an error dialog.
		''' </summary>
		Private ReadOnly Property VM As ProjektPositionCollectionViewModel
			Get
				Return CType(Me.DataContext, ProjektPositionCollectionViewModel)
			End Get
		End Property

#End Region

#Region "Events"

#Region "Drop"

#Region "Drag Over"
		''' <summary>
		''' Registered per row in RowLoaded, so sender is the row under the cursor, not the grid.
		''' </summary>
		Private Sub Evt_GridViewRow_DragOver(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragEventArgs)

			Try
				Dim lstDraggeditems As IList(Of ProjektPositionViewModel)
				Dim bIsOriginItem As Boolean

				' Daten zum Ziehen holen
				lstDraggeditems = GetDragDropData(e)

				' Prüfen, dass was selektiert ist
				If IsNothing(lstDraggeditems) OrElse lstDraggeditems.Count = 0 Then
					' Without a payload of positions the drop is refused and the cursor shows no
					' effect.
					e.Effects = DragDropEffects.None
					e.Handled = True
					Return
				End If

				' Es wird auf die GridViewRow ein DragOver ausgelöst, d.h. sender enhält die GridViewRow
				' Diese muss evt. ausgeklappt werden
				Dim grdRow As Telerik.Windows.Controls.GridView.GridViewRow = TryCast(sender, Telerik.Windows.Controls.GridView.GridViewRow)
				' Senders that are not rows leave DragOverOccured unchanged, so Drop still treats
				' the drag as not having reached a row.
				If grdRow Is Nothing Then
					Return
				End If

				' Read by Drop: rows of this grid are only inserted after at least one row has
				' received DragOver.
				DragOverOccured = True

				' Testen, ob die Zeile von einer gefilterten Anode ist
				bIsOriginItem = VM.ProjektPositionen.IndexOf(lstDraggeditems.Item(0)) >= 0

				' Same condition as in Drop, which then takes the insert index from
				' VM.AktuelleProjektPosition; change both together.
				If bIsOriginItem Or Not VM.NurNeuePosAnzeigen Then
					' In der View wird die Zeile selektiert, in der der Maus-Cursor momentan positioniert ist. Dies führt muss in Telerik.Windows.Controls.DataControl.SelectedItem eingetragen werden.
					radgrdProjektPos.SelectedItem = grdRow.DataContext
				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
			End Try

		End Sub

		''' <summary> Muss überschrieben werden, damit bei Betätigung der CTRL-Taste oder durch einfachen Klick auf die Zeilenwahlzelle, das Property Selected der Zeile gesetzt wird. 
		''' Die View passt das Property Selected eines ViewModels automatisch an, wenn in der View der Datensatz selektiert wird.
		''' Wird das Property Selected in einem ViewModel geändert, dann wird ein 
		''' AbstractSelectionViewModel<Datentyp des zu selektierenden Objekts> an die View gesendet, die dann in der Message-Callback-Methode das Property Selected im ViewModel ändert.
		''' </summary>
		Private Sub Evt_GridViewRow_PreviewMouseLeftButtonUpEvent(ByVal sender As Object, ByVal e As MouseButtonEventArgs)

			Try
				Dim grdRow As Telerik.Windows.Controls.GridView.GridViewRow
				Dim bIsRowSelector As Boolean
				Dim org As FrameworkElement
				Dim grdCell As Telerik.Windows.Controls.GridView.GridViewCell
				Dim posVM As ProjektPositionViewModel

				grdRow = TryCast(sender, Telerik.Windows.Controls.GridView.GridViewRow)
				If IsNothing(grdRow) Then Return

				bIsRowSelector = False

				' Prüfen, ob in die Zeilenwahlzelle geklickt wurde
				org = TryCast(e.OriginalSource, FrameworkElement)

				If Not IsNothing(org) Then
					grdCell = org.ParentOfType(Of Telerik.Windows.Controls.GridView.GridViewCell)

					If Not IsNothing(grdCell) Then

						' Display index 0 is the first visible column (Nr in the XAML), so
						' reordering columns moves the selector cell.
						If grdCell.Column.DisplayIndex = 0 Then
							bIsRowSelector = True
						End If
					End If
				End If

				' Prüfen, ob CTRL-Taste gedrückt ist
				If Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Or bIsRowSelector Then
					' Property Selected umschalten
					posVM = TryCast(grdRow.DataContext, ProjektPositionViewModel)

					' Runs even when the grid already handled the click, because the handler is
					' added with handledEventsToo.
					If Not IsNothing(posVM) Then
						posVM.IsSelected = Not posVM.IsSelected
					End If
				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

#End Region

		Private Sub Evt_ProjektPositionCollectionView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

			Try
				' Loaded can fire more than once; AddEventHandlers removes each handler before
				' adding it again.
				AddEventHandlers()

				' ------------------------------------------------------------------------------------
				' Damit die Tastatur funktioniert, KeyboardCommandProvider setzen
				' ------------------------------------------------------------------------------------
				radgrdProjektPos.KeyboardCommandProvider = New Classes.Telerik.CdKeyboardCommandProvider(radgrdProjektPos)

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		Private Sub Evt_ProjektPositionCollectionView_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.PreviewKeyDown

			Try
				Dim rgdProjPos As RadGridView

				rgdProjPos = Me.radgrdProjektPos

				''' ------------------------------------------------------------------------------------------------------
				''' So wird die Tastatur behandelt
				'''
				''' http://docs.telerik.com/devtools/wpf/controls/radgridview/radgridview-overview
				''' http://docs.telerik.com/devtools/wpf/controls/radgridview/main/out-of-the-box-functionality
				''' ------------------------------------------------------------------------------------------------------
				If e.KeyboardDevice.Modifiers = ModifierKeys.None Then

					' Only unmodified keys are taken over; Shift or Ctrl combinations keep the
					' grid's default behaviour.
					Select Case e.Key

						Case Key.Down ' Zeile nach unten
							' Clearing first keeps commands queued earlier from running along with
							' this key.
							rgdProjPos.PendingCommands.Clear()
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MoveDown)
							rgdProjPos.ExecutePendingCommand()

							' Keeps the selected row on the row of the current cell after the
							' move.
							If Not IsNothing(rgdProjPos.CurrentCellInfo) Then
								rgdProjPos.SelectedItem = rgdProjPos.CurrentCellInfo.Item
							End If

							' Marks the key as handled so the grid does not move a second time.
							e.Handled = True

						Case Key.Up ' Zeile nach oben
							rgdProjPos.PendingCommands.Clear()
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MoveUp)
							rgdProjPos.ExecutePendingCommand()

							If Not IsNothing(rgdProjPos.CurrentCellInfo) Then
								rgdProjPos.SelectedItem = rgdProjPos.CurrentCellInfo.Item
							End If

							e.Handled = True

						' Page keys also queue BeginEdit so the target cell opens in edit mode.
						Case Key.PageDown
							rgdProjPos.PendingCommands.Clear()
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MovePageDown)
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.BeginEdit)
							rgdProjPos.ExecutePendingCommand()

							If Not IsNothing(rgdProjPos.CurrentCellInfo) Then
								rgdProjPos.SelectedItem = rgdProjPos.CurrentCellInfo.Item
							End If

							e.Handled = True

						Case Key.PageUp

							rgdProjPos.PendingCommands.Clear()
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MovePageUp)
							rgdProjPos.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.BeginEdit)
							rgdProjPos.ExecutePendingCommand()

							If Not IsNothing(rgdProjPos.CurrentCellInfo) Then
								rgdProjPos.SelectedItem = rgdProjPos.CurrentCellInfo.Item
							End If

							e.Handled = True

					End Select

				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		''' <summary> Activiert die Zelle im RadGridView zum Editieren. 
		''' Dies muss gemacht werden, wenn das Datenobjekt im Grid editiert wird. </summary>
		Private Sub Evt_radgrdProjektPos_CurrentCellChanged(sender As Object, e As Telerik.Windows.Controls.GridViewCurrentCellChangedEventArgs) Handles radgrdProjektPos.CurrentCellChanged

			Try

				' Prüfen, ob Zellinformationen vorliegen
				If Not IsNothing(e.NewCell) Then
					' Die Zelle, die in der View durch Mausklick selektiert wurde, im Edit-Modus anzeigen
					radgrdProjektPos.BeginEdit()
				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		Private Sub Evt_radgrdProjektPos_CellEditEnded(sender As Object, e As Telerik.Windows.Controls.GridViewCellEditEndedEventArgs) Handles radgrdProjektPos.CellEditEnded

			' Dieser Code ist notwendig, damit nach der Änderung einer Stringzelle der Focus in der View bleibt, sonst geht Tastatur nicht Up/Down
			Keyboard.Focus(Me)

		End Sub

		''' <summary> Trägt die Eventhandler für DragOver und PreviewMouseLeftButtonUp in eine geladene Datenzeile ein. </summary>
		Private Sub Evt_radgrdProjektPos_RowLoaded(sender As Object, e As Telerik.Windows.Controls.GridView.RowLoadedEventArgs) Handles radgrdProjektPos.RowLoaded

			' Prüfen, dass die Row keine HeaderRow, NewRow oder FooterRow ist.
			If TypeOf e.Row Is Telerik.Windows.Controls.GridView.GridViewHeaderRow Then
				Return

			ElseIf TypeOf e.Row Is Telerik.Windows.Controls.GridView.GridViewNewRow Then
				Return

			ElseIf TypeOf e.Row Is Telerik.Windows.Controls.GridView.GridViewFooterRow Then
				Return

			End If

			' Row kinds other than GridViewRow end here. Rows are reused while scrolling, so
			' RowLoaded can hit the same row again. Removing first works because delegates for the
			' same method and target compare equal.
			Dim rowItem As Telerik.Windows.Controls.GridView.GridViewRow = TryCast(e.Row, Telerik.Windows.Controls.GridView.GridViewRow)

			' Row muss existieren
			If IsNothing(rowItem) Then Return

			' Falls Row bereits verwendet wurde, Eventhandler entfernen um sicherzustellen, dass Event nicht doppelt eingetragen wird.
			DragDropManager.RemoveDragOverHandler(rowItem, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_GridViewRow_DragOver))

			' Eventhandler einfügen.
			DragDropManager.AddDragOverHandler(rowItem, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_GridViewRow_DragOver))

			' Falls PreviewMouseLeftButtonUp bereits verwendet wurde, Eventhandler entfernen um sicherzustellen, dass Event nicht doppelt eingetragen wird.
			e.Row.RemoveHandler(UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent))

			' Eventhandler einfügen.
			' Der Eventhandler wird auch aufgerufen, wenn das Event bereits als behandelt markiert ist.
			e.Row.AddHandler(UIElement.PreviewMouseLeftButtonUpEvent, New MouseButtonEventHandler(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent), True)

		End Sub

#End Region

#Region "Drag und Drop"

		Private Sub Evt_radgrdProjektPos_DragInitialize(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragInitializeEventArgs)

			Try
				Dim oData As Object
				Dim dragDropPayload As Telerik.Windows.DragDrop.Behaviors.IDragPayload
				Dim oVM As ProjektPositionViewModel

				' Reset on each drag start; set again only by a row's DragOver.
				DragOverOccured = False

				oData = CType(e.OriginalSource, System.Windows.FrameworkElement).DataContext

				' Prüfen, dass es sich um ein ProjektPositionsViewModel handelt.
				oVM = TryCast(oData, ProjektPositionViewModel)

				' Drags that do not start on a position, for example from the header, are
				' cancelled.
				If IsNothing(oVM) Then
					e.Cancel = True
					Return
				End If

				' Falls in RadGridView in einer Zelle noch editiert wird, Edit beenden. Wichtig sonst wird in die darunterliegende Zelle 
				' auch der Text gedragt.
				Me.radgrdProjektPos.CancelEdit()

				' Falls das aktuell ausgewählte ProjektPositionsViewModel nicht selektiert ist, die Selektion aufheben und dann setzen.
				If Not oVM.IsSelected Then
					' A drag from an unselected row moves only that row; a drag from a selected
					' row moves the whole selection.
					VM.ClearSelection(True)
					oVM.IsSelected = True
				End If

				' Initialisieren des DragDropPayload Objektes
				dragDropPayload = Telerik.Windows.DragDrop.DragDropPayloadManager.GeneratePayload(Nothing)

				' The key must match the first lookup in GetDragDropData.
				dragDropPayload.SetData("DragData", VM.SelektierteProjektPositionen)
				e.Data = dragDropPayload
				e.DragVisual = New Telerik.Windows.DragDrop.DragVisual With {.Content = VM.SelektierteProjektPositionenText, .ContentTemplate = (TryCast(radgrdProjektPos.Resources("DraggedItemTemplate"), DataTemplate))}
				' Places the visual beside the cursor: a start point of (40, 10) gives an offset
				' of (55, 5).
				e.DragVisualOffset = New Point(e.RelativeStartPoint.X + 15, e.RelativeStartPoint.Y - 5)

				' No effect is narrowed here; Drop decides whether anything is inserted.
				e.AllowedEffects = DragDropEffects.All

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		Private Sub Evt_radgrdProjektPos_GiveFeedback(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)

			Try
				e.SetCursor(Cursors.Hand)
				' Handled keeps the default drag cursors from replacing the hand.
				e.Handled = True

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		Private Sub Evt_radgrdProjektPos_Drop(ByVal sender As Object, ByVal e As Telerik.Windows.DragDrop.DragEventArgs)

			Try
				Dim lstDraggeditems As IList(Of ProjektPositionViewModel)
				Dim bIsOriginItem As Boolean
				Dim nInsertIX As Integer

				' Daten zum Ziehen holen
				lstDraggeditems = GetDragDropData(e)

				' Prüfen, dass was selektiert ist
				If IsNothing(lstDraggeditems) OrElse lstDraggeditems.Count = 0 Then
					Return
				End If

				' Testen, ob die Zeile von einem gefilterten Anode ist
				bIsOriginItem = VM.ProjektPositionen.IndexOf(lstDraggeditems.Item(0)) >= 0

				' Own rows are only moved when the cursor passed over a row during this drag.
				If bIsOriginItem And Not DragOverOccured Then
					Return

				End If

				' Starting at -1 means that no successful lookup leads to no insert.
				nInsertIX = -1

				If bIsOriginItem Or Not VM.NurNeuePosAnzeigen Then
					nInsertIX = VM.ProjektPositionen.IndexOf(VM.AktuelleProjektPosition)

				End If

				' Only rows from elsewhere fall back to VM.DropTarget, for example when
				' NurNeuePosAnzeigen is set and the first lookup was skipped.
				If nInsertIX < 0 And Not bIsOriginItem Then
					nInsertIX = VM.ProjektPositionen.IndexOf(VM.DropTarget)
				End If

				If nInsertIX < 0 Then
					Return
				End If

				' ToList passes a copy, not the selection collection put into the payload in
				' DragInitialize.
				VM.ProjektPositionenVMsEinfuegen(lstDraggeditems.ToList, nInsertIX, True)

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try


		End Sub

#End Region

#End Region

#Region "Messages"

		Private Sub Msg_SetSelectedItem(ByVal pMsg As ProjektAssistent.Messages.SetSelectedItemMessage)

			Try
				Dim collVM As ProjektPositionCollectionViewModel
				Dim VMItem As ProjektPositionViewModel

				' The token is shared by all instances of the view model, so messages from any
				' other instance are ignored.
				If Not pMsg.Sender Is Me.VM Then Return

				collVM = TryCast(pMsg.Sender, ProjektPositionCollectionViewModel)
				VMItem = TryCast(pMsg.Item, ProjektPositionViewModel)

				' A null item, or one that is not a position, clears the grid selection.
				Me.radgrdProjektPos.SelectedItem = VMItem

				If pMsg.ScrollIntoView And Not IsNothing(VMItem) Then
					Me.radgrdProjektPos.ScrollIntoView(VMItem)
				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		''' <summary> Bewirkt ein Refresh des Grids. </summary>
		''' <param name="pMsg"> Die Refresh-Message des ViewModels. </param>
		Private Sub Msg_VM_Refresh(ByVal pMsg As ProjektAssistent.Messages.RefreshMessage)

			Try
				' Other property names leave the grid untouched.
				If pMsg.PropertyName = "ProjektPositionen" Then
					Me.radgrdProjektPos.Rebind()
				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

		Private Sub Msg_GetListControlItemsMessage(ByVal pMsg As GetListControlItemsMessage(Of ProjektPositionViewModel))

			Try
				If Not pMsg.Sender Is Me.VM Then Return

				' Prüfen ob das Valuelisting für das gewünschte Control ausgefüllt werden kann
				' Man kann sicherheitshalber den Namen des ListControls übermitteln und prüfen
				If pMsg.ListControlName = Me.radgrdProjektPos.Name Then
					Dim PosItems As IEnumerable(Of ProjektPositionViewModel)

					' Items follows the grid's CompOrder sort. OfType is evaluated lazily, so the
					' receiver sees the grid's state at the time it enumerates.
					PosItems = Me.radgrdProjektPos.Items.OfType(Of ProjektPositionViewModel)

					pMsg.ListControlItems = PosItems

				End If

			Catch ex As Exception
				Classes.DialogService.Instance.ShowErr(ex, "", MsgButton.OK)

			End Try

		End Sub

#End Region

#Region "Methods"

		''' <summary>
		''' Each handler and registration is removed before it is added, so repeated calls keep
		''' exactly one. Messages are received only when sent with the ViewModelId token.
		''' </summary>
		Private Sub AddEventHandlers()

			DragDropManager.RemoveDragInitializeHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.DragInitializeEventHandler(AddressOf Evt_radgrdProjektPos_DragInitialize))
			DragDropManager.AddDragInitializeHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.DragInitializeEventHandler(AddressOf Evt_radgrdProjektPos_DragInitialize))

			DragDropManager.RemoveGiveFeedbackHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf Evt_radgrdProjektPos_GiveFeedback))
			DragDropManager.AddGiveFeedbackHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.GiveFeedbackEventHandler(AddressOf Evt_radgrdProjektPos_GiveFeedback))

			DragDropManager.RemoveDropHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_radgrdProjektPos_Drop))
			DragDropManager.AddDropHandler(Me.radgrdProjektPos, New Telerik.Windows.DragDrop.DragEventHandler(AddressOf Evt_radgrdProjektPos_Drop))

			' Messages
			Messenger.Default.Unregister(Of RefreshMessage)(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
			Messenger.Default.Register(Of RefreshMessage)(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)

			Messenger.Default.Unregister(Of SetSelectedItemMessage)(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)
			Messenger.Default.Register(Of SetSelectedItemMessage)(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)

			Messenger.Default.Unregister(Of GetListControlItemsMessage(Of ProjektPositionViewModel))(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
			Messenger.Default.Register(Of GetListControlItemsMessage(Of ProjektPositionViewModel))(Me, ProjektPositionCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)

		End Sub

		''' <summary>
		''' Looks up the payload first under the key set in DragInitialize, then under the list
		''' type's full name. Returns Nothing when neither holds an IList of positions.
		''' </summary>
		Private Function GetDragDropData(ByVal e As Telerik.Windows.DragDrop.DragEventArgs) As IList(Of ProjektPositionViewModel)
			Dim lstDraggeditems As IList(Of ProjektPositionViewModel)

			' Daten zum Ziehen holen
			lstDraggeditems = TryCast(Telerik.Windows.DragDrop.DragDropPayloadManager.GetDataFromObject(e.Data, "DragData"), IList(Of ProjektPositionViewModel))

			If IsNothing(lstDraggeditems) Then
				lstDraggeditems = TryCast(Telerik.Windows.DragDrop.DragDropPayloadManager.GetDataFromObject(e.Data, GetType(IList(Of ProjektPositionViewModel)).FullName), IList(Of ProjektPositionViewModel))
			End If

			Return lstDraggeditems

		End Function

#End Region

	End Class

End Namespace
