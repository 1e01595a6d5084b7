' Wraps a hosted WPF menu, CodexMenuWPF, in a WinForms UserControl that is registered as a
' COM/ActiveX control, so COM clients can build, style and query the menu. Every menu-specific
' property and method forwards to CodexMenuWPF.VM inside a Try block that logs any exception
' through Logger.WriteEntry and returns a fixed default, so errors do not cross the COM boundary.
' Clicks flow the other way: the WPF MenuItemClick is caught in Evt_CodexMenuWPF_MenuItemClick and
' raised again as a COM event carrying only the item's name. The remaining members redeclare
' common UserControl events and properties for the COM interface, and raise Enter, Leave,
' Validating and Validated themselves through WndProc and handlers wired onto child controls.
Imports System.Runtime.InteropServices
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging

<ComClass(CodexMenu.ClassId, CodexMenu.InterfaceId, CodexMenu.EventsId)>
Partial Public Class CodexMenu

    ''' <summary>
    ''' The three GUIDs feed the ComClass attribute as the class, default interface and event
    ''' interface identifiers; COM clients bind to these values, so changing any of them stops
    ''' existing clients from finding the control.
    ''' </summary>
    Public Const ClassId As String = "079cfa46-9734-4177-a8c8-05e74c8bd878"
    Public Const InterfaceId As String = "d5ecac97-6ab8-4210-91d3-e011e601880f"
    Public Const EventsId As String = "6cea2e53-7d64-48e0-a97c-62ac0a8ff256"

    ''' <summary>
    ''' Construction order matters: the designer code runs first, then the WPF click subscription,
    ''' then OnCreateControl.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Subscribed after InitializeComponent so that CodexMenuWPF has been set up by the
        ' designer code; without this line the MenuItemClick event below is never raised.
        AddHandler CodexMenuWPF.MenuItemClick, AddressOf Evt_CodexMenuWPF_MenuItemClick

        'Raise Load event
        Me.OnCreateControl()

    End Sub

    ''' <summary>
    ''' Hidden from IntelliSense; called when the assembly is registered for COM, passing this type
    ''' and the value 102 to ComRegistration.RegisterControl.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.Runtime.InteropServices.ComRegisterFunction()>
    Private Shared Sub Register(ByVal t As Type)

        ComRegistration.RegisterControl(t, 102)

    End Sub

    ''' <summary>
    ''' Counterpart of Register, called when the assembly is unregistered for COM.
    ''' </summary>
    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.Runtime.InteropServices.ComUnregisterFunction()>
    Private Shared Sub Unregister(ByVal t As Type)

        ComRegistration.UnregisterControl(t)

    End Sub

#Region "ComVisible Event assignment"

    ''' <summary>
    ''' Redeclared without parameters so COM event sinks get a plain Click; Shadows hides the
    ''' inherited WinForms Click, whose (sender, e) signature is not exposed here.
    ''' </summary>
    Public Shadows Event Click()
    ''' <summary>
    ''' Named DblClick rather than DoubleClick, and fed from the inherited DoubleClick event by
    ''' InteropUserControl_DoubleClick.
    ''' </summary>
    Public Event DblClick()

    ''' <summary>
    ''' Bridges the inherited WinForms Click to the parameterless COM Click event; the arguments are
    ''' dropped.
    ''' </summary>
    Private Sub InteropUserControl_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

