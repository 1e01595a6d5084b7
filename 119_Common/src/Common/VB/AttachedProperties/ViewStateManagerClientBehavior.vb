' Gives WPF elements an attached Boolean that, once True, ties them to their view-state manager
' through a helper object kept in a shared list. For a window, the helper minimises it at
' SourceInitialized, restores the saved view and un-minimises at ContentRendered, tracks the
' pre-minimise state on StateChanged, and stores the view on Closing. For any other element, the
' view is restored once on Loaded, and the parent window's Closing stores it. The element must
' implement IViewStateManagerClient, and errors are only logged.
Imports System.Windows
Imports Common.VB.Classes

Namespace Common.VB.AttachedProperties
Public NotInheritable Class ViewStateManagerClientBehavior
    ''' <summary>
    ''' Only a change to True acts. Setting False later does not detach, and setting True again
    ''' without a change does not fire the callback.
    ''' </summary>
    Public Shared ReadOnly AttachProperty As DependencyProperty = DependencyProperty.RegisterAttached("Attach", GetType(Boolean), GetType(ViewStateManagerClientBehavior), New PropertyMetadata(False, AddressOf Evt_Attached))

    ''' <summary>
    ''' Holds every helper until its window closes without being cancelled.
    ''' </summary>
    Private Shared _VSMCBHelpers As New List(Of VSMCBHelper)

    Private Shared Sub Evt_Attached(ByVal sender As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        If CType(e.NewValue, Boolean) Then
            ' The sender must be a FrameworkElement, or this cast throws.
            Dim fe = CType(sender, FrameworkElement)
            Dim helper As New VSMCBHelper
            helper.Attach(fe)
            _VSMCBHelpers.Add(helper)
        End If
    End Sub

    ''' <summary>
    ''' Der Setter von Attach. 
    ''' </summary>
    ''' <param name="dp">Ein beliebiges DependencyObject Element.</param>
    ''' <param name="value">Wert des Attach Attributs</param>
    Public Shared Sub SetAttach(ByVal dp As DependencyObject, ByVal value As Boolean)
        dp.SetValue(AttachProperty, value)
    End Sub

    ''' <summary>
    ''' Der Getter von Attach. 
    ''' </summary>
    ''' <param name="dp">Ein beliebiges DependencyObject Element.</param>
    ''' <returns>True wenn Attach auf True gesetzt ist</returns>
    Public Shared Function GetAttach(ByVal dp As DependencyObject) As Boolean
        Return dp.GetValue(AttachProperty)
    End Function
    ''' <summary>
    ''' One helper per attached element; it remembers that element and the window state to return to
    ''' after a temporary minimise.
    ''' </summary>
    Private Class VSMCBHelper
        Private _AssociatedObject As FrameworkElement
        Private ReadOnly Property AssociatedObject As FrameworkElement
            Get
                Return _AssociatedObject
            End Get
        End Property

        ''' <summary>
        ''' The window state to restore after the minimise done at SourceInitialized or by the user.
        ''' It starts as Normal.
        ''' </summary>
        Private _WindowStateBeforeMinimize As WindowState = WindowState.Normal

        ''' <summary>
        ''' Unsubscribes itself first, so a later Loaded on the same element does not restore again.
        ''' An element outside any window gets Nothing from GetWindow, and that path ends in the
        ''' catch.
        ''' </summary>
        Private Sub Evt_FrameworkElement_Loaded(sender As Object, e As RoutedEventArgs)
            Try
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_FrameworkElement_Loaded", System.Diagnostics.TraceEventType.Verbose, "")
                RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded

                Dim winParent = Window.GetWindow(AssociatedObject)
                RemoveHandler winParent.Closing, AddressOf Evt_Window_Closing
                ' Removing before adding keeps a single Closing subscription from this helper even
                ' if Loaded ran twice.
                AddHandler winParent.Closing, AddressOf Evt_Window_Closing
                CType(AssociatedObject, Interfaces.IViewStateManagerClient).VSM.RestoreViewState(AssociatedObject)
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            End Try
        End Sub
        Private Sub Evt_Window_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs)
            Try
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_Closing", System.Diagnostics.TraceEventType.Verbose, "")
                ' If an earlier handler already cancelled the close, nothing is stored, and the
                ' helper keeps its subscriptions and list entry for the next attempt.
                If e.Cancel Then Return
                Dim window As Window = CType(sender, Window)
                RemoveHandler window.Closing, AddressOf Evt_Window_Closing
                RemoveHandler window.ContentRendered, AddressOf Evt_Window_ContentRendered
                RemoveHandler window.SourceInitialized, AddressOf Evt_Window_SourceInitialized
                RemoveHandler window.StateChanged, AddressOf Evt_Window_StateChanged
                With CType(AssociatedObject, Interfaces.IViewStateManagerClient)
                    ' A minimised window with a window view state is first returned to its
                    ' pre-minimise state, so Minimized is not what gets stored.
                    If TypeOf (AssociatedObject) Is Window And
                    .VSM.ViewStates.OfType(Of ViewStateManager.WindowViewState).Count > 0 Then
                        If CType(AssociatedObject, Window).WindowState = WindowState.Minimized Then
                            CType(AssociatedObject, Window).WindowState = _WindowStateBeforeMinimize
                        End If
                    End If
                    .VSM.StoreViewState(AssociatedObject)
                End With
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            Finally
                ' Runs even after an exception, so a close that goes through always drops the
                ' helper from the shared list.
                If Not e.Cancel Then
                    _VSMCBHelpers.Remove(Me)
                End If
            End Try
        End Sub
        ''' <summary>
        ''' Restores the saved view first. If the window is still minimised from SourceInitialized,
        ''' it then goes back to the state recorded before that minimise.
        ''' </summary>
        Private Sub Evt_Window_ContentRendered(sender As Object, e As EventArgs)
            Try
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_ContentRendered", System.Diagnostics.TraceEventType.Verbose, "")
                Dim window As Window = CType(sender, Window)
                CType(window, Interfaces.IViewStateManagerClient).VSM.RestoreViewState(window)
                If window.WindowState = WindowState.Minimized Then window.WindowState = _WindowStateBeforeMinimize
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            End Try
        End Sub
        ''' <summary>
        ''' Records the window's starting state, for example Maximized from XAML, and then minimises
        ''' it until ContentRendered.
        ''' </summary>
        Private Sub Evt_Window_SourceInitialized(sender As Object, e As EventArgs)
            Try
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_SourceInitialized", System.Diagnostics.TraceEventType.Verbose, "")
                Dim window As Window = CType(sender, Window)
                _WindowStateBeforeMinimize = window.WindowState
                window.WindowState = WindowState.Minimized
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            End Try
        End Sub
        Private Sub Evt_Window_StateChanged(sender As Object, e As EventArgs)
            ' A Static local in an instance method is kept per helper. It holds the state before
            ' the current change, so Maximized followed by Minimized remembers Maximized.
            ' It starts with the state SourceInitialized kept before its minimize.
            Static _wsBefore As WindowState = _WindowStateBeforeMinimize
            Try
                Dim window As Window = CType(sender, Window)
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & AssociatedObject.GetType.Name & ".Evt_Window_StateChanged: " & window.WindowState.ToString, System.Diagnostics.TraceEventType.Verbose, "")
                ' The field is only overwritten on a change into Minimized, so Closing and
                ' ContentRendered return to the last state before minimising.
                If window.WindowState = WindowState.Minimized Then _WindowStateBeforeMinimize = _wsBefore
                _wsBefore = window.WindowState
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            End Try
        End Sub
        ''' <summary>
        ''' Windows get the four window handlers, and other elements get only Loaded. Removing
        ''' before adding keeps at most one subscription of each handler from this helper.
        ''' </summary>
        Public Sub Attach(pAssociatedObject As FrameworkElement)
            Try
                ' Logs through the parameter because the field is not yet set.
                Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & pAssociatedObject.GetType.Name & ".Attach", System.Diagnostics.TraceEventType.Verbose, "")
                _AssociatedObject = pAssociatedObject
                If TypeOf (AssociatedObject) Is Window Then
                    Dim win As Window = CType(AssociatedObject, Window)
                    RemoveHandler win.SourceInitialized, AddressOf Evt_Window_SourceInitialized
                    AddHandler win.SourceInitialized, AddressOf Evt_Window_SourceInitialized
                    RemoveHandler win.ContentRendered, AddressOf Evt_Window_ContentRendered
                    AddHandler win.ContentRendered, AddressOf Evt_Window_ContentRendered
                    RemoveHandler win.Closing, AddressOf Evt_Window_Closing
                    AddHandler win.Closing, AddressOf Evt_Window_Closing
                    RemoveHandler win.StateChanged, AddressOf Evt_Window_StateChanged
                    AddHandler win.StateChanged, AddressOf Evt_Window_StateChanged
                Else
                    RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
                    AddHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
                End If
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), System.Diagnostics.TraceEventType.Error, "")
            End Try
        End Sub
    End Class
End Class
End Namespace
