Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Calvario.Velvelor.UI.Views.Contract
Imports Calvario.Velvelor.UI.Views.Contract.Events

''' <summary>
''' The three GUIDs below are the COM identity of the control. Changing any of them breaks existing
''' hosts.
''' </summary>
<ComClass(AufmassExportForm.ClassId, AufmassExportForm.InterfaceId, AufmassExportForm.EventsId)>
Public Class AufmassExportForm
    Inherits UserControl
    Implements ICodexForm

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "fa1847cd-3b15-4b5b-991b-08fa87ae7211"
    Public Const InterfaceId As String = "d48ff7be-d6e1-49d1-a89e-2158ba055eb8"
    Public Const EventsId As String = "99025eec-562d-41fe-b9c1-0eb873d4d750"
#End Region

    ' A creatable COM class must have a Public Sub New() 
    ' with no parameters on interface class; otherwise, 
    ' the class will not be registered in the COM registry 
    ' and cannot be created via CreateObject.


#Region "COM Registration"
    ' This function is called when the assembly is registered for COM.
    ' It performs the additional COM registration needed by ActiveX controls
    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComRegisterFunction()>
    Private Shared Sub Register(ByVal t As Type)
        ' Adds the registry entries that let the host treat the class as an ActiveX control, not
        ' just a COM object.
        ComRegistration.RegisterControl(t)
    End Sub

    ' This function is called when the assembly is unregistered.
    ' It performs the additional COM unregistration needed by ActiveX controls
    <EditorBrowsable(EditorBrowsableState.Never)>
    <ComUnregisterFunction()>
    Private Shared Sub Unregister(ByVal t As Type)
        ComRegistration.UnregisterControl(t)
    End Sub
#End Region

#Region "Form Overrides"
    ''' <summary>
    ''' Implements host-set Visible property on the UserControl level,
    ''' so that it is possible in the hosting program to show or hide the user control.
    ''' </summary>
    Public Shadows Property Visible As Boolean
        Get
            Return MyBase.Visible
        End Get
        Set(value As Boolean)
            MyBase.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Implements host-set Enable property on the UserControl level,
    ''' so that it is possible in the hosting program to set the Enable property to false
    ''' to make the user control read-only.
    ''' </summary>
    Public Overloads Property Enabled As Boolean
        Get
            Return MyBase.Enabled
        End Get
        Set(value As Boolean)
            MyBase.Enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Implements host-set ForegroundColor property on the UserControl level,
    ''' so that it is possible in the hosting program to set the ForegroundColor
    ''' of the whole user control.
    ''' </summary>
    Public Property ForegroundColor As Integer
        Get
            ' Colors cross the COM boundary as OLE color integers and are converted to and from
            ' System.Drawing.Color on each access.
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.ForeColor)
        End Get
        Set(value As Integer)
            MyBase.ForeColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Implements host-set BackgroundColor property on the UserControl level,
    ''' so that it is possible in the hosting program to set the BackgroundColor
    ''' of the whole user control.
    ''' </summary>
    Public Property BackgroundColor As Integer
        Get
            Return ActiveXControlHelpers.GetOleColorFromColor(MyBase.BackColor)
        End Get
        Set(value As Integer)
            MyBase.BackColor = ActiveXControlHelpers.GetColorFromOleColor(value)
        End Set
    End Property

    ''' <summary>
    ''' Background images are not supported on the user control; the property
    ''' always returns Nothing.
    ''' </summary>
    Public Overrides Property BackgroundImage As Image
        Get
            Return Nothing
        End Get
        Set(value As Image)
            If value IsNot Nothing Then
                MsgBox("Setting the background image of an Interop UserControl is not supported, please use a PictureBox instead.",
                    MsgBoxStyle.Information)
            End If
            ' The base image is always cleared, even when Nothing is assigned, so the getter's
            ' Nothing stays accurate.
            MyBase.BackgroundImage = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Forces an immediate repaint of the UserControl.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
    End Sub

    Private Sub UserControl_LostFocus(sender As Object, e As System.EventArgs) Handles Me.LostFocus
        ActiveXControlHelpers.HandleFocus(Me)
    End Sub
#End Region

#Region "Class Events"
#Region "Datentypdefinition for Events"
    ''' <summary>
    ''' The delegates take no parameters, so Click and DblClick reach the host without arguments.
    ''' </summary>
    Public Delegate Sub ClickEventHandler()
    Public Delegate Sub DblClickEventHandler()
