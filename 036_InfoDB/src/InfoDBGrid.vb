' Exposes a Windows Forms user control to COM hosts as an ActiveX control whose grid settings and
' commands are forwarded to the view model of a hosted InfoDBGridWPF element. The ActiveX region
' connects the control to its container: COM registration, re-raising click events under
' COM-friendly names, converting OLE colors, and a WndProc override plus a child-control handler
' that produce Enter, Leave and validation events. The remaining properties and methods each pass
' straight through to InfoDBGridWPF.VM, so the view model holds all grid state and this class
' keeps none of its own. InfoDBGridWPF and its VM must be non-null before any of those members is
' used.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Permissions

<ComClass("f78edc27-3153-4168-9eb4-ce7d434dfacc", "86889531-af17-4247-b5f2-60499ea640cc", "d846d4cc-9be8-4245-b764-8324e2ba7a1d")>
Partial Public Class InfoDBGrid
    Inherits UserControl
    Implements IInfoDBGrid

    ''' <summary>
    ''' These three GUIDs repeat the ComClass attribute arguments in the same order, so any change
    ''' must be made in both places.
    ''' </summary>
    Public Const ClassId As String = "f78edc27-3153-4168-9eb4-ce7d434dfacc"
    Public Const InterfaceId As String = "86889531-af17-4247-b5f2-60499ea640cc"
    Public Const EventsId As String = "d846d4cc-9be8-4245-b764-8324e2ba7a1d"

    'Any Public or Friend event declarations that appear below will be projected as events in the ActiveX control. Public Shared events will not be projected.
    Public Shadows Event Click()
    ''' <summary>
    ''' Raised from the control's DoubleClick handler below, giving COM hosts a parameterless event.
    ''' </summary>
    Public Event DblClick()


#Region "ActiveX support"
    Public Sub New()
        InitializeComponent()

        ' Called directly after InitializeComponent so the UserControl's create-time handling,
        ' including its Load event, runs during construction.
        OnCreateControl()
    End Sub

    ' The following routines are needed when registering for COM Interop
    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComRegisterFunction()>
    Private Shared Sub Register(t As System.Type)
        ' Runs when the assembly is registered for COM interop; the registry work is delegated to
        ' ComRegistration, and Unregister mirrors it.
        ComRegistration.RegisterControl(t)
    End Sub
    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComUnregisterFunction()>
    Private Shared Sub Unregister(t As System.Type)
        ComRegistration.UnregisterControl(t)
    End Sub

    ''' <summary>
    ''' Handles the base Click and re-raises it through the shadowing parameterless Click event, the
    ''' one projected to COM.
    ''' </summary>
    Private Sub InteropUserControl_Click(sender As Object, e As EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    Private Sub InteropUserControl_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub

    ''' <summary>
    ''' Visible and Enabled shadow the base members only so they appear on IInfoDBGrid; both read
    ''' and write the base value unchanged.
    ''' </summary>
    Public Shadows Property Visible As Boolean Implements IInfoDBGrid.Visible
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    Public Shadows Property Enabled As Boolean Implements IInfoDBGrid.Enabled
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' COM hosts pass colors as Integer OLE colors, so both directions convert through
    ''' ActiveXControlHelpers; BackgroundColor does the same for BackColor.
    ''' </summary>
    Public Shadows Property ForegroundColor As Integer Implements IInfoDBGrid.ForegroundColor
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property
    Public Shadows Property BackgroundColor As Integer Implements IInfoDBGrid.BackgroundColor
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property
    ''' <summary>
    ''' Always reads Nothing, and the setter always clears the base image; a non-null value also
    ''' shows a blocking information box before being discarded.
    ''' </summary>
    Public Overrides Property BackgroundImage As Image Implements IInfoDBGrid.BackgroundImage
        Get
            Return Nothing
        End Get
        Set(value As Image)
            If Not value Is Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
            End If
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    Public Overrides Sub Refresh() Implements IInfoDBGrid.Refresh
        MyBase.Refresh()
    End Sub


    Private Sub UserControl_LostFocus(sender As Object, e As EventArgs) Handles Me.LostFocus
        ' Losing focus is handed to ActiveXControlHelpers.HandleFocus.
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub


    ''' <summary>
    ''' LinkDemand requires the immediate caller to hold unmanaged-code permission.
    ''' </summary>
    <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As Message)
        Const WM_SETFOCUS As Integer = &H7
        Const WM_PARENTNOTIFY As Integer = &H210
        Const WM_DESTROY As Integer = &H2
        Const WM_LBUTTONDOWN As Integer = &H201
        Const WM_RBUTTONDOWN As Integer = &H204

        Select Case m.Msg
            ' Focus arriving at the control's own window is turned into an Enter event.
            Case WM_SETFOCUS
                OnEnter(New EventArgs())

            ' If the notification is a left or right button press on a child, Enter is raised only
            ' when focus is not already inside the control, so clicking between children does not
            ' repeat it; other notification kinds do nothing here.
            Case WM_PARENTNOTIFY
                ' A mouse button was pressed on a child control.
                If m.WParam.ToInt32() = WM_LBUTTONDOWN OrElse m.WParam.ToInt32() = WM_RBUTTONDOWN Then
                    If ContainsFocus Then
                        Exit Select
                    Else
                        OnEnter(New EventArgs())
                    End If

                    Exit Select
                End If

            Case WM_DESTROY
                ' The IsDisposed and Disposing checks keep a window destroyed during an ongoing
                ' Dispose from starting disposal a second time.
                If Not IsDisposed AndAlso Not Disposing Then
                    MyBase.Dispose()
                    GC.Collect()
                End If

            Case Else
        End Select


        ' Every message, including those handled above, still reaches the base WndProc; the Exit
        ' Select statements only leave the Select.
        MyBase.WndProc(m)
    End Sub

    Private Sub InteropUserControl_ControlAdded(sender As Object, e As ControlEventArgs) Handles Me.ControlAdded
        ' Every child added to the control is given ValidationHandler through
        ' ActiveXControlHelpers.WireUpHandlers.
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Raises Leave, then Validating and either refocusing or Validated, only once focus has left
    ''' the whole control. For example, with CausesValidation True and Validating cancelled, focus
    ''' returns to ActiveControl; if ActiveControl is Nothing, Validated is raised even though
    ''' Validating was cancelled. With CausesValidation False only Leave is raised.
    ''' </summary>
    Friend Sub ValidationHandler(sender As Object, e As EventArgs)
        ' Don't let a non-focusable composite control validate when
        ' one of its child controls currently has the focus. This can happen 
        ' if the composite control has been given the focus. 
        If Not ContainsFocus Then
            OnLeave(e)
            If CausesValidation Then
                Dim cea As New CancelEventArgs()
                OnValidating(cea)
                If cea.Cancel AndAlso Not ActiveControl Is Nothing Then
                    ActiveControl.Focus()
                Else
                    onValidated(e)
                End If
            End If
        End If
    End Sub
