' Restores and stores an element's view state through the view state manager it exposes, driven by
' the element's life-cycle events. Setting the attached Attach property to True creates a helper,
' hooks it to the element and keeps it in a shared list. A window is minimized at source
' initialization, gets its state restored once content renders and then returns to its earlier
' state. Other elements restore on their first Loaded and hook their host window's Closing. A
' close that is not cancelled unhooks the window handlers, stores the state and drops the helper.
Imports System.ComponentModel
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.ViewStateManager
Imports Common.VB.Interfaces

Namespace Common.VB.AttachedProperties
	Public NotInheritable Class ViewStateManagerClientBehavior

#Region " Attach "

		Public Shared ReadOnly AttachProperty As DependencyProperty =
						DependencyProperty.RegisterAttached("Attach", GetType(Boolean), GetType(ViewStateManagerClientBehavior), New PropertyMetadata(False, AddressOf Evt_Attached))

		Private Shared Sub Evt_Attached(sender As DependencyObject, e As DependencyPropertyChangedEventArgs)

			' Only a change to True does anything; setting the property back to False leaves the
			' existing helper and its handlers in place.
			If e.NewValue Then

				Dim element As FrameworkElement = sender

				Dim helper As New VSMCBHelper
				helper.Attach(element)
				' The shared list keeps the helper referenced until its window closes.
				_VSMCBHelpers.Add(helper)

			End If

		End Sub

		Public Shared Function GetAttach(dp As DependencyObject) As Boolean
			Return dp.GetValue(AttachProperty)
		End Function

		Public Shared Sub SetAttach(dp As DependencyObject, value As Boolean)
			dp.SetValue(AttachProperty, value)
		End Sub

