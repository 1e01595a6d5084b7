' Drives a scheduler of absences from four navigation buttons: previous and next shift the shown
' date by 14 days, today jumps to the current date, and the calendar button asks for a date in a
' dialog. The main window reloads the absences for the new date first; only then does the
' scheduler move and get a fresh view model. The scheduler's own dialogs are always cancelled, so
' entries cannot be edited through them.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports Telerik.Windows.Controls

Namespace UserControls
    Partial Public Class ucAbwesenheit
        Inherits UserControl

        Public ReadOnly Property CurrentDate As DateTime
            Get
                ' Falls back to today while the scheduler does not exist yet, for example before
                ' the XAML has been loaded.
                If IsNothing(radschedAbwesenheit) Then
                    Return Date.Today
                Else
                    Return radschedAbwesenheit.CurrentDate
                End If
            End Get
        End Property

        Private Async Sub Event_radbtnAnsichtPrevNextToday_Click(sender As Object, e As RoutedEventArgs)
            Try
                Dim neuDatum = radschedAbwesenheit.CurrentDate

                ' Select Case True runs the first case whose sender matches by reference; any
                ' other sender keeps the current date but still triggers the reload.
                Select Case True
                    Case sender Is radbtnAnsichtPrevious
                        neuDatum = DateAdd(DateInterval.Day, -14, neuDatum)
                    Case sender Is radbtnAnsichtToday
                        neuDatum = Date.Today
                    Case sender Is radbtnAnsichtNext
                        neuDatum = DateAdd(DateInterval.Day, 14, neuDatum)
                    Case sender Is radbtnAnsichtKalender
                        Dim neuDatumKalender As New Windows.Kalender
                        neuDatumKalender.ShowDialog()
                        If Not neuDatumKalender.Cancel Then
                            ' When no date is picked, the nullable comparison yields Nothing,
                            ' which If treats as False, so the date stays unchanged.
                            If neuDatumKalender.radcalKalender.SelectedDate <> neuDatum Then neuDatum = neuDatumKalender.radcalKalender.SelectedDate.Value
                        End If
                        neuDatumKalender = Nothing
                End Select

                ' The reload must finish before the scheduler's date changes and its DataContext
                ' is replaced.
                Await DirectCast(Application.Current.MainWindow, Windows.MainWindow).AbwesenheitenAktualisierenAsync(neuDatum, True, True)

                radschedAbwesenheit.CurrentDate = neuDatum

                radschedAbwesenheit.DataContext = New ViewModels.AbwesenheitenViewModel
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub

        Private Sub Event_radschedAbwesenheit_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedAbwesenheit.ShowDialog
            Try
                ' Cancelling every dialog request suppresses all of the scheduler's built-in edit
                ' and delete dialogs.
                e.Cancel = True
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try
        End Sub
    End Class
End Namespace
