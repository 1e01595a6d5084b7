' Wraps an embedded WPF image viewer, CodexImageViewerWPF, as a COM-visible WinForms user control.
' The constructor creates a view model, sets it as the viewer's data context and subscribes to the
' viewer's three events, which are then raised again as parameterless COM events. The navigation
' and context-menu properties pass straight through to that view model, and the load, save and
' close methods delegate to the viewer. WndProc and the child validation handler raise enter,
' leave and validation for the host. On message &H2 the control unsubscribes, disposes itself and
' forces a garbage collection.
Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security.Permissions

<ComClass(CodexImageViewer.ClassId, CodexImageViewer.InterfaceId, CodexImageViewer.EventsId)> _
Public Class CodexImageViewer

#Region "COM Registration"
    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComRegisterFunction>
    Private Shared Sub Register(ByVal t As System.Type)
        ComRegistration.RegisterControl(t, 103)
    End Sub

    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComUnregisterFunction>
    Private Shared Sub Unregister(ByVal t As System.Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

#Region "ComVisible"
    ''' <summary>
    ''' These identifiers are passed to ComClass, so changing them breaks COM clients that
    ''' registered the old values.
    ''' </summary>
    Public Const ClassId As String = "6d92e9fd-2eab-4a72-ab28-ab1e4de5c277"
    Public Const InterfaceId As String = "13866276-23de-45be-af0b-c6813a6d9354"
    Public Const EventsId As String = "3b6d945f-6716-4e07-b0b7-5615ed9c66c6"

    ''' <summary>
    ''' Shadows the base Click with a parameterless event that COM clients can handle; the base
    ''' Click is forwarded to it below.
    ''' </summary>
    Public Shadows Event Click() 'Use RaiseEvent to raise these events
    Public Event DblClick()
    Private Sub InteropUserControl_Click(sender As System.Object, e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    Private Sub InteropUserControl_DoubleClick(sender As System.Object, e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub
#End Region

#Region "Sub UserControls' Standard Forms and Properties"
#Region "Forms and Properties"

    Public Shadows Property Visible As [Boolean]
        Get
            Return MyBase.Visible
        End Get
        Set(value As [Boolean])
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled As [Boolean]
        Get
            Return MyBase.Enabled
        End Get
        Set(value As [Boolean])
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' COM callers see colours as OLE colour integers, and the helper converts them in both
    ''' directions against the base ForeColor.
    ''' </summary>
    Public Property ForegroundColor As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    Public Property BackgroundColor As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' The getter always returns Nothing, and the setter always clears the base image; a non-null
    ''' value only triggers an informational message box.
    ''' </summary>
    Public Overrides Property BackgroundImage() As System.Drawing.Image
        Get
            Return Nothing
        End Get
        Set(value As System.Drawing.Image)
            If Not value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh()
        MyBase.Refresh()
        Return
    End Sub

#End Region

#Region "LostFocus Handler For Tabbed Navigation"

    ''' <summary>
    ''' Every loss of focus is passed to the helper so that tabbing between the host's controls
    ''' keeps working.
    ''' </summary>
    Private Sub UserControl_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub

#End Region
#End Region

#Region "Constructor"
    ''' <summary>
    ''' InitializeComponent must run before Startup, because Startup dereferences
    ''' CodexImageViewerWPF.
    ''' </summary>
    Public Sub New()
        Call Me.InitializeComponent()

        'Call any Startup() code the user has added to initialize variables, etc.
        Startup()
        OnCreateControl()
    End Sub

#End Region

#Region "Focus/Validation Handlers for Sub Controls"
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Message &H7 always raises Enter. Message &H210 raises Enter only when WParam is &H201 or
        ' &H204 and focus is not already inside the control, so a click into a child does not
        ' raise Enter twice.
        If m.Msg = &H7 Then
            OnEnter(New System.EventArgs())
        ElseIf m.Msg = &H210 AndAlso (m.WParam.ToInt32 = &H201 OrElse m.WParam.ToInt32 = &H204) Then
            If Not Me.ContainsFocus Then
                OnEnter(New System.EventArgs())
            End If
        ElseIf m.Msg = &H2 AndAlso Not IsDisposed AndAlso Not Disposing Then
            Shutdown()
            Me.Dispose()
            System.GC.Collect()
        End If
        ' Every message still reaches the base procedure, including the ones handled above.
        MyBase.WndProc(m)
    End Sub

    Private Sub InteropUserControl_ControlAdded(sender As Object, e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        ' Each added child is wired to ValidationHandler through the helper, so child events drive
        ' the leave and validation sequence.
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Does nothing while focus remains anywhere inside this control. Once focus has left, it
    ''' raises Leave, then Validating if CausesValidation is set, and Validated only when validation
    ''' is not cancelled.
    ''' </summary>
    Friend Sub ValidationHandler(sender As Object, e As System.EventArgs)
        If Not Me.ContainsFocus Then
            OnLeave(e)
            If CausesValidation Then
                Dim args As New System.ComponentModel.CancelEventArgs()
                OnValidating(args)
                ' On cancel with an active child, focus is pushed back to that child and Validated
                ' is skipped. If there is no active child, the cancel is ignored and Validated
                ' still fires.
                If args.Cancel AndAlso Not Me.ActiveControl Is Nothing Then
                    Me.ActiveControl.Focus()
                    Exit Sub
                End If
                OnValidated(e)
            End If
        End If
    End Sub
#End Region

#Region "CodexImageViewer Interfaces and API"

    Public Event ImageRotated()
    Public Event PrevImageButtonClicked()
    Public Event NextImageButtonClicked()

    ''' <summary>
    ''' Assigned only in Startup. The three pass-through properties below dereference it, so they
    ''' work only after the constructor has run.
    ''' </summary>
    Dim _CodexImageViewerVM As CodexControls.ViewModels.CodexImageViewerViewModel
    Public Property CanGoToPrevImg As Boolean
        Get
            Return _CodexImageViewerVM.CanGoToPrevImg
        End Get
        Set(value As Boolean)
            _CodexImageViewerVM.CanGoToPrevImg = value
        End Set
    End Property
    Public Property CanGoToNextImg As Boolean
        Get
            Return _CodexImageViewerVM.CanGoToNextImg
        End Get
        Set(value As Boolean)
            _CodexImageViewerVM.CanGoToNextImg = value
        End Set
    End Property
    Public Property IsContextMenuEnabled As Boolean
        Get
            Return _CodexImageViewerVM.IsContextMenuEnabled
        End Get
        Set(value As Boolean)
            _CodexImageViewerVM.IsContextMenuEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' Each viewer event is raised again without its sender and arguments, because the COM events
    ''' take no parameters.
    ''' </summary>
    Private Sub Evt_CodexImageViewerWPF_ImageRotated(sender As Object, e As System.EventArgs)
        RaiseEvent ImageRotated()
    End Sub
    Private Sub Evt_CodexImageViewerWPF_PrevImageButtonClicked(sender As Object, e As System.EventArgs)
        RaiseEvent PrevImageButtonClicked()
    End Sub
    Private Sub Evt_CodexImageViewerWPF_NextImageButtonClicked(sender As Object, e As System.EventArgs)
        RaiseEvent NextImageButtonClicked()
    End Sub

    ''' <summary>
    ''' A new view model is created for each control instance and becomes the viewer's data context,
    ''' so the bound properties and the viewer share the same state.
    ''' </summary>
    Private Sub Startup()
        _CodexImageViewerVM = New CodexControls.ViewModels.CodexImageViewerViewModel
        CodexImageViewerWPF.DataContext = _CodexImageViewerVM

        AddHandler CodexImageViewerWPF.ImageRotated, AddressOf Evt_CodexImageViewerWPF_ImageRotated
        AddHandler CodexImageViewerWPF.PrevImageButtonClicked, AddressOf Evt_CodexImageViewerWPF_PrevImageButtonClicked
        AddHandler CodexImageViewerWPF.NextImageButtonClicked, AddressOf Evt_CodexImageViewerWPF_NextImageButtonClicked
    End Sub
    ''' <summary>
    ''' Must remove exactly the handlers that Startup added, or the viewer keeps references to this
    ''' control after it is disposed.
    ''' </summary>
    Private Sub Shutdown()
        RemoveHandler CodexImageViewerWPF.ImageRotated, AddressOf Evt_CodexImageViewerWPF_ImageRotated
        RemoveHandler CodexImageViewerWPF.PrevImageButtonClicked, AddressOf Evt_CodexImageViewerWPF_PrevImageButtonClicked
        RemoveHandler CodexImageViewerWPF.NextImageButtonClicked, AddressOf Evt_CodexImageViewerWPF_NextImageButtonClicked
    End Sub

    ''' <summary>
    ''' The image methods pass straight to the viewer, so path handling and failures are the
    ''' viewer's.
    ''' </summary>
    Public Sub CloseImage()
        CodexImageViewerWPF.CloseImage()
    End Sub
    Public Sub LoadImageFile(pstrSourceImgFilePath As String)
        CodexImageViewerWPF.LoadImageFile(pstrSourceImgFilePath)
    End Sub
    Public Sub SaveImageFile(pstrDestImgFilePath As String)
        CodexImageViewerWPF.SaveImageFile(pstrDestImgFilePath)
    End Sub

#End Region
End Class
