' Code-behind for a user control with a Telerik schedule view of projects that cannot be edited
' through that view. Both handlers cancel their event and mark it handled, so appointments cannot
' be deleted and the schedule's built-in dialogs never open. Errors are shown in the shared error
' message box.
Imports System
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Animation
Imports Common.VB

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.AnimationEffects

Partial Public Class ProjektKalender
    Inherits UserControl

    Public Sub New()

        Me.InitializeComponent()

    End Sub

#Region " Kalender "

    Private Sub Event_radschedProjektKalender_AppointmentDeleting(ByVal sender As Object, ByVal e As AppointmentDeletingEventArgs) Handles radschedProjektKalender.AppointmentDeleting
        Try

            ' Cancel stops the deletion. Handled keeps the routed event from being treated as
            ' unprocessed by further handlers.
            e.Cancel = True
            e.Handled = True

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radschedProjektKalender_ShowDialog(ByVal sender As Object, ByVal e As ShowDialogEventArgs) Handles radschedProjektKalender.ShowDialog
        Try

            e.Cancel = True
            e.Handled = True

        Catch ex As Exception
            Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub


#End Region
End Class
