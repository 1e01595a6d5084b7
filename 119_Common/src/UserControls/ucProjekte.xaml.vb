' Handles the actions on the grid of due projects and repairs. Moving, deleting and cancelling
' take the selected Projekt through AusgewaehltesProjekt and call a DataSource method that reports
' failure through a ByRef string, which Fehler shows. Only on success do they remove the project
' from the shared AppSettings.ProjekteDataContext.Liste and rebind the grid. The two bulk handlers
' delete nothing themselves; they only raise RequestErinnerungenLoeschen.
Imports Classes
Imports Events

Namespace UserControls
    ''' <summary>
    ''' The projects and repairs whose reminders are due (tile PrjRep; MainWindow binds the grid to
    ''' AppSettings.ProjekteDataContext): open one in Velvelor, move, delete or cancel its reminder; the main window
    ''' deletes the reminders of a period that this control asks for.
    ''' </summary>
    Partial Public Class ucProjekte

        ''' <summary>
        ''' Raised with NurEigene True or False by the two bulk handlers; without a subscriber
        ''' nothing is deleted.
        ''' </summary>
        Public Event RequestErinnerungenLoeschen As EventHandler(Of RequestErinnerungenLoeschenEventArgs)

        ''' <summary>
        ''' The selected project, or Nothing after telling the user to select one.
        ''' </summary>
        Private Function AusgewaehltesProjekt(pstrTitel As String) As Projekt
            ' The message only informs: the function still returns TryCast of the selection,
            ' Nothing here, and a selected item that is not a Projekt also gives Nothing, without
            ' a message.
            If IsNothing(radgrdPrjRep.SelectedItem) Then
                MessageBox.Show("Bitte wählen Sie zuerst ein Projekt aus der Liste aus.", pstrTitel, MessageBoxButton.OK, MessageBoxImage.Information)
            End If
            Return TryCast(radgrdPrjRep.SelectedItem, Projekt)
        End Function

        ''' <summary>
        ''' Shows the error of a DataSource call (if any) and tells whether there was one.
        ''' </summary>
        Private Shared Function Fehler(pstrMsg As String, pstrErr As String) As Boolean
            ' Nothing or an empty string means success; any text opens the dialog and returns
            ' True, so the caller stops.
            If String.IsNullOrEmpty(pstrErr) Then Return False
            Common.VB.Dialogs.CdMsgBox.ShowMsg(pstrMsg, "Fehlermeldung", pstrMsg & vbCrLf & vbCrLf & pstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
            Return True
        End Function

        Private Sub Event_ProjektAufrufen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                Dim Projekt = AusgewaehltesProjekt("Projekt aufrufen")
                If IsNothing(Projekt) Then Return
                ' A project whose Kennzeichen is Reparatur is passed with R and every other with
                ' P, together with the project number and the FirmenNr of the shared data access.
                ProgramCaller.CallVelvelor(If(Projekt.Kennzeichen = Projekt.PrjKennzeichen.Reparatur, "R", "P"), Projekt.PrjNr, "", "", AppSettings.DataAccess.FirmenNr)
            Catch ex As Exception
                ' Exceptions end here in a dialog, so none leaves the event handler.
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        Private Sub Event_ProjektVerschieben(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                Dim Projekt = AusgewaehltesProjekt("Erinnerung verschieben")
                If IsNothing(Projekt) Then Return
                Dim NeuesDatum As New Windows.Kalender
                NeuesDatum.ShowDialog()
                ' Closing the calendar with Cancel or without a chosen date leaves the reminder as
                ' it is.
                If NeuesDatum.Cancel OrElse Not NeuesDatum.radcalKalender.SelectedDate.HasValue Then Return
                Dim sErr As String = ""
                Call New DataSource().ProjektVerschieben(Projekt, NeuesDatum.radcalKalender.SelectedDate.Value, sErr)
                If Fehler("Die Erinnerung konnte nicht verschoben werden.", sErr) Then Return
                ' a future date is no longer due: the project leaves the list
                If NeuesDatum.radcalKalender.SelectedDate.Value > Date.Today Then AppSettings.ProjekteDataContext.Liste.Remove(Projekt)
                ' A date of today or earlier keeps the project in the list; e.g. on the 10th,
                ' moving to the 10th keeps it and moving to the 11th removes it.
                radgrdPrjRep.Rebind()
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        Private Sub Event_ProjektLoeschen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                Dim Projekt = AusgewaehltesProjekt("Erinnerung löschen")
                If IsNothing(Projekt) Then Return
                Dim sErr As String = ""
                Call New DataSource().ProjektLoeschen(Projekt, sErr)
                If Fehler("Die Erinnerung konnte nicht gelöscht werden.", sErr) Then Return
                ' The shared list changes only after DataSource reported no error, so the grid
                ' keeps showing a project whose deletion failed.
                AppSettings.ProjekteDataContext.Liste.Remove(Projekt)
                radgrdPrjRep.Rebind()
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        Private Sub Event_ProjektAbsagen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                Dim Projekt = AusgewaehltesProjekt("Projekt absagen")
                If IsNothing(Projekt) Then Return
                ' Any answer other than Yes ends the handler before DataSource is called.
                If MessageBox.Show("Möchten Sie " & Projekt.PrjNr & " wirklich absagen?", "Projekt absagen", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then Return
                Dim sErr As String = ""
                Call New DataSource().ProjektAbsagen(Projekt, sErr)
                If Fehler("Das Projekt konnte nicht abgesagt werden.", sErr) Then Return
                AppSettings.ProjekteDataContext.Liste.Remove(Projekt)
                radgrdPrjRep.Rebind()
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        Private Sub Event_ErinnerungenLoeschenMeinBenutzer(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                RaiseEvent RequestErinnerungenLoeschen(Me, New RequestErinnerungenLoeschenEventArgs(True))
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        Private Sub Event_ErinnerungenLoeschen(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
            Try
                RaiseEvent RequestErinnerungenLoeschen(Me, New RequestErinnerungenLoeschenEventArgs(False))
            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex)
            End Try
        End Sub

    End Class
End Namespace
