' Setting the attached Attach property to True on a FrameworkElement creates a helper that
' restores the element's stored view state when it appears and stores it again when its window
' closes. For a Window, the helper hooks SourceInitialized, ContentRendered, Closing and
' StateChanged. For any other element it waits for Loaded and then hooks the hosting window's
' Closing. Restore and store both go through the VSM of the element seen as
' IViewStateManagerClient. The window is minimized at SourceInitialized and put back at
' ContentRendered, and the last non-minimized state is tracked so a minimized window is set back
' before its state is stored.
Imports System.Windows
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Common.Interfaces

Namespace Common.AttachedProperties
Public NotInheritable Class ViewStateManagerClientBehavior

#Region " Attach - AttachedProperty "

    ''' <summary>
    ''' Defaults to False and only a change to True is acted on, so setting it back to False leaves
    ''' any hooked handlers in place.
    ''' </summary>
    Public Shared ReadOnly AttachProperty As DependencyProperty = _
        DependencyProperty.RegisterAttached(name:="Attach", _
                                            propertyType:=GetType(Boolean), _
                                            ownerType:=GetType(Common.AttachedProperties.ViewStateManagerClientBehavior), _
                                            defaultMetadata:=New PropertyMetadata(defaultValue:=False, _
                                                                                  propertyChangedCallback:=AddressOf Evt_Attached))

    ''' <summary>
    ''' Shared by all attached elements; each helper stays referenced here from Attach until the
    ''' Finally in its Closing handler removes it. Every transition to True adds a new helper, so
    ''' toggling False then True on one element creates a second one.
    ''' </summary>
    Private Shared _VSMCBHelpers As New List(Of VSMCBHelper)

    Private Shared Sub Evt_Attached(sender As DependencyObject, _
                                    e As DependencyPropertyChangedEventArgs)
        ' NewValue is the boxed Boolean; the sender is then converted implicitly, so attaching to
        ' a DependencyObject that is not a FrameworkElement throws here.
        If (CBool(e.NewValue())) Then
            Dim oFrameworkElement As FrameworkElement = sender
            Dim oVSMCBHelper As New VSMCBHelper()
            oVSMCBHelper.Attach(oFrameworkElement)
            _VSMCBHelpers.Add(oVSMCBHelper)
        End If
    End Sub

    ''' <summary>
    ''' GetValue returns Object, which is implicitly converted to Boolean on return.
    ''' </summary>
    Public Shared Function GetAttach(dp As DependencyObject) As Boolean
        Return dp.GetValue(AttachProperty)
    End Function

    Public Shared Sub SetAttach(dp As DependencyObject, _
                                value As Boolean)
        dp.SetValue(AttachProperty, value)
    End Sub

#End Region ' Attach - AttachedProperty

#Region " Methods "

#End Region ' Methods

#Region " Internal Classes "

    ''' <summary>
    ''' One instance per attached element, holding that element and the window state to return to
    ''' when leaving Minimized.
    ''' </summary>
    Private Class VSMCBHelper

#Region " AssociatedObject "

        Private _AssociatedObject As FrameworkElement
        Private ReadOnly Property AssociatedObject() As FrameworkElement
            Get
                Return _AssociatedObject
            End Get
        End Property
#End Region ' AssociatedObject

#Region " WindowStateBeforeMinimize "
        ''' <summary>
        ''' Starts as Normal. SourceInitialized and every change into Minimized overwrite it;
        ''' ContentRendered and Closing read it to take the window out of Minimized.
        ''' </summary>
        Private _WindowStateBeforeMinimize As WindowState = WindowState.Normal
#End Region ' WindowStateBeforeMinimize


#Region " Private Methods "

#Region " EventHandler"

