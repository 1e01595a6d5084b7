' Code-behind for a Telerik schedule view that shows appointments taken from a shared list in the
' app settings, with day and week views, previous/today/next navigation, a saved zoom level and a
' button that calls Outlook. The scheduler's active view definition is the shared state: it picks
' the caption texts, the navigation step and which view's time ruler extent is saved or restored.
' Navigation asks the main window to refresh the appointment list for the new date.
' GetAppointmentSourceFromTermineOutlook turns that list into scheduler appointments. Each handler
' reports any exception in an error dialog instead of letting it escape.
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports Telerik.Windows.Controls

Namespace UserControls
''' <summary>
''' Interaktionslogik für ucTermine.xaml
''' </summary>
Partial Public Class ucTermine

    ''' <summary>
    ''' The caption texts change only for the day or week view; any other view keeps the old texts.
    ''' Scrolling to Settings.StartTimeScheduler afterwards puts the time ruler back at the
    ''' configured start hour after every range change.
    ''' </summary>
    Private Sub radschedOutlook_VisibleRangeChanged(sender As Object, e As EventArgs) Handles radschedOutlook.VisibleRangeChanged 'Zur Veränderung des Ergänzungstexts "nächster/vorheriger x"
        Try
            If (radschedOutlook.ActiveViewDefinition Is OutlookDayView) Then 'Tagesansicht aktiv
                txbAnsichtPrevious.Text = " vorheriger Tag "
                txbAnsichtNext.Text = " nächster Tag "
            ElseIf (radschedOutlook.ActiveViewDefinition Is OutlookWeekView) Then
                txbAnsichtPrevious.Text = " vorherige Woche "
                txbAnsichtNext.Text = " nächste Woche "
            End If
            radschedOutlook.ScrollTimeRuler(Settings.StartTimeScheduler, True, True)
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Works out the day offset from the button that was clicked and the active view. Today, and
    ''' Previous or Next while neither view is active, all leave add at 0, so they jump to today.
    ''' </summary>
    Private Sub Event_radbtnAnsichtPrevNextToday_Click(sender As Object, e As RoutedEventArgs)
        Dim add As Integer = 0
        Try
            Select Case True
                Case sender Is radbtnAnsichtPrevious
                    If (radschedOutlook.ActiveViewDefinition Is OutlookDayView) Then 'Tagesansicht aktiv
                        add = -1
                    ElseIf (radschedOutlook.ActiveViewDefinition Is OutlookWeekView) Then
                        add = -7
                    End If
                Case sender Is radbtnAnsichtToday
                Case sender Is radbtnAnsichtNext
                    If (radschedOutlook.ActiveViewDefinition Is OutlookDayView) Then 'Tagesansicht aktiv
                        add = +1
                    ElseIf (radschedOutlook.ActiveViewDefinition Is OutlookWeekView) Then
                        add = +7
                    End If
            End Select
            ' Example: in week view with the current date on the 10th, Next gives add = 7 and
            ' moves the date to the 17th. Previous in day view moves it back one day.
            If add = 0 Then radschedOutlook.CurrentDate = DateTime.Today Else radschedOutlook.CurrentDate = DateAdd(DateInterval.Day, add, radschedOutlook.CurrentDate)
            ' If the main window is not of type Windows.MainWindow, this cast throws and the error
            ' dialog below is shown.
            CType(My.Application.MainWindow, Windows.MainWindow).OutlookTermineAktualisierenAsync(radschedOutlook.CurrentDate, True) 'liefert terminliste 
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Public ReadOnly Property CurrentDate As DateTime
        Get
            ' Before the scheduler exists, this returns today instead of failing.
            If IsNothing(radschedOutlook) Then Return DateTime.Today
            Return radschedOutlook.CurrentDate
        End Get

    End Property

    ''' <summary>
    ''' Saves the zoom when the slider loses focus by storing the active view's MinTimeRulerExtent.
    ''' CInt rounds to the nearest integer, and exact halves go to the even number, so 12.5 is
    ''' stored as 12. If neither view is active, the old value is saved again unchanged.
    ''' </summary>
    Private Sub Event_radsldZoomOutlook_LostFocus(sender As Object, e As RoutedEventArgs) Handles radsldZoomOutlook.LostFocus
        Try
            If (radschedOutlook.ActiveViewDefinition Is OutlookDayView) Then 'Tagesansicht aktiv
                Classes.AppSettings.Einstellungen.MinTimeRulerExtent = CInt(OutlookDayView.MinTimeRulerExtent)
            ElseIf (radschedOutlook.ActiveViewDefinition Is OutlookWeekView) Then
                Classes.AppSettings.Einstellungen.MinTimeRulerExtent = CInt(OutlookWeekView.MinTimeRulerExtent)
            End If
            Classes.AppSettings.Einstellungen.SaveSettings()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_radschedOutlook_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedOutlook.ShowDialog
        Try
            ' Cancels every built-in dialog of the scheduler, so appointments cannot be created or
            ' edited through it.
            e.Cancel = True
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_OutlookÖffnen(sender As Object, e As RoutedEventArgs)
        Try
            OutlookÖffnen()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub
    Private Sub Event_radbtnAnsicht_Click(sender As Object, e As RoutedEventArgs)
        Try
            Dim hh As DateTime? = radschedOutlook.FirstVisibleTime  'Unterschied 1h zur Anzeige!!!

            If sender Is radbtnAnsichtTag Then
                ' The saved extent is applied only when the view actually changes, so the zoom
                ' saved on LostFocus comes back for the newly chosen view.
                If radschedOutlook.ActiveViewDefinition IsNot OutlookDayView Then
                    radschedOutlook.ActiveViewDefinition = OutlookDayView
                    OutlookDayView.MinTimeRulerExtent = Classes.AppSettings.Einstellungen.MinTimeRulerExtent
                End If
            ElseIf sender Is radbtnAnsichtWoche Then
                If radschedOutlook.ActiveViewDefinition IsNot OutlookWeekView Then
                    radschedOutlook.ActiveViewDefinition = OutlookWeekView
                    OutlookWeekView.MinTimeRulerExtent = Classes.AppSettings.Einstellungen.MinTimeRulerExtent
                End If
            End If
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub 'Ansicht-Taste(n) Click

    Private Sub Event_radschedOutlook_MouseDoubleClick(sender As Object, e As Input.MouseButtonEventArgs)
    End Sub
    Private Sub OutlookÖffnen()
        Try
            Classes.ProgramCaller.CallOutlook()
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole appointment source from Classes.AppSettings.OutlookDataContext.Liste. If
    ''' CDate or anything else in the loop throws, the source stays Nothing and the scheduler shows
    ''' no appointments.
    ''' </summary>
    Sub GetAppointmentSourceFromTermineOutlook() 'holt die Termine aus OutlookTermine zur Schedulerview-
        Dim appointmentsSource As New ObservableCollection(Of Telerik.Windows.Controls.ScheduleView.Appointment)()
        Dim brushGreen As Brush = New SolidColorBrush(Colors.LightGreen)
        Dim brushSalmon As Brush = New SolidColorBrush(Colors.LightSalmon)

        Try
            With radschedOutlook
                .AppointmentsSource = Nothing

                For Each t As Classes.Termin In Classes.AppSettings.OutlookDataContext.Liste
                    appointmentsSource.Add(New Telerik.Windows.Controls.ScheduleView.Appointment With {
                    .Start = CDate(t.StartZeit),
                    .[End] = CDate(t.EndeZeit),
                    .Subject = t.Bezeichnung,
                    .Body = CStr(IIf(IsNothing(t.Notiz), "für diesen Termin sind keine Notizen hinterlegt", t.Notiz)),
                    .Importance = Telerik.Windows.Controls.ScheduleView.Importance.None,
                    .IsAllDayEvent = t.IsAllDayEvent,
                    .Category = New Telerik.Windows.Controls.Category With {.CategoryBrush = CType(IIf(t.IsAllDayEvent, brushSalmon, brushGreen), Brush)}
                    })
                Next
                .AppointmentsSource = appointmentsSource
            End With
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs in Finally, so the info panel is cleared and the time ruler is scrolled back to
            ' the start hour whether the rebuild worked or failed.
            CType(My.Application.MainWindow, Windows.MainWindow).InfoPanel("", False)
            radschedOutlook.ScrollTimeRuler(Settings.StartTimeScheduler, True, True)
        End Try

    End Sub
End Class
End Namespace
