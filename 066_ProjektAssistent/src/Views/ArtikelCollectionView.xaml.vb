' Code-behind for a WPF view that shows article view models in a Telerik RadGridView and handles
' keyboard navigation, marker toggling, drag and drop, and requests from its view model. On
' Loaded, it attaches the drag-drop handlers and MvvmLight messenger registrations; each is
' removed before it is added, so a repeated Loaded does not register it twice. A drag packs the
' view model's marked articles into a payload and announces the start under this view's ViewId
' token. DragOver records that a row was crossed and selects it. Drop inserts the articles at the
' position of the current article, and completion clears all markers.
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Xml.Linq
Imports Common.Interfaces
Imports GalaSoft.MvvmLight.Command
Imports GalaSoft.MvvmLight.Messaging
Imports PABaseLib
Imports PABaseLib.UserControls
Imports PABaseLib.ViewModel
Imports ProjektAssistent.Classes
Imports ProjektAssistent.Classes.Telerik
Imports ProjektAssistent.Commands
Imports ProjektAssistent.DataModel
Imports ProjektAssistent.Messages
Imports ProjektAssistent.UserControls
Imports ProjektAssistent.ViewModels
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports Telerik.Windows.Documents.FormatProviders.Rtf
Imports Telerik.Windows.DragDrop
Imports Telerik.Windows.DragDrop.Behaviors
Imports ProjektAssistent.Messages.MessageBase
Imports PABaseLib.Classes
Imports ProjektAssistent.DataModel.SQL