#Region " AssociatedObject "

        ''' <summary>
        ''' Used only for non-window elements. It unhooks itself first, so a later Loaded, for
        ''' example after the element is re-added to a tree, does not restore a second time.
        ''' </summary>
        Private Sub Evt_FrameworkElement_Loaded(sender As Object,
                                                e As RoutedEventArgs)
            Try
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & Me.AssociatedObject.GetType().Name & ".Evt_FrameworkElement_Loaded", TraceEventType.Verbose, "")

                RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded

                ' If the element has no hosting Window, oWindow is Nothing, the handler lines
                ' below throw, the exception is logged and nothing is restored.
                Dim oWindow As Window = Window.GetWindow(AssociatedObject)
                '---------------------------------------------------------
                ' update the dependency object with stored data
                RemoveHandler oWindow.Closing, AddressOf Evt_Window_Closing
                ' Removing before adding keeps this helper subscribed at most once, even when
                ' Loaded fires again.
                AddHandler oWindow.Closing, AddressOf Evt_Window_Closing

                ' The element must implement IViewStateManagerClient; otherwise the cast throws
                ' and only the log entry remains.
                Dim oVSMC As IViewStateManagerClient = AssociatedObject
                oVSMC.VSM.RestoreViewState(AssociatedObject)


            Catch ex As Exception
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Sub

        ''' <summary>
        ''' Shared by both cases: a Window attached directly, and a non-window element whose hosting
        ''' window was hooked in the Loaded handler.
        ''' </summary>
        Private Sub Evt_Window_Closing(sender As Object,
                                        e As CancelEventArgs)
            Try
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & Me.AssociatedObject.GetType().Name & ".Evt_Window_Closing", TraceEventType.Verbose, "")

                ' Cancel only reflects Closing handlers that ran before this one. Exit Sub still
                ' runs the Finally, so the helper leaves the shared list, but its Closing
                ' subscription stays and the next close attempt runs this again.
                If e.Cancel Then
                    Exit Sub
                End If

                Dim oWindow As Window = sender
                '---------------------------------------------------------
                ' remove the event handler
                RemoveHandler oWindow.Closing, AddressOf Evt_Window_Closing
                '---------------------------------------------------------
                ' store it into the object
                Dim oVSMC As IViewStateManagerClient = AssociatedObject

                ' For a Window whose VSM tracks a WindowViewState and which is minimized, the
                ' window is first set back to its last non-minimized state, so that state is what
                ' gets stored. The first two operands use And, so both are evaluated, and the
                ' minimized check runs only if they are both true.
                If (
                    TypeOf (AssociatedObject) Is Window And _
                    oVSMC.VSM.ViewStates.OfType(Of Common.Classes.ViewStateManager.WindowViewState).Count > 0 AndAlso _
                    CType(AssociatedObject, Window).WindowState = WindowState.Minimized _
                    ) Then
                    CType(AssociatedObject, Window).WindowState = Me._WindowStateBeforeMinimize
                End If

                ' For a non-window element this stores that element's state, not the window's,
                ' even though the window's Closing triggered it.
                oVSMC.VSM.StoreViewState(AssociatedObject)

            Catch ex As Exception
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Finally
                ' Runs on success, on error and on the cancelled exit; Remove on a helper already
                ' gone does nothing.
                _VSMCBHelpers.Remove(Me)
            End Try
        End Sub

#End Region ' AssociatedObject

