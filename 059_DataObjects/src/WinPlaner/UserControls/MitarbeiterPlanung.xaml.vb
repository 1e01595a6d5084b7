' Code-behind event handlers for the employee-planning schedule view, which keep the
' ScheduleView's appointments and the project items in AppSettings.Projekte in step. The
' appointment's Url holds the GUID of the matching project item. Deleting or editing an
' appointment scans every project's ItemsSource for that GUID, changes the item and persists it
' through PlanData.ProjektData.SetDataProjekt for AppSettings.SelectedDate. Built-in appointment
' dialogs are suppressed, so edits come only from direct interaction with the view.
#Region "Imports"

Imports System.Windows.Media

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.DragDrop
Imports Telerik.Windows.Controls.ScheduleView

Imports DataObjects
Imports DataObjects.Enumerations
Imports DataObjects.PlanOrders
Imports Common.VB.Dialogs

Imports WinPlaner.CompVar.Sichten_Einstellungen
Imports WinPlaner.LGTimelineView.Note

Imports System.Windows

#End Region


#Region "CodeBehindClass"
Namespace WinPlaner.UserControls
    Partial Public Class MitarbeiterPlanung

#Region "Class needed events"
        ''' <summary>
        ''' Shared, so subscribers attach on the class rather than on an instance; it is raised only
        ''' after an edited appointment has been persisted.
        ''' </summary>
        Public Shared Event UpdateAfterDragDrop As EventHandler
#End Region 'Class needed events

#Region "ScheduleView Events"

#Region "Event AppointmentDeleting"
        Private Sub Event_radschedMitarbeiterPlanung_AppointmentDeleting(ByVal sender As Object, ByVal e As AppointmentDeletingEventArgs) Handles radschedMitarbeiterPlanung.AppointmentDeleting
            Try
                ' The Url is the lookup key, compared against each item's GUID below.
                Dim strSuche = DirectCast(e.Appointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url
                For Each x In AppSettings.Projekte
                    For Each elmnt In x.ItemsSource
                        If elmnt.GUID = strSuche Then
                            ' Removing inside the For Each is followed at once by Exit Sub, so the
                            ' changed collection is never enumerated further.
                            x.ItemsSource.Remove(elmnt)
                            ' Passes Nothing for the GUID, unlike the edit handler, which passes
                            ' the item's GUID.
                            PlanData.ProjektData.SetDataProjekt(x.PrjNr, x.Reparatur, AppSettings.SelectedDate, Nothing, Nothing, True)
                            ' Only deletion sets this change flag; the edit handler raises
                            ' UpdateAfterDragDrop instead.
                            DragDropDataConverter.MitarbeiterplanungHasChanges = True
                            e.Handled = True
                            Exit Sub
                        End If
                    Next
                Next
            Catch ex As Exception
                ' Exceptions are shown to the user and not passed on, so the delete event still
                ' completes.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
#End Region 'Event AppointmentDeleting

#Region "Event AppointmentEdited" 'When the appointment was edited.
        Private Sub radschedMitarbeiterPlanung_AppointmentEdited(ByVal sender As Object, ByVal e As AppointmentEditedEventArgs) Handles radschedMitarbeiterPlanung.AppointmentEdited
            Try
                ' Day bounds are read from the project-overview timeline, not from this schedule
                ' view, and only their Hours parts are compared.
                Dim starttime = radschedViewTimeLineProjektÜbersicht.DayStartTime
                Dim endtime = radschedViewTimeLineProjektÜbersicht.DayEndTime
                Dim newStart = e.Appointment.Start
                Dim newEnd = e.Appointment.End
                Dim newUrl = DirectCast(e.Appointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url

                'Determine of time span
                For Each x In AppSettings.Projekte
                    For Each elmnt In x.ItemsSource
                        If elmnt.GUID = newUrl Then
                            Select Case True
                                ' Example with day start 8:00 and end 17:00: a new span of
                                ' 8:00–12:00 matches here (morning only), 13:00–17:00 matches the
                                ' next case (afternoon only), and 8:00–17:00 skips the first case
                                ' because its end is not before 17 and reaches the whole-day case.
                                Case DatePart(DateInterval.Hour, newStart) = starttime.Hours AndAlso DatePart(DateInterval.Hour, newEnd) < endtime.Hours
                                    'If start is at day start time and end is in the morning the appointment ends in the morning
                                    elmnt.VM = True
                                    elmnt.NM = False
                                Case DatePart(DateInterval.Hour, newStart) > starttime.Hours AndAlso DatePart(DateInterval.Hour, newEnd) = endtime.Hours
                                    'If start is in the afternoon and end is at day end time the appointment ends in the afternoon
                                    elmnt.VM = False
                                    elmnt.NM = True
                                Case DatePart(DateInterval.Hour, newStart) = starttime.Hours AndAlso DatePart(DateInterval.Hour, newEnd) = endtime.Hours
                                    'If start is at day start time and end is at day end time the appointment lasts whole day
                                    elmnt.VM = True
                                    elmnt.NM = True
                                Case Else
                                    ' After this message the item keeps its previous VM and NM
                                    ' flags, yet it is still persisted below.
                                    MessageBox.Show("Zeitspanne (Vor- bzw. Nachmittag oder kompletter Tag konnte nicht ermittelt werden.", "Sub.: Event_radschedMitarbeiterPlanung_AppointmentEditing prüfen...", MessageBoxButton.OK, MessageBoxImage.Stop)
                            End Select
                            ' Runs for every case, including Case Else.
                            PlanData.ProjektData.SetDataProjekt(x.PrjNr, x.Reparatur, AppSettings.SelectedDate, elmnt.GUID, Nothing, True)
                            RaiseEvent UpdateAfterDragDrop(Me, EventArgs.Empty)
                            Exit Sub
                        End If
                    Next
                Next
            Catch ex As Exception
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
#End Region 'Event AppointmentEdited

#Region "Event Loaded"
        Private Sub radschedMitarbeiterPlanung_Loaded(sender As Object, e As RoutedEventArgs) Handles radschedMitarbeiterPlanung.Loaded

        End Sub
#End Region 'Event Loaded

#Region "Event ShowDialog" 'Changing default dialogs to one of new edit dialog
        Private Sub radschedMitarbeiterPlanung_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedMitarbeiterPlanung.ShowDialog
            Select Case True
                ' Cancelling stops the built-in appointment edit dialog from opening.
                Case TypeOf e.DialogViewModel Is AppointmentDialogViewModel
                    e.Cancel = True
                Case TypeOf e.DialogViewModel Is SchedulerDialogViewModel
                    ' Other scheduler dialogs are not shown and are treated as confirmed with a
                    ' true result, so the action they guard goes ahead without a prompt.
                    e.DefaultDialogResult = True
                    e.Cancel = True
            End Select
        End Sub
#End Region 'Event ShowDialog

#End Region 'ScheduleView Events

    End Class
End Namespace
#End Region 'CodeBehindClass
