' Makes radschedProjektKalender effectively read-only from the user interface. Deleting an
' appointment is cancelled, and every dialog the ScheduleView raises through its ShowDialog event
' is suppressed, so users can view appointments but cannot remove or edit them through the
' control.
Imports System.Windows.Threading
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports DA.VB.DataAccess.SelectCommands

Public Class ProjektÜbersichtGeräte

#Region "Event-Handler"

  Private Sub Event_radschedProjektKalender_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedProjektKalender.AppointmentDeleting
    Try
      ' Cancel stops the ScheduleView from removing the appointment. Handled marks the event as
      ' dealt with.
      e.Cancel = True
      e.Handled = True
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub
  Private Sub Event_radschedProjektKalender_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedProjektKalender.ShowDialog
    Try
      ' Cancelling here stops the control from opening its edit or confirmation dialog at all.
      e.Cancel = True
      e.Handled = True
    Catch ex As Exception
      Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
    End Try
  End Sub

#End Region

End Class