#End Region

#Region "Event Declaration for Interop"
    ' Declare the events that will be handled by the VB6 form
    Public Event Click As AufmassExportForm.ClickEventHandler
    Public Event DblClick As AufmassExportForm.DblClickEventHandler
#End Region

#Region "Events Handler"
    Private Sub InteropUserControl_Click(sender As Object, e As System.EventArgs) Handles MyBase.Click
        RaiseEvent Click()
    End Sub
    Private Sub InteropUserControl_DoubleClick(sender As Object, e As System.EventArgs) Handles Me.DoubleClick
        RaiseEvent DblClick()
    End Sub
#End Region
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Startup must follow InitializeComponent because it subscribes to AufmassExportView, which is
    ''' created there. OnCreateControl is called by hand because an ActiveX host does not raise it.
    ''' </summary>
    Public Sub New()
        ModuleInitializer.Initialize()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Startup()

        'OnCreateControl ist normalerweise der erste Event der aufgerufen wird, bei ActiveX funkt das nicht
        OnCreateControl()
    End Sub
#End Region

#Region "Focus Handling"
    ''' <summary>
    ''' Enhanced the WndProc method to handle activation of the ActiveX/COM control correctly i.e. set
    ''' focus to the first child control.
    ''' </summary>
    ''' <param name="m">Source Message</param>
    ''' <remarks></remarks>
    <System.Security.Permissions.SecurityPermission(System.Security.Permissions.SecurityAction.LinkDemand, Flags:=System.Security.Permissions.SecurityPermissionFlag.UnmanagedCode)>
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' The WM_SETFOCUS in Windows occurs before the Control.Enter event in .NET.
        ' This is the case because in Windows the focus is only put on a control
        ' when the system has received the WM_LBUTTONDOWN. In .NET the focus is
        ' put on a control when the WM_LBUTTONDOWN message is processed. For
        ' ActiveX controls this means that they don't receive the Control.Enter
        ' event when the user clicks into the ActiveX component. Instead we
        ' receive this event when the VB6 form is activated. This means that a
        ' developer wouldn't be able to set focus inside the Enter handler, as
        ' the focus would later be called to the component itself.
        ' By overriding WndProc for the user control, we can listen for the
        ' WM_PARENTNOTIFY message sent for a mouse button press. When this message
        ' is received, explicitly set the focus on the user control.

        If m.Msg = &H7 Then ' WM_SETFOCUS
            ' The host does not deliver Control.Enter to an ActiveX control, so WM_SETFOCUS is
            ' turned into an Enter event here.
            OnEnter(New EventArgs())
        Else
            ' When the underlying VB6 form is closed, the user control may not receive the WM_DESTROY. So this is
            '  used to dispose the contained com object.
            '    REMARKS: If we are closing the form via code (i.e. via the Visible property), then the WM_DESTROY is
            '               received and all is good. But if we close the form from the "X" button (i.e. upper right
            '               corner "X" button), then the WM_DESTROY isn't received by the user control.
            ' WM_PARENTNOTIFY with WM_LBUTTONDOWN or WM_RBUTTONDOWN
            If m.Msg = &H210 AndAlso (m.WParam.ToInt32() = &H201 OrElse m.WParam.ToInt32() = &H204) Then
                ' A button press inside a control that already holds the focus must not raise
                ' Enter again, so only a press that brings focus in counts as entering.
                If Not ContainsFocus Then
                    OnEnter(New EventArgs())
                End If
            ElseIf (m.Msg = &H2) AndAlso Not Me.IsDisposed AndAlso Not Me.Disposing Then ' WM_DESTROY
                ' Runs only for the first WM_DESTROY that reaches a control not yet disposed, so
                ' the handlers are removed once, before the control itself is disposed.
                Shutdown() ' Shutdown com object
                MyBase.Dispose() ' Dispose the user control (i.e. ,not the com object)
                GC.Collect()
            End If
        End If

        ' Every message, including the ones handled above, still goes to the base handler.
        MyBase.WndProc(m)
    End Sub