#End Region

    ''' <summary>
    ''' From here on each property reads and writes the same-named member of InfoDBGridWPF.VM with
    ''' no conversion or checks, so the view model defines their ranges and effects.
    ''' </summary>
    Public Property BearbeitenErlaubt As Boolean Implements IInfoDBGrid.BearbeitenErlaubt
        Get
            Return Me.InfoDBGridWPF.VM.BearbeitenErlaubt
        End Get
        Set(value As Boolean)
            Me.InfoDBGridWPF.VM.BearbeitenErlaubt = value
        End Set
    End Property

    Public Property Bereich As String Implements IInfoDBGrid.Bereich
        Get
            Return Me.InfoDBGridWPF.VM.Bereich
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.Bereich = value
        End Set
    End Property

    Public Property ButtonBereichBreite As Double Implements IInfoDBGrid.ButtonBereichBreite
        Get
            Return Me.InfoDBGridWPF.VM.ButtonBereichBreite
        End Get
        Set(value As Double)
            Me.InfoDBGridWPF.VM.ButtonBereichBreite = value
        End Set
    End Property

    Public Property DatabasePath As String Implements IInfoDBGrid.DatabasePath
        Get
            Return Me.InfoDBGridWPF.VM.DatabasePath
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.DatabasePath = value
        End Set
    End Property

    Public Property DBProvider As String Implements IInfoDBGrid.DBProvider
        Get
            Return Me.InfoDBGridWPF.VM.DBProvider
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.DBProvider = value
        End Set
    End Property

    Public Property DruckenErlaubt As Boolean Implements IInfoDBGrid.DruckenErlaubt
        Get
            Return Me.InfoDBGridWPF.VM.DruckenErlaubt
        End Get
        Set(value As Boolean)
            Me.InfoDBGridWPF.VM.DruckenErlaubt = value
        End Set
    End Property

    Public Property FirmenNr As Integer Implements IInfoDBGrid.FirmenNr
        Get
            Return Me.InfoDBGridWPF.VM.FirmenNr
        End Get
        Set(value As Integer)
            Me.InfoDBGridWPF.VM.FirmenNr = value
        End Set
    End Property

    Public Property HinzufügenErlaubt As Boolean Implements IInfoDBGrid.HinzufügenErlaubt
        Get
            Return Me.InfoDBGridWPF.VM.HinzufügenErlaubt
        End Get
        Set(value As Boolean)
            Me.InfoDBGridWPF.VM.HinzufügenErlaubt = value
        End Set
    End Property

    Public Property HwndParent As Integer Implements IInfoDBGrid.HwndParent
        Get
            Return Me.InfoDBGridWPF.VM.HwndParent
        End Get
        Set(value As Integer)
            Me.InfoDBGridWPF.VM.HwndParent = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only here; the value can only be changed through the view model.
    ''' </summary>
    Public ReadOnly Property IsDialog As Boolean Implements IInfoDBGrid.IsDialog
        Get
            Return Me.InfoDBGridWPF.VM.IsDialog
        End Get
    End Property

    Public Property KonfigÖffnenErlaubt As Boolean Implements IInfoDBGrid.KonfigÖffnenErlaubt
        Get
            Return Me.InfoDBGridWPF.VM.KonfigÖffnenErlaubt
        End Get
        Set(value As Boolean)
            Me.InfoDBGridWPF.VM.KonfigÖffnenErlaubt = value
        End Set
    End Property

    Public Property LöschenErlaubt As Boolean Implements IInfoDBGrid.LöschenErlaubt
        Get
            Return Me.InfoDBGridWPF.VM.LöschenErlaubt
        End Get
        Set(value As Boolean)
            Me.InfoDBGridWPF.VM.LöschenErlaubt = value
        End Set
    End Property

    Public Property Nr As String Implements IInfoDBGrid.Nr
        Get
            Return Me.InfoDBGridWPF.VM.Nr
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.Nr = value
        End Set
    End Property

    Public Property SQLPassword As String Implements IInfoDBGrid.SQLPassword
        Get
            Return Me.InfoDBGridWPF.VM.SQLPassword
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.SQLPassword = value
        End Set
    End Property

    Public Property SQLServer As String Implements IInfoDBGrid.SQLServer
        Get
            Return Me.InfoDBGridWPF.VM.SQLServer
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.SQLServer = value
        End Set
    End Property

    Public Property SQLUser As String Implements IInfoDBGrid.SQLUser
        Get
            Return Me.InfoDBGridWPF.VM.SQLUser
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.SQLUser = value
        End Set
    End Property

    Public Property StorageKey As String Implements IInfoDBGrid.StorageKey
        Get
            Return Me.InfoDBGridWPF.VM.StorageKey
        End Get
        Set(value As String)
            ' Writes go through VM.SetStorageKey while reads use VM.StorageKey, so the value read
            ' back is whatever that method stores.
            Me.InfoDBGridWPF.VM.SetStorageKey(value)
        End Set
    End Property

    Public Property TelerikTheme As String Implements IInfoDBGrid.TelerikTheme
        Get
            Return Me.InfoDBGridWPF.VM.TelerikTheme
        End Get
        Set(value As String)
            Me.InfoDBGridWPF.VM.TelerikTheme = value
        End Set
    End Property


    ''' <summary>
    ''' EingabeWerteEinlesen and EingabeWerteÜbernehmen are forwarded to the view model as they are,
    ''' and this control adds no ordering or state around them.
    ''' </summary>
    Public Sub EingabeWerteEinlesen() Implements IInfoDBGrid.EingabeWerteEinlesen
        Me.InfoDBGridWPF.VM.EingabeWerteEinlesen()
    End Sub
    Public Sub EingabeWerteÜbernehmen() Implements IInfoDBGrid.EingabeWerteÜbernehmen
        Me.InfoDBGridWPF.VM.EingabeWerteÜbernehmen()
    End Sub

End Class
