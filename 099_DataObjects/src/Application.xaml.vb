''' <summary>
''' Shows each exception left unhandled on the UI dispatcher in an OK/Cancel error box; Cancel shuts
''' the application down, and the exception is always marked handled.
''' </summary>
Public Class Application

    Private Sub Application_DispatcherUnhandledException(ByVal sender As System.Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        If Common.VB.Dialogs.CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", System.Windows.MessageBoxButton.OKCancel) = System.Windows.MessageBoxResult.Cancel Then
            Me.Shutdown()
        End If
        e.Handled = True
    End Sub

End Class
