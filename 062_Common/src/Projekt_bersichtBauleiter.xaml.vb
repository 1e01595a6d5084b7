Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Data
Imports Common.VB.Dialogs




Partial Public Class ProjektÜbersichtBauleiter
    ''' <summary>
    ''' unterdrückt das Entfernen eines Termins per Löschtaste
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radschedProjektKalender_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedProjektKalender.AppointmentDeleting

        Try
            ' Löschen unterdrücken
            e.Cancel = True
            ' Cancel stops the deletion and Handled keeps the Delete key from acting any further,
            ' so appointments here cannot be removed.
            e.Handled = True


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' unterdrückt Doppelklicken auf einen Termin
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radschedProjektKalender_ShowDialog(ByVal sender As Object, ByVal e As ShowDialogEventArgs) Handles radschedProjektKalender.ShowDialog

        Try
            ' Dialog unterdrücken
            e.Cancel = True
            ' With Cancel set, the edit dialog never opens, so the timeline stays read-only for
            ' appointments.
            e.Handled = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
