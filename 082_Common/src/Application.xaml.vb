' Handles application-wide startup and unhandled UI exceptions. Startup registers the Syncfusion
' licence and shuts down if that throws. Any exception that escapes on the dispatcher is shown to
' the user and marked handled.
Imports System.Windows
Imports System.Windows.Threading
Imports Common.VB.Dialogs
Imports Syncfusion.Licensing

Public Class Application
    Inherits System.Windows.Application

#Region "Ereignisse/Eventhandler"

    Private Sub Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException

        ' Cancel ends the application and OK keeps it running. In both cases, setting Handled
        ' stops WPF from ending the process itself.
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) = MessageBoxResult.Cancel Then Shutdown()
        e.Handled = True

    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Try
            SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Me.Shutdown()
        End Try


    End Sub

#End Region

End Class
