' Shows any exception left unhandled on the UI dispatcher in an error dialog and shuts the
' application down unless the user answers OK; Info wraps the executing assembly's metadata.
Imports System.Windows
Imports System.Windows.Threading
Imports Common.VB.Dialogs

Class Application

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property


#Region "Control Events"
    Private Sub Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles MyClass.DispatcherUnhandledException
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
            Me.Shutdown()
        End If
        ' Set in both cases, so WPF's default crash handling does not also run.
        e.Handled = True
    End Sub
#End Region

End Class