#Region " Window Handling "

        ''' <summary>
        ''' After the window has rendered, its stored state is applied. If the window is still
        ''' minimized after that, it returns to the recorded state. Example: a window created Normal
        ''' is minimized at SourceInitialized and comes back as Normal here.
        ''' </summary>
        Private Sub Evt_Window_ContentRendered(sender As Object,
                                               e As EventArgs)
            Try
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & Me.AssociatedObject.GetType().Name & ".Evt_Window_ContentRendered", TraceEventType.Verbose, "")

                Dim oWindow As Window = sender
                Dim oVSMC As IViewStateManagerClient = oWindow
                oVSMC.VSM.RestoreViewState(oWindow)
                If (oWindow.WindowState = WindowState.Minimized) Then
                    oWindow.WindowState = Me._WindowStateBeforeMinimize
                End If

            Catch ex As Exception
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Sub

        ''' <summary>
        ''' Records the window's state as it was set before it appeared, then minimizes it until
        ''' ContentRendered puts it back.
        ''' </summary>
        Private Sub Evt_Window_SourceInitialized(sender As Object,
                                                 e As EventArgs)
            Try
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & Me.AssociatedObject.GetType().Name & ".Evt_Window_SourceInitialized", TraceEventType.Verbose, "")

                With DirectCast(sender, Window)
                    Me._WindowStateBeforeMinimize = .WindowState
                    .WindowState = WindowState.Minimized
                End With
            Catch ex As Exception
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Sub

        Private Sub Evt_Window_StateChanged(sender As Object,
                                            e As EventArgs)
            ' A Static local in an instance method is kept per helper. It holds the state seen
            ' before the current change, so going from Maximized to Minimized records Maximized.
            ' It starts with the state SourceInitialized kept before its minimize.
            Static eCurrentWindowState As WindowState = Me._WindowStateBeforeMinimize
            Try
                Dim oWindow As Window = DirectCast(sender, Window)
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & Me.AssociatedObject.GetType().Name & ".Evt_Window_StateChanged: " & oWindow.WindowState.ToString, TraceEventType.Verbose, "")

                ' Startup trace: SourceInitialized records Normal and minimizes. On the first
                ' change into Minimized, the Static also starts as Normal, so Normal is kept.
                ' After ContentRendered sets Normal, the Static becomes Normal again.
                If oWindow.WindowState = WindowState.Minimized Then
                    _WindowStateBeforeMinimize = eCurrentWindowState
                End If
                eCurrentWindowState = oWindow.WindowState
            Catch ex As Exception
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try
        End Sub

#End Region ' Window Handling

#End Region ' EventHandler

#End Region ' Private Methods

#Region " Public Methods "

        ''' <summary>
        ''' Called once per helper, right after construction, by the Attach property callback.
        ''' </summary>
        Public Sub Attach(pAssociatedObject As FrameworkElement)
            Try
                Common.Classes.Logging.Logger.WriteEntry("ViewStateManagerClientBehavior: " & pAssociatedObject.GetType().Name & ".Attach", TraceEventType.Verbose, "")

                '---------------------------------------------------------
                ' assign the FrameworkElement to the internal property
                Me._AssociatedObject = pAssociatedObject

                ' A Window gets its own lifecycle events. Another element is deferred to Loaded so
                ' that Window.GetWindow can find its host.
                If (TypeOf (AssociatedObject) Is Window) Then
                    With CType(AssociatedObject, Window)
                        '---------------------------------------------------------
                        ' store the Window states
                        RemoveHandler .SourceInitialized, AddressOf Evt_Window_SourceInitialized
                        AddHandler .SourceInitialized, AddressOf Evt_Window_SourceInitialized
                        '---------------------------------------------------------
                        ' restore the states
                        RemoveHandler .ContentRendered, AddressOf Evt_Window_ContentRendered
                        AddHandler .ContentRendered, AddressOf Evt_Window_ContentRendered
                        '---------------------------------------------------------
                        ' store the states
                        RemoveHandler .Closing, AddressOf Evt_Window_Closing
                        AddHandler .Closing, AddressOf Evt_Window_Closing
                        '---------------------------------------------------------
                        ' minimized Window will not be stored cause their size and position
                        ' is determined by the minimized task-tray and sizes will be false (width/height = 0)
                        ' after restore (maximize), if they were stored while they was minimized
                        RemoveHandler .StateChanged, AddressOf Evt_Window_StateChanged
                        AddHandler .StateChanged, AddressOf Evt_Window_StateChanged
                    End With
                Else
                    '---------------------------------------------------------
                    ' add the loaded event, that gives a chance to restore the view state
                    RemoveHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
                    AddHandler AssociatedObject.Loaded, AddressOf Evt_FrameworkElement_Loaded
                End If
            Catch ex As Exception
                ' Even after a logged failure the helper is still added to the shared list by the
                ' caller; if _AssociatedObject was set, it keeps it.
                Common.Classes.Logging.Logger.WriteEntry(Common.Classes.ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            End Try

        End Sub

#End Region ' Public Methods

    End Class


#End Region ' Internal Classes

End Class
End Namespace