Namespace Views

    Public Class ArtikelCollectionView
        Inherits ViewBase

        ''' <summary>
        ''' Generated once per process and shared by every instance of this view; it is used as the
        ''' messenger token for messages this view sends, such as DragStartedMessage.
        ''' </summary>
        Public Shared ReadOnly ViewId As String = Guid.NewGuid.ToString.ToUpper

        ''' <summary>
        ''' Reset at each DragInitialize and set once the pointer passes over a data row; Drop uses
        ''' it to ignore an internal drag that never left its starting point, which is effectively
        ''' just a click.
        ''' </summary>
        Private Property DragOverOccured As Boolean = False

        ''' <summary>
        ''' Returns the DataContext converted to the view model type, so every handler that uses VM
        ''' depends on the DataContext being an ArtikelCollectionViewModel.
        ''' </summary>
        Private ReadOnly Property VM As ArtikelCollectionViewModel
            Get
                Return DataContext
            End Get
        End Property

#Region "Events..."


        ''' <summary>
        ''' Replaces the grid's keyboard handling with a custom command provider in addition to
        ''' attaching the handlers; errors are shown in a dialog instead of being thrown.
        ''' </summary>
        Private Sub Evt_ArtikelCollectionView_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles MyBase.Loaded
            Try
                AddEventHandlers()
                radgrdArtikel.KeyboardCommandProvider = New CdKeyboardCommandProvider(radgrdArtikel)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Handles only the unmodified Up, Down, PageUp and PageDown keys. Each one runs grid
        ''' commands through PendingCommands, then syncs SelectedItem to the row of the new current
        ''' cell and marks the key handled so the grid's default reaction does not move a second
        ''' time. PageUp and PageDown also queue BeginEdit; for Up and Down, the CurrentCellChanged
        ''' handler starts editing instead.
        ''' </summary>
        Private Sub Evt_ArtikelCollectionView_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
            Try
                Dim grd As RadGridView = radgrdArtikel
                If e.KeyboardDevice.Modifiers = ModifierKeys.None Then
                    Select Case e.Key
                        Case Key.Down
                            ' Clearing first ensures that only the commands queued here are
                            ' executed by ExecutePendingCommand.
                            grd.PendingCommands.Clear()
                            grd.PendingCommands.Add(RadGridViewCommands.MoveDown)
                            grd.ExecutePendingCommand()
                            If Not IsNothing(grd.CurrentCellInfo) Then
                                grd.SelectedItem = grd.CurrentCellInfo.Item
                            End If
                            e.Handled = True

                        Case Key.Up
                            grd.PendingCommands.Clear()
                            grd.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MoveUp)
                            grd.ExecutePendingCommand()
                            If Not IsNothing(grd.CurrentCellInfo) Then
                                grd.SelectedItem = grd.CurrentCellInfo.Item
                            End If
                            e.Handled = True

                        Case Key.PageDown
                            grd.PendingCommands.Clear()
                            grd.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MovePageDown)
                            grd.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.BeginEdit)
                            grd.ExecutePendingCommand()
                            If Not IsNothing(grd.CurrentCellInfo) Then
                                grd.SelectedItem = grd.CurrentCellInfo.Item
                            End If
                            e.Handled = True

                        Case Key.PageUp
                            grd.PendingCommands.Clear()
                            grd.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.MovePageUp)
                            grd.PendingCommands.Add(Telerik.Windows.Controls.RadGridViewCommands.BeginEdit)
                            grd.ExecutePendingCommand()
                            If Not IsNothing(grd.CurrentCellInfo) Then
                                grd.SelectedItem = grd.CurrentCellInfo.Item
                            End If
                            e.Handled = True
                    End Select
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' When the payload holds no article list, the drop effect is set to None, but the row
        ''' under the pointer is still flagged and selected. Drop later reads the insert position
        ''' from VM.AktuellerArtikel.
        ''' </summary>
        Private Sub Evt_GridViewRow_DragOver(sender As Object, e As Telerik.Windows.DragDrop.DragEventArgs)
            Try
                If IsNothing(GetDragDropData(e)) Then
                    e.Effects = DragDropEffects.None
                    e.Handled = True
                End If
                Dim row As GridViewRow = TryCast(sender, GridViewRow)
                If row Is Nothing Then
                    Exit Sub
                End If
                DragOverOccured = True
                radgrdArtikel.SelectedItem = row.DataContext

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Toggles the IsSelected marker, which is separate from the grid's SelectedItem. This
        ''' happens on Ctrl-click anywhere in the row, or on a plain click in the column currently
        ''' displayed first (DisplayIndex 0).
        ''' </summary>
        Private Sub Evt_GridViewRow_PreviewMouseLeftButtonUpEvent(sender As Object, e As MouseButtonEventArgs)
            ' Bei Ctrl-Click kann eine Zelle markiert werden.
            ' Sehr nützlich bei einer größeren Anzahl von Artikeln: Der/die Artikel hier bis zum/zu den situationsgerechten markieren,
            ' dann direkt zu den anderen Artikeln springen, welche ebenfalls markiert werden sollen und mit STRG-Click markieren.
            ' Zur Not sogar mit SHIFT arbeiten!
            Try
                Dim row As GridViewRow = TryCast(sender, GridViewRow)
                If IsNothing(row) Then
                    Exit Sub
                End If
                Dim onKey = False
                Dim fe As FrameworkElement = TryCast(e.OriginalSource, FrameworkElement)
                If Not IsNothing(fe) Then
                    ' The click target can be any element inside a cell template, so the visual
                    ' tree is walked up to the enclosing cell to find its column.
                    Dim oCell = fe.ParentOfType(Of GridViewCell)()
                    If Not IsNothing(oCell) Then
                        If oCell.Column.DisplayIndex = 0 Then
                            onKey = True
                        End If
                    End If
                End If
                If (Keyboard.Modifiers.HasFlag(ModifierKeys.Control) Or onKey) Then
                    ' Marker toggeln
                    Dim oVM = TryCast(row.DataContext, ArtikelViewModel)
                    If Not IsNothing(oVM) Then
                        oVM.IsSelected = Not oVM.IsSelected
                    End If
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' After an edit ends, keyboard focus moves to the view itself, away from the closed cell
        ''' editor.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_CellEditEnded(sender As Object, e As GridViewCellEditEndedEventArgs) Handles radgrdArtikel.CellEditEnded
            Keyboard.Focus(Me)
        End Sub


        ''' <summary>
        ''' Starts editing on every new current cell, so moving with the arrow keys in
        ''' PreviewKeyDown always lands in edit mode.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_CurrentCellChanged(sender As Object, e As GridViewCurrentCellChangedEventArgs) Handles radgrdArtikel.CurrentCellChanged
            ' Vorgehensweise von Telerik
            Try
                If Not IsNothing(e.NewCell) Then
                    radgrdArtikel.BeginEdit()
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Header, new and footer rows carry no article and get no handlers. RowLoaded can fire
        ''' again for the same row container, so each handler is removed before it is added, which
        ''' keeps exactly one handler per row.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_RowLoaded(sender As Object, e As Telerik.Windows.Controls.GridView.RowLoadedEventArgs) Handles radgrdArtikel.RowLoaded
            If TypeOf e.Row Is GridViewHeaderRow Then
                Exit Sub
            End If
            If TypeOf e.Row Is GridViewNewRow Then
                Exit Sub
            End If
            If TypeOf e.Row Is GridViewFooterRow Then
                Exit Sub
            End If
            Dim row = TryCast(e.Row, GridViewRow)
            If Not IsNothing(row) Then
                DragDropManager.RemoveDragOverHandler(row, AddressOf Evt_GridViewRow_DragOver)
                DragDropManager.AddDragOverHandler(row, AddressOf Evt_GridViewRow_DragOver)
                ' Für das Selektieren von Zeilen bei Ctrl-Click
                e.Row.RemoveHandler(UIElement.PreviewMouseLeftButtonUpEvent, CType(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent, MouseButtonEventHandler))
                ' The final True registers for handled events too, so the marker toggle still runs
                ' when a cell or its editor has already handled the mouse-up.
                e.Row.AddHandler(UIElement.PreviewMouseLeftButtonUpEvent, CType(AddressOf Evt_GridViewRow_PreviewMouseLeftButtonUpEvent, MouseButtonEventHandler), True)
            End If
        End Sub


        ''' <summary>
        ''' Drags whose origin has no ArtikelViewModel as DataContext are cancelled. If the pressed
        ''' row is not marked, all markers are cleared and only that row is marked; otherwise the
        ''' whole marked set is dragged. Example: with A and B marked, dragging C moves only C,
        ''' while dragging B moves A and B.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_DragInitialize(sender As Object, e As DragInitializeEventArgs)
            ' Voraussetzung: IsDragDropEnabled = True im GridView
            Try
                DragOverOccured = False
                Dim data = CType(e.OriginalSource, FrameworkElement).DataContext
                Dim ovm = TryCast(data, ArtikelViewModel)
                If IsNothing(ovm) Then
                    e.Cancel = True
                    Exit Sub
                End If
                ' Cancels any open cell edit so that the editor does not stay active during the
                ' drag.
                radgrdArtikel.CancelEdit()
                If Not ovm.IsSelected Then
                    ' Selektion löschen
                    VM.ClearSelection(True)
                    ovm.IsSelected = True
                End If
                ' The list is stored under the key "DragData", which is the first key
                ' GetDragDropData tries when the payload comes back in DragOver and Drop.
                Dim payload As IDragPayload = DragDropPayloadManager.GeneratePayload(New ArtikelViewModelListDragDropConverter())
                payload.SetData("DragData", VM.SelektierteArtikel)
                e.Data = payload
                e.DragVisual = New DragVisual() With {.Content = VM.SelektierteArtikelText,
                                                      .ContentTemplate = TryCast(radgrdArtikel.Resources("DraggedItemTemplate"), DataTemplate)}
                ' Places the drag visual 15 pixels right of and 5 pixels above the point where the
                ' drag started.
                e.DragVisualOffset = New Point(e.RelativeStartPoint.X + 15, e.RelativeStartPoint.Y - 5)
                e.AllowedEffects = DragDropEffects.All
                ' Sent with this view's ViewId as the token, so only recipients registered for
                ' that token receive the list of dragged articles.
                Dim m = New DragStartedMessage(Of List(Of ArtikelViewModel))(Me, VM.SelektierteArtikel, Nothing)
                Messenger.Default.Send(m, ViewId)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        Private Sub Evt_radgrdArtikel_GiveFeedback(sender As Object, e As Telerik.Windows.DragDrop.GiveFeedbackEventArgs)
            e.SetCursor(Cursors.Hand)
            e.Handled = True
        End Sub


        ''' <summary>
        ''' mitKlick is True when the first dragged article is already in VM.Artikel, meaning the
        ''' drag started in this grid. An internal drop is ignored if no row was crossed, or if the
        ''' grid is sorted, because a sorted row position does not match the list index.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_Drop(sender As Object, e As Telerik.Windows.DragDrop.DragEventArgs)
            Try
                Dim artList = GetDragDropData(e)
                If IsNothing(artList) OrElse artList.Count = 0 Then
                    Exit Sub
                End If
                Dim mitKlick As Boolean = VM.Artikel.IndexOf(artList(0)) >= 0
                If mitKlick And Not DragOverOccured Then
                    Exit Sub
                End If
                Dim bSorted = Not IsNothing(radgrdArtikel.SortDescriptors) AndAlso radgrdArtikel.SortDescriptors.Count > 0
                If mitKlick And bSorted Then
                    Exit Sub
                End If
                ' The insert index is the position of the current article. Example: an external
                ' drop of 2 articles onto a list of 5 with no current article gives index 5, so
                ' they are appended; an internal drop with no current article is ignored.
                Dim index = VM.Artikel.IndexOf(VM.AktuellerArtikel)
                If index < 0 And Not mitKlick Then
                    index = VM.Artikel.Count
                End If
                If index < 0 Then
                    Exit Sub
                End If
                VM.ArtikelVMsEinfuegen(artList.ToList, index)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Clears all markers once the drag operation completes, so the next drag starts from an
        ''' unmarked list.
        ''' </summary>
        Private Sub Evt_radgrdArtikel_DragDropCompleted(sender As Object, e As DragDropCompletedEventArgs)
            ' Drop erfolgreich ausgeführt
            Try
                VM.ClearSelection(True)

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


#End Region ' Events


#Region "Messages..."

        ''' <summary>
        ''' Several controls may receive this request under the same token, so only the one whose
        ''' name matches answers. The answer is written into the message itself, and it uses the
        ''' grid's Items, so the articles arrive in the order currently shown.
        ''' </summary>
        Private Sub Msg_GetListControlItemsMessage(ByVal pMsg As GetListControlItemsMessage(Of ArtikelViewModel))
            Dim aListControlItems As IEnumerable(Of ArtikelViewModel)
            Try
                If pMsg.ListControlName = radgrdArtikel.Name Then
                    aListControlItems = radgrdArtikel.Items.OfType(Of ArtikelViewModel)()
                    pMsg.ListControlItems = aListControlItems
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Lets the view model remove the grid's sorting; Drop rejects internal moves while any
        ''' sort descriptor is present.
        ''' </summary>
        Private Sub Msg_VM_ClearSorting(ByVal pMsg As ClearSortingMessage)
            Try
                radgrdArtikel.SortDescriptors.Clear()

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Rebinds the grid only when the refresh concerns the Artikel collection; other property
        ''' names are ignored.
        ''' </summary>
        Private Sub Msg_VM_Refresh(ByVal pMsg As RefreshMessage)
            Try
                If pMsg.PropertyName = NameOf(VM.Artikel) Then
                    radgrdArtikel.Rebind()
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub


        ''' <summary>
        ''' Sets the grid selection from the view model. A non-article item gives a Nothing
        ''' selection, and the grid scrolls only when asked to and when an article was found.
        ''' </summary>
        Private Sub Msg_SetSelectedItem(ByVal pMsg As SetSelectedItemMessage)
            Dim fItem As ArtikelViewModel
            Try
                fItem = TryCast(pMsg.Item, ArtikelViewModel)
                radgrdArtikel.SelectedItem = fItem
                If pMsg.ScrollIntoView And Not IsNothing(fItem) Then
                    radgrdArtikel.ScrollIntoView(fItem)
                End If

            Catch ex As Exception
                DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            End Try
        End Sub