#End Region
#Region "ComVisible property mapping for UserControl"

    ''' <summary>
    ''' Redeclared in this class so that ComClass includes it on the COM interface; both accessors
    ''' simply pass through to the base property.
    ''' </summary>
    Public Shadows Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set
            MyBase.Visible = Value
        End Set
    End Property

    ''' <summary>
    ''' Same pass-through as Visible, exposing Enabled to COM clients.
    ''' </summary>
    Public Shadows Property Enabled As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(Value As Boolean)
            MyBase.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' COM clients pass colours as OLE colour integers; the getter converts ForeColor to that form
    ''' and the setter converts back, both through ActiveXControlHelpers.
    ''' </summary>
    Public Shadows Property ForegroundColor As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(Value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    ''' <summary>
    ''' Same OLE colour conversion as ForegroundColor, applied to BackColor.
    ''' </summary>
    Public Shadows Property BackgroundColor As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(Value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(Value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing, whatever the base holds.
    ''' </summary>
    Public Overrides Property BackgroundImage As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Drawing.Image)
            ' The message box appears only for a non-Nothing value; assigning Nothing clears the
            ' image silently.
            If value IsNot Nothing Then MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly)
            ' Runs whether or not the message was shown, so the base background image always ends
            ' up Nothing.
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Overridden here only so Refresh appears on the COM interface; the behaviour is the base
    ''' Refresh.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

#End Region

#Region "Hacks to resolve common focus / tabstop / validation issues in WinForms (not necessary in WPF / XAML if you know how to use it)"

    ''' <summary>
    ''' On every LostFocus the control hands itself to ActiveXControlHelpers.HandleFocus for focus
    ''' handling.
    ''' </summary>
    Private Sub UserControl_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

#End Region

#Region "Hack to intercept WM_DESTROY in cases where WinForms controls are missing a proper Dispose call (due to failure to understand IDisposable pattern)"

    ''' <summary>
    ''' The LinkDemand attribute requires callers to have unmanaged-code permission. Two messages
    ''' stand in for focus events, and WM_DESTROY disposes the control when nothing else has.
    ''' </summary>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As Message)

        ' When the control itself receives focus, Enter is raised directly.
        If (m.Msg = &H7) Then   ' WM_SETFOCUS
            OnEnter(New EventArgs())
        ElseIf (m.Msg = &H210) Then ' WM_PARENTNOTIFY
            ' The whole WParam is compared with the child mouse-down message codes, so only a left
            ' or right button press on a child control matches here.
            If (m.WParam.ToInt32 = &H201 OrElse m.WParam.ToInt32 = &H204) Then ' WM_LBUTTONDOWN or WM_RBUTTONDOWN
                ' Enter is raised only when focus is not already inside the control, so clicking
                ' from one child to another does not raise it a second time.
                If Not (Me.ContainsFocus) Then OnEnter(New EventArgs())
            End If
        ElseIf (m.Msg = &H2) AndAlso
           Not (IsDisposed) AndAlso
           Not (Disposing) Then
            ' Here we are simulating a Dispose call that the developer missed - normal applications should implement IDisposable pattern properly
            MyBase.Dispose()
            ' The forced collection runs right after disposal, on the same WM_DESTROY message; the
            ' IsDisposed and Disposing checks above keep this branch from running again once
            ' disposal has started.
            GC.Collect()
        End If

        ' Reached for every message, including the ones handled above, so default WinForms
        ' processing always follows the extra work.
        MyBase.WndProc(m)

    End Sub

#End Region

#Region "Hacks to simulate KeyPreview property / handle validation occurring before other lose focus events"

    ''' <summary>
    ''' Each child control added to this UserControl has ValidationHandler attached through
    ''' ActiveXControlHelpers.WireUpHandlers, which chooses the events to hook.
    ''' </summary>
    Private Sub InteropUserControl_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Raises Leave, Validating and Validated itself once focus has moved outside the whole
    ''' control. Example: focus goes from a child to another form control, so ContainsFocus is False
    ''' and Leave fires; if CausesValidation is True and a Validating handler sets Cancel with
    ''' ActiveControl set, focus returns to that child and Validated is skipped.
    ''' </summary>
    Friend Sub ValidationHandler(sender As Object, e As EventArgs)
        ' Focus moving between children of this control keeps ContainsFocus True, so nothing is
        ' raised in that case.
        If Not (ContainsFocus) Then
            OnLeave(e)
            If (CausesValidation) Then
                Dim args As New System.ComponentModel.CancelEventArgs
                OnValidating(args)
                ' Focus is restored only when an active child exists; if Cancel is set but
                ' ActiveControl is Nothing, the Else branch runs and Validated is still raised.
                If (args.Cancel AndAlso ActiveControl IsNot Nothing) Then
                    ActiveControl.Focus()
                Else
                    OnValidated(e)
                End If
            End If

        End If
    End Sub

#End Region

#Region "CodexMenu"

    ''' <summary>
    ''' COM-facing click event; the single argument is the Name of the WPF menu item that was
    ''' clicked, taken in Evt_CodexMenuWPF_MenuItemClick.
    ''' </summary>
    Public Event MenuItemClick(pstrMenuItemName As String)

    ''' <summary>
    ''' The styling properties from here on share one pattern: read or write the matching member of
    ''' CodexMenuWPF.VM, and on any exception log it at Error level and fall back to a default.
    ''' Colour values are strings, and their accepted format is decided by the view model.
    ''' </summary>
    Public Property ArrowColor As String
        Get
            Try
                Return CodexMenuWPF.VM.ArrowColorString

            Catch objException As Exception
                ' GetErrMsg is called with False and an empty final argument to WriteEntry, as in
                ' every handler in this class; the exception is not rethrown.
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                ' A value the view model rejects with an exception is logged and dropped, so the
                ' caller sees no error and the previous colour stays in place.
                CodexMenuWPF.VM.ArrowColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Boolean passed straight through to the view model's ClickToOpen; a failed read reports
    ''' False.
    ''' </summary>
    Public Property ClickToOpen As Boolean
        Get
            Try
                Return CodexMenuWPF.VM.ClickToOpen

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to false.
                Return False
            End Try
        End Get
        Set(value As Boolean)
            Try
                CodexMenuWPF.VM.ClickToOpen = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Forwards to LineColorString; same log-and-default handling as ArrowColor.
    ''' </summary>
    Public Property LineColor As String
        Get
            Try
                Return CodexMenuWPF.VM.LineColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.LineColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The MenuOpened colour properties forward to the view model's MenuOpened string members; each
    ''' getter returns an empty string if the view model throws.
    ''' </summary>
    Public Property MenuOpenedBackgroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.MenuOpenedBackgroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.MenuOpenedBackgroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property MenuOpenedBorderColor As String
        Get
            Try
                Return CodexMenuWPF.VM.MenuOpenedBorderColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.MenuOpenedBorderColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property MenuOpenedForegroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.MenuOpenedForegroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.MenuOpenedForegroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Converts between this library's Orientation enum and System.Windows.Controls.Orientation
    ''' with CType, which maps by underlying number, so both enums must keep the same values; WPF
    ''' Horizontal is 0, so a CodexControls value of 0 is meant to map to Horizontal.
    ''' </summary>
    Public Property Orientation As Orientation
        Get
            Try
                ' CType here maps by number and performs no range check.
                Return CType(CodexMenuWPF.VM.Orientation, Orientation)

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to horizontal.
                Return CodexControls.Orientation.Horizontal
            End Try
        End Get
        Set(value As Orientation)
            Try
                ' Any number converts, so an undefined Orientation value reaches the view model
                ' unchanged, and any rejection there is only logged.
                CodexMenuWPF.VM.Orientation = CType(value, System.Windows.Controls.Orientation)

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Forwards to ScrollButtonPressedColorString, with an empty string returned when the read
    ''' fails.
    ''' </summary>
    Public Property ScrollButtonPressedColor As String
        Get
            Try
                Return CodexMenuWPF.VM.ScrollButtonPressedColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.ScrollButtonPressedColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The SubMenu colour properties map one-to-one onto the view model's SubMenu string members.
    ''' </summary>
    Public Property SubMenuBackgroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.SubMenuBackgroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.SubMenuBackgroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property SubMenuForegroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.SubMenuForegroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.SubMenuForegroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The mouse-over variants for submenus forward the same way; read failures also return an
    ''' empty string.
    ''' </summary>
    Public Property SubMenuMouseOverBackgroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.SubMenuMouseOverBackgroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.SubMenuMouseOverBackgroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property SubMenuMouseOverBorderColor As String
        Get
            Try
                Return CodexMenuWPF.VM.SubMenuMouseOverBorderColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.SubMenuMouseOverBorderColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property SubMenuMouseOverForegroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.SubMenuMouseOverForegroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.SubMenuMouseOverForegroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The TopLevelMenu colour properties follow the same pattern for top-level items.
    ''' </summary>
    Public Property TopLevelMenuBackgroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuBackgroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.TopLevelMenuBackgroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property TopLevelMenuForegroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuForegroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.TopLevelMenuForegroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Spacing between top-level items, passed through as a Double with no range check here; a
    ''' failed read returns 0, which cannot be told apart from a real setting of 0.
    ''' </summary>
    Public Property TopLevelMenuItemDistanceHorz As Double
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuItemDistanceHorz

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to 0.
                Return 0
            End Try
        End Get
        Set(value As Double)
            Try
                CodexMenuWPF.VM.TopLevelMenuItemDistanceHorz = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Vertical counterpart of TopLevelMenuItemDistanceHorz, with the same fallback of 0.
    ''' </summary>
    Public Property TopLevelMenuItemDistanceVert As Double
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuItemDistanceVert

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to 0.
                Return 0
            End Try
        End Get
        Set(value As Double)
            Try
                CodexMenuWPF.VM.TopLevelMenuItemDistanceVert = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The TopLevelMenu mouse-over colours forward like the others; failed reads return an empty
    ''' string.
    ''' </summary>
    Public Property TopLevelMenuMouseOverBackgroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuMouseOverBackgroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.TopLevelMenuMouseOverBackgroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property TopLevelMenuMouseOverBorderColor As String
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuMouseOverBorderColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.TopLevelMenuMouseOverBorderColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

    Public Property TopLevelMenuMouseOverForegroundColor As String
        Get
            Try
                Return CodexMenuWPF.VM.TopLevelMenuMouseOverForegroundColorString

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

                'Set return value to empty string.
                Return String.Empty
            End Try
        End Get
        Set(value As String)
            Try
                CodexMenuWPF.VM.TopLevelMenuMouseOverForegroundColorString = value

            Catch objException As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
            End Try
        End Set
    End Property

#Region "Event Handlers"

    ''' <summary>
    ''' Runs when the WPF menu reports a click. Only the item's Name reaches COM clients, so items
    ''' must be given distinct names to be told apart.
    ''' </summary>
    Private Sub Evt_CodexMenuWPF_MenuItemClick(sender As Object, e As Events.CodexMenuItemClickEventArgs)
        ' RaiseEvent runs COM client handlers on this call, so an exception from a client handler,
        ' or a Nothing MenuItem, is caught here and logged rather than reaching the WPF menu.
        Try
            RaiseEvent MenuItemClick(e.MenuItem.Name)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Parent and child are identified by name strings; the optional arguments default to not
    ''' checkable, no shortcut text and group 0, and are passed on unchanged.
    ''' </summary>
    Public Sub AddSubMenuItem(pstrParentMenuItemName As String,
                              pstrMenuItemName As String,
                              pstrHeader As String,
                              Optional pbolIsCheckable As Boolean = False,
                              Optional pstrShortcutKeyText As String = "",
                              Optional pintCheckableItemGroup As Integer = 0)

        Try
            CodexMenuWPF.VM.AddSubMenuItem(pstrParentMenuItemName, pstrMenuItemName, pstrHeader, pbolIsCheckable, pstrShortcutKeyText, pintCheckableItemGroup)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Adds a named separator under the parent item; a failure such as an unknown parent is only
    ''' logged.
    ''' </summary>
    Public Sub AddSubMenuSeparator(pstrParentMenuItemName As String,
                                   pstrSeparatorName As String)

        Try
            CodexMenuWPF.VM.AddSubMenuSeparator(pstrParentMenuItemName, pstrSeparatorName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Top-level counterpart of AddSubMenuItem; it takes no shortcut text, and the remaining
    ''' defaults match.
    ''' </summary>
    Public Sub AddTopLevelMenuItem(pstrMenuItemName As String,
                                   pstrHeader As String,
                                   Optional pbolIsCheckable As Boolean = False,
                                   Optional pintCheckableItemGroup As Integer = 0)

        Try
            CodexMenuWPF.VM.AddTopLevelMenuItem(pstrMenuItemName, pstrHeader, pbolIsCheckable, pintCheckableItemGroup)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' The separator name is passed straight to the view model.
    ''' </summary>
    Public Sub AddTopLevelSeparator(pstrSeparatorName As String)

        Try
            CodexMenuWPF.VM.AddTopLevelSeparator(pstrSeparatorName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Takes no name, so nothing identifies the spacing for later calls.
    ''' </summary>
    Public Sub AddTopLevelSpacing()

        Try
            CodexMenuWPF.VM.AddTopLevelSpacing()

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the request to clear all menu items to the view model; failures are logged, not
    ''' thrown.
    ''' </summary>
    Public Sub ClearMenuItems()

        Try
            CodexMenuWPF.VM.ClearMenuItems()

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Clears only the items under the named parent, as implemented by the view model.
    ''' </summary>
    Public Sub ClearSubMenuItems(pstrParentMenuItemName As String)

        Try
            CodexMenuWPF.VM.ClearSubMenuItems(pstrParentMenuItemName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' An empty string is returned both when the lookup fails and when the view model itself
    ''' returns an empty header.
    ''' </summary>
    Public Function GetMenuItemHeader(pstrMenuItemName As String) As String

        Try
            Return CodexMenuWPF.VM.GetMenuItemHeader(pstrMenuItemName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

            'Set return value to empty string.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' False is also what a failed lookup returns, so callers cannot tell an unknown item from an
    ''' unchecked one.
    ''' </summary>
    Public Function GetMenuItemIsChecked(pstrMenuItemName As String) As Boolean

        Try
            Return CodexMenuWPF.VM.GetMenuItemIsChecked(pstrMenuItemName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

            'Set return value to false.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rule as GetMenuItemIsChecked: any exception yields False.
    ''' </summary>
    Public Function GetMenuItemIsEnabled(pstrMenuItemName As String) As Boolean

        Try
            Return CodexMenuWPF.VM.GetMenuItemIsEnabled(pstrMenuItemName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

            'Set return value to false.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rule again: failures report the item as not visible.
    ''' </summary>
    Public Function GetMenuItemIsVisible(pstrMenuItemName As String) As Boolean

        Try
            Return CodexMenuWPF.VM.GetMenuItemIsVisible(pstrMenuItemName)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")

            'Set return value to false.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The setters below change one named item through the view model; an unknown name or any other
    ''' exception is logged and the call returns normally.
    ''' </summary>
    Public Sub SetMenuItemHeader(pstrMenuItemName As String,
                                 pstrHeader As String)

        Try
            CodexMenuWPF.VM.SetMenuItemHeader(pstrMenuItemName, pstrHeader)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Whether checking one item affects others in its checkable group is decided by the view
    ''' model.
    ''' </summary>
    Public Sub SetMenuItemIsChecked(pstrMenuItemName As String,
                                    pbolIsChecked As Boolean)

        Try
            CodexMenuWPF.VM.SetMenuItemIsChecked(pstrMenuItemName, pbolIsChecked)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the enabled flag for the named item straight to the view model.
    ''' </summary>
    Public Sub SetMenuItemIsEnabled(pstrMenuItemName As String,
                                    pbolIsEnabled As Boolean)

        Try
            CodexMenuWPF.VM.SetMenuItemIsEnabled(pstrMenuItemName, pbolIsEnabled)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Passes the visibility flag for the named item straight to the view model.
    ''' </summary>
    Public Sub SetMenuItemIsVisible(pstrMenuItemName As String,
                                    pbolIsVisible As Boolean)

        Try
            CodexMenuWPF.VM.SetMenuItemIsVisible(pstrMenuItemName, pbolIsVisible)

        Catch objException As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(objException, False), TraceEventType.Error, "")
        End Try
    End Sub

#End Region

#End Region

End Class
