Namespace My
    ' The following events are available for MyApplication:
    ' Startup: Raised when the application starts, before the startup form is created.
    ' Shutdown: Raised after all application forms are closed.  This event is not raised if the application terminates abnormally.
    ' UnhandledException: Raised if the application encounters an unhandled exception.
    ' StartupNextInstance: Raised when launching a single-instance application and the application is already active.
    ' NetworkAvailabilityChanged: Raised when the network connection is connected or disconnected.
    Partial Friend Class MyApplication

        ' As the ThreadExceptionDialog of Windows Forms does on "Continue": the message is shown and the
        ' form stays open. Mono never shows that dialog and ends the program instead, e.g. when its
        ' SqlDataSourceEnumerator.GetDataSources (not implemented there) throws in frmImExport's Load.
        Private Sub MyApplication_UnhandledException(sender As Object, e As ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            MessageBox.Show(e.Exception.Message, "SQLImExport")
            e.ExitApplication = False
        End Sub

    End Class
End Namespace