#End Region ' Messages


#Region "Tools..."

        ''' <summary>
        ''' Drag-drop handlers are attached to the grid itself, and messages are received under the
        ''' view model's shared ViewModelId token. Each registration is removed first, which makes
        ''' repeated Loaded events harmless.
        ''' </summary>
        Private Sub AddEventHandlers()
            ' Drag and Drop
            DragDropManager.RemoveDragInitializeHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_DragInitialize)
            DragDropManager.AddDragInitializeHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_DragInitialize)
            DragDropManager.RemoveGiveFeedbackHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_GiveFeedback)
            DragDropManager.AddGiveFeedbackHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_GiveFeedback)
            DragDropManager.RemoveDropHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_Drop)
            DragDropManager.AddDropHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_Drop)
            DragDropManager.RemoveDragDropCompletedHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_DragDropCompleted)
            DragDropManager.AddDragDropCompletedHandler(radgrdArtikel, AddressOf Evt_radgrdArtikel_DragDropCompleted)

            ' ViewModel-Messages
            Messenger.Default.Unregister(Of GetListControlItemsMessage(Of ArtikelViewModel))(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
            Messenger.Default.Register(Of GetListControlItemsMessage(Of ArtikelViewModel))(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_GetListControlItemsMessage)
            Messenger.Default.Unregister(Of ClearSortingMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)
            Messenger.Default.Register(Of ClearSortingMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_ClearSorting)
            Messenger.Default.Unregister(Of RefreshMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
            Messenger.Default.Register(Of RefreshMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_VM_Refresh)
            Messenger.Default.Unregister(Of SetSelectedItemMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)
            Messenger.Default.Register(Of SetSelectedItemMessage)(Me, ArtikelCollectionViewModel.ViewModelId, AddressOf Msg_SetSelectedItem)
        End Sub


        ''' <summary>
        ''' Tries the "DragData" key set in DragInitialize first, then a format named after the full
        ''' list type. It returns Nothing when neither is present, which Drop and DragOver treat as
        ''' having no article data.
        ''' </summary>
        Private Function GetDragDropData(e As Telerik.Windows.DragDrop.DragEventArgs) As IList(Of ArtikelViewModel)
            Dim retList As IList(Of ArtikelViewModel)
            retList = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, "DragData"), IList(Of ArtikelViewModel))
            If IsNothing(retList) Then
                retList = TryCast(DragDropPayloadManager.GetDataFromObject(e.Data, GetType(IList(Of ArtikelViewModel)).FullName), IList(Of ArtikelViewModel))
            End If
            Return retList
        End Function

#End Region ' Tools

    End Class

End Namespace
