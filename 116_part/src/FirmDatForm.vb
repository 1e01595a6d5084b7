' Wraps the hosted FirmDatView in a COM-visible Windows Forms user control, so that a COM host can
' receive its control events and read or write its control properties. The constructor registers
' the Syncfusion license, builds the designer components and then calls Startup. Startup routes
' events from the view and from the ZBed grid adapter into one handler, which converts the event
' data and raises ControlEvent. On WM_DESTROY, Shutdown removes those same subscriptions before
' the control disposes itself. The remaining members adapt focus, validation, colours and events
' to the shape a COM container expects.
Imports Calvario.Velvelor.UI.Views
Imports Calvario.Velvelor.UI.Views.Contract
Imports Calvario.Velvelor.UI.Views.Utils
Imports Calvario.Velvelor.UI.Views.Utils.SfDataGridAdapter
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Security.Permissions
Imports Microsoft.InteropFormTools
Imports Syncfusion.Licensing

''' <summary>
''' Contrôle ActiveX FirmDatForm
''' </summary>
<ComClass(FirmDatForm.ClassId, FirmDatForm.InterfaceId, FirmDatForm.EventsId)>
Partial Public Class FirmDatForm
  Inherits UserControl
  Implements ICodexForm

  ''' <summary>
  ''' These GUIDs are the control's COM identities, so a registered host finds the control only
  ''' while they stay unchanged.
  ''' </summary>
  Public Const ClassId As String = "d00c622b-1a8d-4621-8b0e-9a854c469fcf"
  Public Const InterfaceId As String = "1f5a9bf1-330a-4d88-b227-2e1c233deb39"
  Public Const EventsId As String = "fedbdd70-98c9-41ac-be18-74e490bb2a03"

  ''' <summary>
  ''' The adapter instance is kept so that Shutdown can unsubscribe from the same object that
  ''' Startup subscribed to.
  ''' </summary>
  Private _ZBedDataGridAdapter As IDataGridAdapter

  <EditorBrowsable(EditorBrowsableState.Never)>
  <ComRegisterFunction()>
  Private Shared Sub Register(ByVal t As System.Type)
    ' The runtime runs this when the assembly is registered for COM.
    ComRegistration.RegisterControl(t)
  End Sub

  <EditorBrowsable(EditorBrowsableState.Never)>
  <ComUnregisterFunction()>
  Private Shared Sub Unregister(ByVal t As System.Type)
    ComRegistration.UnregisterControl(t)
  End Sub

  ''' <summary>
  ''' Shadows hides the base Click, so the COM events interface gets a Click with no arguments.
  ''' </summary>
  Public Shadows Event Click()
  Public Event DblClick()

  Private Sub InteropUserControl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
    RaiseEvent Click()
  End Sub

  Private Sub InteropUserControl_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.DoubleClick
    RaiseEvent DblClick()
  End Sub

  Public Shadows Property Visible As Boolean
    Get
      Return MyBase.Visible
    End Get
    Set(ByVal value As Boolean)
      MyBase.Visible = value
    End Set
  End Property

  Public Shadows Property Enabled As Boolean
    Get
      Return MyBase.Enabled
    End Get
    Set(ByVal value As Boolean)
      MyBase.Enabled = value
    End Set
  End Property

  ''' <summary>
  ''' COM callers pass OLE colour integers, which these helpers convert to and from Color.
  ''' </summary>
  Public Property ForegroundColor As Integer
    Get
      Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
    End Get
    Set(ByVal value As Integer)
      MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
    End Set
  End Property

  Public Property BackgroundColor As Integer
    Get
      Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
    End Get
    Set(ByVal value As Integer)
      MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
    End Set
  End Property

  ''' <summary>
  ''' The getter returns Nothing, and the setter clears the base image after warning about any
  ''' non-null value.
  ''' </summary>
  Public Overrides Property BackgroundImage As System.Drawing.Image
    Get
      Return Nothing
    End Get
    Set(ByVal value As System.Drawing.Image)
      If value IsNot Nothing Then
        MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.", MsgBoxStyle.Information)
      End If
      MyBase.BackgroundImage = Nothing
    End Set
  End Property

  Public Overrides Sub Refresh()
    MyBase.Refresh()
  End Sub

  Private Sub UserControl_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LostFocus
    ActiveXControlHelpers.HandleFocus(Me)
  End Sub

  ''' <summary>
  ''' The license is registered before InitializeComponent creates the Syncfusion controls, and
  ''' Startup runs after it because it uses FirmDatView.
  ''' </summary>
  Public Sub New()
    ModuleInitializer.Initialize()
    InitializeComponent()
    Startup()
    Me.OnCreateControl()
  End Sub

  <SecurityPermission(SecurityAction.LinkDemand, Flags:=SecurityPermissionFlag.UnmanagedCode)>
  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    Const WM_SETFOCUS As Integer = &H7
    Const WM_PARENTNOTIFY As Integer = &H210
    Const WM_DESTROY As Integer = &H2
    Const WM_LBUTTONDOWN As Integer = &H201
    Const WM_RBUTTONDOWN As Integer = &H204

    ' The control raises Enter itself because a COM host may not produce the usual managed focus
    ' events.
    If m.Msg = WM_SETFOCUS Then
      Me.OnEnter(New System.EventArgs())
    ElseIf m.Msg = WM_PARENTNOTIFY AndAlso (m.WParam.ToInt32() = WM_LBUTTONDOWN OrElse m.WParam.ToInt32() = WM_RBUTTONDOWN) Then
      If Not Me.ContainsFocus Then
        Me.OnEnter(New System.EventArgs())
      End If
    ElseIf m.Msg = WM_DESTROY AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then
      Shutdown()
      MyBase.Dispose()
      System.GC.Collect()
    End If

    MyBase.WndProc(m)
  End Sub

  Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
    ' Each added child gets ValidationHandler, so the control can detect when focus leaves all of
    ' its children.
    ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
  End Sub

  Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Leave and the validation events fire only once focus has left every child. If validation is
    ' cancelled, focus returns to the active child.
    If Me.ContainsFocus Then Return

    Me.OnLeave(e)

    If Me.CausesValidation Then
      Dim validationArgs As New CancelEventArgs()
      Me.OnValidating(validationArgs)

      If validationArgs.Cancel AndAlso Me.ActiveControl IsNot Nothing Then
        Me.ActiveControl.Focus()
      Else
        Me.OnValidated(e)
      End If
    End If
  End Sub

  ' Déclaration de l'interface CE qui sera exposée à la GUI
  Public Event ControlEvent As ControlEventDelegate Implements ICodexForm.ControlEvent

  ''' <summary>
  ''' The property is Nothing until Startup assigns it.
  ''' </summary>
  Public ReadOnly Property ZBedDataGrid As DataGrid

  ' Handle event
  Private Sub Evt_FirmDatView_ControlEvent(
    ByVal sender As Object,
    ByVal e As Calvario.Velvelor.UI.Views.Contract.Events.ControlEventEventArgs)

    Dim evtData As Object = Nothing
    ' The host never receives events whose data the converter rejects.
    If EventDataConverter.TryConvert(e.EventType, e.EventData, evtData) Then
      RaiseEvent ControlEvent(e.ControlName, e.ControlType, e.EventType, evtData)
    End If
  End Sub

  ' This should be initialized once (on open).
  Private Sub Startup()
    ' Events from the view and the grid adapter share one handler, so the host sees a single
    ' ControlEvent stream.
    AddHandler FirmDatView.ControlEvent, AddressOf Evt_FirmDatView_ControlEvent

    ' Setting the control adapter for the data grid
    _ZBedDataGridAdapter = New SfDataGridAdapter(FirmDatView.ZBedView.dgdZBed)
    _ZBedDataGrid = New DataGrid(_ZBedDataGridAdapter)
    AddHandler _ZBedDataGridAdapter.ControlEvent, AddressOf Evt_FirmDatView_ControlEvent
  End Sub

  Private Sub Shutdown()
    ' These lines must mirror Startup's AddHandler calls.
    RemoveHandler FirmDatView.ControlEvent, AddressOf Evt_FirmDatView_ControlEvent
    RemoveHandler _ZBedDataGridAdapter.ControlEvent, AddressOf Evt_FirmDatView_ControlEvent
  End Sub

  Public Function GetCtlPropVal(ByVal controlName As String, ByVal propertyName As String) As Object Implements ICodexForm.GetCtlPropVal
    ' A new accessor is made on each call, so no state is kept between calls.
    Dim accessor = New ControlPropertyAccessor(FirmDatView)
    Return accessor.GetCtlPropVal(controlName, propertyName)
  End Function

  Public Function SetCtlPropVal(ByVal controlName As String, ByVal propertyName As String, ByVal propertyValue As Object) As Boolean Implements ICodexForm.SetCtlPropVal
    Dim accessor = New ControlPropertyAccessor(FirmDatView)
    Return accessor.SetCtlPropVal(controlName, propertyName, propertyValue)
  End Function
End Class