#End Region

#Region "Control Validation"
    ''' <summary>
    ''' Wire up the WinForms Validating and Validated events to the GotFocus and
    ''' LostFocus events of the ActiveX/COM. The framework in the ActiveX/COM hosting
    ''' container (e.g. VB6) doesn't understand Windows Forms events as Windows Forms
    ''' events are just a wrapper above standard Windows messages. For the same reason
    ''' the framework doesn't understand things happing inside hosted Windows Forms
    ''' controls. The GotFocus and LostFocus ActiveX events are hooked up to provide
    ''' to Timing information to the client environment.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub InteropUserControl_ControlAdded(ByVal sender As Object, ByVal e As ControlEventArgs) _
    Handles Me.ControlAdded
        ActiveXControlHelpers.WireUpHandlers(e.Control, AddressOf ValidationHandler)
    End Sub

    ''' <summary>
    ''' Handles checking validation events. If a Windows Forms control within an
    ''' ActiveX/COM control loses focus, check it's validation events.
    ''' </summary>
    ''' <param name="sender">Source of the event</param>
    ''' <param name="e">The event arguments object</param>
    ''' <remarks></remarks>
    Friend Sub ValidationHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Only want to do this on the last control in the "chain".
        ' e.g.
        '   
        ' ActiveX/COM
        '   WindowsFormsHost
        '    UserControl
        '     Panel
        '       Control <- The last one
        ' 
        ' If we don't check for having the focus, then the GotFocus and LostFocus ActiveX/COM
        ' events are generated 3 times, once for each intermediate host.
        If (Not ContainsFocus()) Then
            ' Leave is raised before validation, matching the order Windows Forms uses.
            OnLeave(e)
            If (CausesValidation) Then
                Dim ce As CancelEventArgs = New CancelEventArgs()
                OnValidating(ce)
                ' A cancelled validation sends focus back to the active control and skips
                ' Validated. With no active control the cancel has no effect and Validated is
                ' still raised.
                If ce.Cancel AndAlso ActiveControl IsNot Nothing Then
                    ActiveControl.Focus()
                    Return
                End If

                OnValidated(e)
            End If
        End If
    End Sub
#End Region

#Region "Codex Controls"
    'Control Event
    Public Event ControlEvent As ControlEventDelegate Implements ICodexForm.ControlEvent

    Private Sub Evt_AufmassExportView_ControlEvent(sender As Object, e As ControlEventEventArgs)
        Dim RData As Object = Nothing

        ' Events whose data cannot be converted are dropped and never reach the host.
        If EventDataConverter.TryConvert(e.EventType, e.EventData, RData) Then
            RaiseEvent ControlEvent(e.ControlName, e.ControlType, e.EventType, RData)
        End If
    End Sub
    'Control Property

    ''' <summary>Provide access to the HistoryDataGrid object of the hosted control.</summary>
    Public ReadOnly Property HistoryDataGrid() As DataGrid
        Get
            Return _HistoryDataGrid
        End Get
    End Property
    Private _HistoryDataGridAdapter As IDataGridAdapter
    Private _HistoryDataGrid As DataGrid
    ''' <summary>Provide access to the QTakeoffsDataGrid object of the hosted control.</summary>
    Public ReadOnly Property QTakeoffsDataGrid() As DataGrid
        Get
            Return _QTakeoffsDataGrid
        End Get
    End Property
    Private _QTakeoffsDataGridAdapter As IDataGridAdapter
    Private _QTakeoffsDataGrid As DataGrid
#End Region

#Region "Startup/Shutdown"
    Private Sub Startup()
        AddHandler AufmassExportView.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
        ' Each grid adapter forwards its events into the same handler as the view. Shutdown
        ' removes exactly these three subscriptions and relies on Startup having set both
        ' adapters.
        _HistoryDataGridAdapter = New Calvario.Velvelor.UI.Views.Utils.SfDataGridAdapter(AufmassExportView.dgdHistory)
        _HistoryDataGrid = New DataGrid(_HistoryDataGridAdapter)
        AddHandler _HistoryDataGridAdapter.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
        _QTakeoffsDataGridAdapter = New Calvario.Velvelor.UI.Views.Utils.SfDataGridAdapter(AufmassExportView.dgdQTakeoffs)
        _QTakeoffsDataGrid = New DataGrid(_QTakeoffsDataGridAdapter)
        AddHandler _QTakeoffsDataGridAdapter.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
    End Sub

    ''' <summary>
    ''' Removing the handlers lets the view and adapters stop calling into this control after it is
    ''' torn down.
    ''' </summary>
    Private Sub Shutdown()
        RemoveHandler AufmassExportView.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
        RemoveHandler _HistoryDataGridAdapter.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
        RemoveHandler _QTakeoffsDataGridAdapter.ControlEvent, AddressOf Evt_AufmassExportView_ControlEvent
    End Sub
#End Region


#Region "Control Property Accessor"
    Public Function GetCtlPropVal(ByVal controlName As String, ByVal propertyName As String) As Object _
    Implements ICodexForm.GetCtlPropVal
        ' A new accessor is built on every call, so no state is kept between property reads or
        ' writes.
        Return New Calvario.Velvelor.UI.Views.Utils.ControlPropertyAccessor(AufmassExportView) _
    .GetCtlPropVal(controlName, propertyName)
    End Function

    ''' <summary>
    ''' The Boolean result comes from the accessor unchanged and is passed straight to the host.
    ''' </summary>
    Public Function SetCtlPropVal(ByVal controlName As String, ByVal propertyName As String,
              ByVal propertyValue As Object) As Boolean Implements ICodexForm.SetCtlPropVal
        Return New Calvario.Velvelor.UI.Views.Utils.ControlPropertyAccessor(AufmassExportView) _
    .SetCtlPropVal(controlName, propertyName, propertyValue)
    End Function

