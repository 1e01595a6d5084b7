' Runs the program as a single-instance WPF application whose startup opens a PhotoAppNotifyIcon
' window minimized as the main window. Unhandled UI-thread exceptions are logged as critical and
' shown to the user, who chooses whether to continue or shut down. A second launch is ignored.
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs.CdMsgBox

Class Application

    ' Beim Start, Beenden oder Auftreten einer Ausnahme werden folgende Ereignisse
    ' beim Anwendungsobjekt ausgelöst.

#Region "Private Methods"

    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        Logger.WriteEntry($"Unbehandelte Ausnahme:{vbCrLf}{ErrorHelper.GetErrMsg(e.Exception, False)}", TraceEventType.Critical, "")

        ' ShowErr offers OK and Cancel, and any result other than OK, such as Cancel or closing
        ' the dialog, ends the application.
        If ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
            Me.Shutdown()
        End If

        ' Marking the exception handled stops WPF's default termination, so choosing OK lets the
        ' application keep running after the error.
        e.Handled = True
    End Sub

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        MainWindow = New PhotoAppNotifyIcon()
        MainWindow.WindowState = System.Windows.WindowState.Minimized
        MainWindow.Show()
    End Sub

    Private Sub Evt_Application_StartupNextInstance(sender As Object, e As Common.VB.Classes.SingleInstanceApplication.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        ' Do nothing
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' WPF requires the entry thread to be single-threaded apartment, so this attribute must stay
    ''' on Main.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main(args As String())
        Dim wrapper As New Common.VB.Classes.SingleInstanceApplication.SingleInstanceApplicationWrapper()
        wrapper.Run(args)
    End Sub

#End Region

End Class
