' Catches exceptions that reach the WPF dispatcher unhandled, shows their message and stack trace,
' and lets the user continue or quit.
Imports System.Windows
Imports System.Windows.Threading

Class Application

    Private Sub Application_DispatcherUnhandledException(ByVal sender As Object, ByVal e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' Any error while building or showing the dialog is swallowed, leaving the original
        ' exception unhandled.
        Try
            Dim strMessage As String = "Fehler: " & e.Exception.Message & " in Modul:Application.Application_DispatcherUnhandledException()" & vbNewLine & vbNewLine
            strMessage &= e.Exception.StackTrace
            ' Cancel shuts the application down.
            If System.Windows.MessageBox.Show(strMessage, "Fehlermeldung...", MessageBoxButton.OKCancel, MessageBoxImage.Error) = MessageBoxResult.Cancel Then
                My.Application.Shutdown()
            End If
            ' Marking it handled stops WPF from ending the process after OK.
            e.Handled = True
        Catch ex As Exception

        End Try
    End Sub

End Class