#End Region

		''' <summary>
		''' Shared by all attached elements; an entry leaves only when a Closing handler finishes
		''' without cancellation.
		''' </summary>
		Private Shared _VSMCBHelpers As New List(Of VSMCBHelper)

		Private Class VSMCBHelper

			Private _AssociatedObject As FrameworkElement
			Private _WindowStateBeforeMinimize As WindowState = WindowState.Normal

			Private ReadOnly Property AssociatedObject As FrameworkElement
				Get
					Return _AssociatedObject
				End Get
			End Property

			Private Sub Evt_FrameworkElement_Loaded(sender As Object, e As RoutedEventArgs)

				Try

					Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_FrameworkElement_Loaded", TraceEventType.Verbose, "")

					' Unhooked at once, so a later reload of the element does not restore its
					' state again.
					RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded

					' If the element has no hosting window, GetWindow yields Nothing and the next
					' line throws; the catch only logs it, so nothing is restored.
					Dim wnd = Window.GetWindow(AssociatedObject)

					RemoveHandler wnd.Closing, AddressOf Evt_Window_Closing
					AddHandler wnd.Closing, AddressOf Evt_Window_Closing

					' The element must implement IViewStateManagerClient, otherwise the cast
					' throws and the error is only logged.
					Dim vsmClient = DirectCast(AssociatedObject, IViewStateManagerClient)
					vsmClient.VSM.RestoreViewState(AssociatedObject)

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				End Try
			End Sub

			Private Sub Evt_Window_Closing(sender As Object, e As CancelEventArgs)

				Try

					Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_Closing", TraceEventType.Verbose, "")

					' When an earlier Closing handler has cancelled, nothing is stored and all
					' handlers stay, so a later close attempt runs this again.
					If e.Cancel Then
						Exit Sub
					End If

					Dim wnd As Window = sender
					RemoveHandler wnd.Closing, AddressOf Evt_Window_Closing
					RemoveHandler wnd.ContentRendered, AddressOf Evt_Window_ContentRendered
					RemoveHandler wnd.SourceInitialized, AddressOf Evt_Window_SourceInitialized
					RemoveHandler wnd.StateChanged, AddressOf Evt_Window_StateChanged

					Dim vsmClient = DirectCast(AssociatedObject, IViewStateManagerClient)
					' Only a window that has a WindowViewState is moved out of Minimized, so the
					' stored state is the one it had before minimizing.
					If TypeOf AssociatedObject Is Window And vsmClient.VSM.ViewStates.OfType(Of WindowViewState).Count > 0 Then
						If DirectCast(AssociatedObject, Window).WindowState = WindowState.Minimized Then
							DirectCast(AssociatedObject, Window).WindowState = _WindowStateBeforeMinimize
						End If
					End If
					vsmClient.VSM.StoreViewState(AssociatedObject)

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				Finally
					' Runs even after a logged exception, so the helper is dropped whenever the
					' close goes ahead.
					If Not (e.Cancel) Then
						_VSMCBHelpers.Remove(Me)
					End If
				End Try
			End Sub

			Private Sub Evt_Window_ContentRendered(sender As Object, e As EventArgs)

				Try

					Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_ContentRendered", TraceEventType.Verbose, "")

					Dim wnd As Window = sender

					Dim vsmClient = DirectCast(wnd, IViewStateManagerClient)
					vsmClient.VSM.RestoreViewState(wnd)

					' The window has been minimized since SourceInitialized; if the restored state
					' leaves it minimized, it goes back to the state recorded before that.
					If wnd.WindowState = WindowState.Minimized Then
						wnd.WindowState = _WindowStateBeforeMinimize
					End If

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				End Try
			End Sub

			Private Sub Evt_Window_SourceInitialized(sender As Object, e As EventArgs)

				Try

					Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_SourceInitialized", TraceEventType.Verbose, "")

					Dim wnd As Window = sender

					' Records the state the window would open in, then keeps it minimized until
					' ContentRendered restores the view state.
					_WindowStateBeforeMinimize = wnd.WindowState
					wnd.WindowState = WindowState.Minimized

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				End Try
			End Sub

			Private Sub Evt_Window_StateChanged(sender As Object, e As EventArgs)

				' A Static local in an instance method is separate for each helper and is
				' initialized once, on the first StateChanged, from the pre-minimize value at that
				' moment.
				Static windowStateBeforeStateChanged As WindowState = _WindowStateBeforeMinimize
				Try

					Dim wnd As Window = sender
					Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_StateChanged: " & wnd.WindowState.ToString, TraceEventType.Verbose, "")

					' Example: Normal, then Maximized, then Minimized sets the pre-minimize value
					' to Maximized, which Closing and ContentRendered later restore.
					If wnd.WindowState = WindowState.Minimized Then
						_WindowStateBeforeMinimize = windowStateBeforeStateChanged
					End If
					windowStateBeforeStateChanged = wnd.WindowState

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				End Try
			End Sub

			Public Sub Attach(pAssociatedObject As FrameworkElement)

				Try

					Logger.WriteEntry("ViewStateManagerClientBehavior: " & pAssociatedObject.GetType.Name & ".Attach", TraceEventType.Verbose, "")

					_AssociatedObject = pAssociatedObject

					' A window hooks four events itself; any other element waits for Loaded to
					' find its host window.
					If TypeOf AssociatedObject Is Window Then
						Dim wnd As Window = AssociatedObject
						' Each handler is removed before it is added, so attaching the same helper
						' again leaves one subscription per event.
						RemoveHandler wnd.SourceInitialized, AddressOf Evt_Window_SourceInitialized
						AddHandler wnd.SourceInitialized, AddressOf Evt_Window_SourceInitialized
						RemoveHandler wnd.ContentRendered, AddressOf Evt_Window_ContentRendered
						AddHandler wnd.ContentRendered, AddressOf Evt_Window_ContentRendered
						RemoveHandler wnd.Closing, AddressOf Evt_Window_Closing
						AddHandler wnd.Closing, AddressOf Evt_Window_Closing
						RemoveHandler wnd.StateChanged, AddressOf Evt_Window_StateChanged
						AddHandler wnd.StateChanged, AddressOf Evt_Window_StateChanged
					Else
						RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
						AddHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
					End If

				Catch ex As Exception
					Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
				End Try
			End Sub

		End Class

	End Class
End Namespace
