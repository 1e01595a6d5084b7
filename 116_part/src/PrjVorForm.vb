' Hosts PrjVorView in a UserControl that COM containers can create, forwarding its ControlEvent
' notifications and control property access to COM callers. The constructor builds the components,
' subscribes to PrjVorView.ControlEvent and creates the control; on window destruction WndProc
' unsubscribes, disposes and forces collection, so subscription and teardown bracket the control's
' life. Focus and validation are raised by hand for the container: WndProc raises OnEnter, and
' ValidationHandler, wired to each added child, raises OnLeave and the validation events once
' focus has left the control.
Imports System.Runtime.InteropServices
Imports Calvario.Velvelor.UI.Views.Contract.Events

#Region "COM Interop"
<ComClass(PrjVorForm.ClassId, PrjVorForm.InterfaceId, PrjVorForm.EventsId)> _
Partial Public Class PrjVorForm
    Implements ICodexForm

    Public Const ClassId As String = "5cd00579-e205-4c0c-a097-4dbf407f5528"
    Public Const InterfaceId As String = "2c53dd2a-1ed2-478e-b442-c177dd2c8a63"
    Public Const EventsId As String = "1432bd2e-b191-4e67-8345-70fa48808272"

#Region "Events"

    Public Event Click()

    Public Event DblClick()


    ''' <summary>
    ''' Base Click and DoubleClick are re-raised as parameterless events that COM clients receive
    ''' through the events interface.
    ''' </summary>
    Private Sub InteropUserControl_Click(ByVal sender As Object,
                                         ByVal e As System.EventArgs) _
       Handles MyBase.Click
        RaiseEvent Click()
    End Sub

    Private Sub InteropUserControl_DoubleClick(ByVal sender As Object,
                                               ByVal e As System.EventArgs) _
       Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

#End Region

#Region "Common Properties"

    ''' <summary>
    ''' Visible and Enabled are redeclared with Shadows so they are members of this class and appear
    ''' on the interface ComClass generates; both pass through to the base.
    ''' </summary>
    Public Shadows Property Visible() As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(ByVal value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled() As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(ByVal value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Colours cross COM as OLE colour integers, converted to and from System.Drawing.Color by
    ''' ActiveXControlHelpers on every access.
    ''' </summary>
    Public Property ForegroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(ForeColor)
        End Get
        Set(ByVal value As Integer)
            ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Public Property BackgroundColor() As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(BackColor)
        End Get
        Set(ByVal value As Integer)
            BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing and the setter always clears the base image; a non-Nothing
    ''' value only adds an informational message box.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(ByVal value As System.Drawing.Image)
            If Not value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.",
          MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

#End Region

#Region "Initialization"

    ''' <summary>
    ''' Startup follows InitializeComponent because it subscribes to PrjVorView's ControlEvent.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        Startup()
        OnCreateControl()
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.Runtime.InteropServices.ComRegisterFunction()>
    Private Shared Sub Register(ByVal t As Type)
        ComRegistration.RegisterControl(t)
    End Sub

    <System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)>
    <System.Runtime.InteropServices.ComUnregisterFunction()>
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub

#End Region

#Region "Control Lifetime"

    ' Handle the WM_DESTROY (0x0002) message to ensure that the control
    ' is properly disposed when it is hosted in an Interop container.
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = &H7 Then
            OnEnter(New EventArgs)
        ElseIf m.Msg = &H210 Then ' WM_PARENTNOTIFY
            ' Only the WParam values &H201 and &H204 count, and they raise OnEnter only when focus
            ' is not already inside the control.
            If m.WParam.ToInt32 = &H201 OrElse m.WParam.ToInt32 = &H204 Then
                If Me.ContainsFocus Then
                    ' Do not raise OnEnter - this means the control got
                    ' focus not because of mouse click, etc. but because
                    ' some child control was disposed or something else
                    ' happened that the focus went back to the control.
                Else
                    OnEnter(New EventArgs)
                End If
            End If
        ElseIf m.Msg = &H2 Then
            ' The guard stops a second teardown when the message arrives during or after disposal;
            ' Shutdown runs first so the ControlEvent handler is detached before Dispose.
            If Not Me.IsDisposed AndAlso Not Me.Disposing Then
                Shutdown()
                Dispose()
                ' Clean up as much as possible.
                GC.Collect()
                ' Waiting for finalizers between the two collections lets the second pass reclaim
                ' objects released by finalizers.
                GC.WaitForPendingFinalizers()
                GC.Collect()
            End If
        End If

        ' Every message, including those handled above, still reaches the base WndProc.
        MyBase.WndProc(m)
    End Sub

#End Region

#Region "Control Focus"

    '' Make sure to handle focus.
    Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Moving focus between children is not a leave, so nothing is raised while focus stays
        ' inside.
        If Me.ContainsFocus Then
            Exit Sub
        End If

        Me.OnLeave(e)

        If Me.CausesValidation Then
            Dim CancelArgs As New System.ComponentModel.CancelEventArgs
            Me.OnValidating(CancelArgs)

            ' A cancelled validation pulls focus back to the active child and skips OnValidated;
            ' with no active control, OnValidated still runs.
            If CancelArgs.Cancel AndAlso Not Me.ActiveControl Is Nothing Then
                Me.ActiveControl.Focus()
                Return
            End If

            Me.OnValidated(e)
        End If
    End Sub

#End Region

#Region "Events"

    Public Event ControlEvent As ControlEventDelegate Implements ICodexForm.ControlEvent

    Private Sub Evt_PrjVorView_ControlEvent(sender As Object, e As ControlEventEventArgs)
        Dim evtData As Object = Nothing
        ' If TryConvert cannot convert the data for this event type, the event is dropped and COM
        ' clients never see it.
        If EventDataConverter.TryConvert(e.EventType, e.EventData, evtData) Then
            RaiseEvent ControlEvent(e.ControlName, e.ControlType, e.EventType, evtData)
        End If
    End Sub

    Private Sub Startup()
        AddHandler PrjVorView.ControlEvent, AddressOf Evt_PrjVorView_ControlEvent
    End Sub

    Private Sub Shutdown()
        RemoveHandler PrjVorView.ControlEvent, AddressOf Evt_PrjVorView_ControlEvent
    End Sub

#End Region

#Region "Control Property Access"
#Disable Warning CA1062 ' Validate arguments of public methods
    Public Function GetCtlPropVal(controlName As String, propertyName As String) As Object Implements ICodexForm.GetCtlPropVal
        ' A new accessor over PrjVorView is built on every call, so nothing is cached between
        ' lookups.
        Dim ctlPropAcc As New Calvario.Velvelor.UI.Views.Utils.ControlPropertyAccessor(PrjVorView)
        Return ctlPropAcc.GetCtlPropVal(controlName, propertyName)
    End Function

    Public Function SetCtlPropVal(controlName As String, propertyName As String, propertyValue As Object) As Boolean Implements ICodexForm.SetCtlPropVal
        Dim ctlPropAcc As New Calvario.Velvelor.UI.Views.Utils.ControlPropertyAccessor(PrjVorView)
        Return ctlPropAcc.SetCtlPropVal(controlName, propertyName, propertyValue)
    End Function
#Enable Warning CA1062 ' Validate arguments of public methods

#End Region
End Class
#End Region