#End Region

End Class


''' <summary>
''' Like the form, the host reaches this class through these GUIDs, so they must stay fixed.
''' </summary>
<ComClass(CellCoord.ClassId, CellCoord.InterfaceId, CellCoord.EventsId)>
Public Class CellCoord

    Public Const ClassId As String = "1f1af393-38ec-45dc-8a3c-792687a7614b"
    Public Const EventsId As String = "d120fedd-f0a4-4330-933d-bcad8f59e333"
    Public Const InterfaceId As String = "a2da8516-5e4a-4566-a951-9446529f37f2"

    ''' <summary>
    ''' A public parameterless constructor is required for the class to be registered and creatable
    ''' from COM.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Friend so that only this assembly builds coordinates. Hosts see them through the properties.
    ''' </summary>
    Friend Sub New(ByVal rowIndex As Integer, ByVal colIndex As Integer)
        MyBase.New()
        _RowIndex = rowIndex
        _ColIndex = colIndex
    End Sub

    Private _ColIndex As Integer
    Public Property ColIndex As Integer
        Get
            Return _ColIndex
        End Get
        Set(value As Integer)
            _ColIndex = value
        End Set
    End Property

    Private _RowIndex As Integer
    Public Property RowIndex As Integer
        Get
            Return _RowIndex
        End Get
        Set(value As Integer)
            _RowIndex = value
        End Set
    End Property
End Class

''' <summary>
''' Declared without an access modifier, so it is Friend and not exposed to COM.
''' </summary>
Class EventDataConverter
    Public Shared Function TryConvert(eventType As String, eventData As Object, ByRef result As Object) As Boolean
        Try
            Select Case eventType
                ' Cell events carry the contract CellCoord. It is rebuilt as the COM-registered
                ' CellCoord of this assembly so the host gets a type it can read. Any other
                ' payload for these names makes the cast throw, and the event is dropped.
                Case "CellGotFocus", "CellLostFocus", "CellDataChanged"
                    Dim sourceCoord As Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord = CType(eventData, Calvario.Velvelor.UI.Views.Contract.DataClasses.CellCoord)
                    result = New CellCoord(sourceCoord.RowIndex, sourceCoord.ColIndex)
                Case Else
                    ' All other event types pass their data to the host unchanged.
                    result = eventData
            End Select

            Return True
        Catch ex As Exception
            ' Clears the result so a failed conversion never hands out a half-built value.
            result = Nothing
            Return False
        End Try
    End Function
End Class
