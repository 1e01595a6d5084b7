' Part of the main window: it copies the daily planning for the coming days into an Outlook
' calendar and handles several UI events. The upload checks that Outlook is installed and a
' calendar is configured, and loads the projects for the date range. It then deletes the entries
' that earlier runs tagged and creates one tagged appointment per project, so the next run can
' find and replace them. The notes text box keeps its text in the shared field _Notizen when it
' gets focus, so that on leaving it can save only a changed text for AppSettings.SelectedDate.
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports PlanData
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView


Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' Reports through prefstrErrMsg instead of throwing: the message is empty on success, and each
    ''' early exit or caught exception sets and logs it. A failure while reading the old
    ''' appointments is the one case that is only logged as a warning and does not set the message.
    ''' </summary>
    Public Sub TagesplanungUploadToOutlook(ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""

        Try

            If Not OutlookHelper.IsOutlookInstalled Then
                prefstrErrMsg = "Keine Projekte aus der Tagesplanung in den Outlook-Kalender übertragen. Grund: kein Outlook installiert."
                Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Warning, "")
                Exit Sub
            End If
            If String.IsNullOrEmpty(AppSettings.Einstellungen.Firma.OutlookKalender) Then
                prefstrErrMsg = "Keine Projekte aus der Tagesplanung in den Outlook-Kalender übertragen. Grund: Es wurde noch kein Outlook-Kalender in der WinPlaner-Konfiguration ausgewählt."
                Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Warning, "")
                Exit Sub
            End If

            Dim dtmStart As Date = Date.Today
            Dim dtmStartTime As DateTime = dtmStart.Date
            ' The range includes both ends: with TagesplanungUploadZeitraumTage = 5 and today a
            ' Monday, dtmEnd is Friday; a value of 1 gives today only.
            Dim dtmEnd As Date = dtmStartTime.AddDays(AppSettings.Einstellungen.Firma.TagesplanungUploadZeitraumTage - 1)

            ' Projektdaten laden (Zeitraum: heute + Anzahl verfügbarer Arbeitstage...
            Dim strErrMsg As String = ""
            Dim dstProjektdatenZeitraum As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strErrMsg, String.Empty, False, dtmStart, dtmEnd, True, True)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                prefstrErrMsg = "Fehler beim Laden der Projekte aus der aktuellen Tagesplanung" & vbNewLine & strErrMsg
                Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
                Exit Sub
            End If

            ' Start data is loaded for the selected date, not for today, and both data sets are
            ' merged into the project objects below.
            Dim dstProjektStartdatenLT As DataSet = ProjektData.GetDataProjekteStart(AppSettings.SelectedDate, String.Empty)

            ' konvertiere Daten in ein generisches Projektdatenobjekt
            Dim listDOProjekteTagesplanung As New List(Of DataObjectProjekt)
            ProjektData.InitProjekteTagesplanungByDataSet(listDOProjekteTagesplanung, dstProjektdatenZeitraum, dstProjektStartdatenLT)

            ' The configured calendar name is turned into a folder path by prefixing "\\". If it
            ' cannot be resolved, the method stops before anything is deleted.
            Dim folderOutlook = AppSettings.OutlookHelper.GetFolderByPath("\\" & AppSettings.Einstellungen.Firma.OutlookKalender)
            If IsNothing(folderOutlook) Then
                prefstrErrMsg = "Fehler beim Einlesen des Outlook-Kalenders" & vbNewLine & "Bitte stellen Sie sicher, dass Sie Zugriff auf diesen Outlook-Kalender haben:" & vbNewLine & AppSettings.Einstellungen.Firma.OutlookKalender
                Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
                Exit Sub
            End If

            ' Lösche bisherige Projekte aus der Tagesplanung aus dem Outlook-Kalender
            Dim outlookAppointments As List(Of Microsoft.Office.Interop.Outlook.AppointmentItem) = Nothing
            Try
                ' The filter matches only items tagged with the Datenquelle value written below
                ' and starting on or after today at 00:00, so entries from earlier days stay in
                ' the calendar. If the query fails, the upload continues without deleting, and old
                ' entries remain next to the new ones.
                outlookAppointments = AppSettings.OutlookHelper.GetAppointments(folderOutlook, "[Datenquelle] = 'WinPlaner Tagesplanung' AND [Start] >= '" & Format(dtmStart, "dd.MM.yyyy") & " 00:00'", False)
            Catch ex As Exception
                Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Warning, "")
            End Try
            If Not IsNothing(outlookAppointments) Then
                For Each outlookTask As Microsoft.Office.Interop.Outlook.AppointmentItem In outlookAppointments
                    outlookTask.Delete()
                Next
            End If

            ' Neue Projekte aus der Tagesplanung in den Kalender übertragen
            For Each DOProjekt In listDOProjekteTagesplanung
                ' The project number "99999999" gets the fixed subject instead of number and
                ' Suchbegriff.
                Dim boolBLC As Boolean = DOProjekt.PrjNr = "99999999"
                Dim strSubject As String = If(boolBLC, "Krankheit, Urlaub, Instandsetzung, ...", DOProjekt.PrjNr & " - " & DOProjekt.Suchbegriff)
                ' The body has one line per planning item in ItemsSource, and each item needs
                ' Beginn and Ende values. For example, ArbZeitMin = 450 shows as 7.5 hours,
                ' formatted with the current culture.
                Dim strBegrüßung = String.Join(vbNewLine, (From mi In DOProjekt.ItemsSource Select mi.Name & ": " & mi.Beginn.Value.ToString("dd.MM.yyyy") & ", " & mi.Beginn.Value.ToString("HH:mm") & " - " & mi.Ende.Value.ToString("HH:mm") & " Uhr (Arbeitszeit: " & (mi.ArbZeitMin / 60).ToString & " Std.)"))
                If Not String.IsNullOrEmpty(DOProjekt.Notizen) Then
                    strBegrüßung &= vbNewLine & vbNewLine & "Notizen:" & vbNewLine & DOProjekt.Notizen
                End If

                Dim boolAllDayEvent As Boolean

                ' Both dates come from the first item, so ItemsSource must not be empty. An empty
                ' list throws into the outer handler, which stops the loop, and the appointments
                ' already created stay.
                Dim dtmStartdate As Date = DOProjekt.ItemsSource(0).Datum ' fest auf den ersten Tag des Projektes setzen!'
                Dim dtmEndDate As Date = DOProjekt.ItemsSource(0).Datum

                ' Only the hour decides: with PrjStart at 07:30, the result is a timed entry on
                ' the first day from 07:30 to 09:30. A start at 00:45 has hour 0 and becomes an
                ' all-day entry, because the minutes are ignored.
                If DatePart(DateInterval.Hour, DOProjekt.PrjStart.Value) > 0 Then
                    ' Einzeltag mit Uhrzeit...
                    boolAllDayEvent = False
                    dtmStartdate = New Date(DatePart(DateInterval.Year, dtmStartdate), DatePart(DateInterval.Month, dtmStartdate), DatePart(DateInterval.Day, dtmStartdate), DatePart(DateInterval.Hour, DOProjekt.PrjStart.Value), DatePart(DateInterval.Minute, DOProjekt.PrjStart.Value), 0)
                    dtmEndDate = dtmStartdate.AddHours(2) ' Grund: Outlook anzeigefehler...'
                Else
                    boolAllDayEvent = True
                End If

                Dim appItem As Microsoft.Office.Interop.Outlook.AppointmentItem = AppSettings.OutlookHelper.CreateAppointment(folderOutlook, strSubject, strBegrüßung, boolAllDayEvent, dtmStartdate, dtmEndDate, "")
                ' definieren, dass die Kalendereinträge aus der Tagesplanung stammen....
                appItem.UserProperties.Add("Datenquelle", Microsoft.Office.Interop.Outlook.OlUserPropertyType.olText)
                ' This text must match the filter string used in the delete query exactly;
                ' otherwise the next upload will not remove these entries.
                appItem.UserProperties.Item("Datenquelle").Value = "WinPlaner Tagesplanung"
                ' Saving stores the appointment together with the user property that marks it for
                ' later deletion.
                appItem.Save()
            Next

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
        End Try

    End Sub

#Region "Allgemeine Events"


    ''' <summary>
    ''' Auswahl Bauleiter in Tagesplanung wird verändert...
    ''' </summary>
    Private Sub Event_radcboBauleiter_DropDownClosed(sender As Object, e As System.EventArgs) Handles radcboBauleiter.DropDownClosed
        Try
            If Not IsNothing(Me.radcboBauleiter.SelectedItem) Then
                ' The Tag of the selected item holds the number. The planning is reloaded and laid
                ' out again only when a different number is chosen.
                Dim strBauleiterNummer As String = CStr(DirectCast(Me.radcboBauleiter.SelectedItem, RadComboBoxItem).Tag)

                If strBauleiterNummer <> AppSettings.BauleiterNummer Then
                    AppSettings.BauleiterNummer = strBauleiterNummer
                    Me.SetDataTagesplanung()
                    Me.UpdateLayoutPlanung()
                End If

            End If
            ' Focus goes back to the project grid whether or not the selection changed.
            Me.radgrdProjekte.Focus()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#Region "Notizen zum Tag"

    Private Sub Event_txtNotizen_GotFocus(sender As Object, e As RoutedEventArgs) Handles txtNotizen.GotFocus
        Try
            ' This snapshot is what the LostFocus handler compares against to decide whether to
            ' save.
            _Notizen = txtNotizen.Text
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_txbNotizen_LostFocus(sender As Object, e As RoutedEventArgs) Handles txtNotizen.LostFocus
        Try
            ' The comparison uses the untrimmed text but the trimmed text is stored, so adding
            ' only trailing spaces still writes the same trimmed notes again.
            If txtNotizen.Text <> _Notizen Then
                ProjektData.SetDataNotizen(AppSettings.SelectedDate, txtNotizen.Text.Trim())
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_btnDeleteNotizen_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) _
Handles btnDeleteNotizen.Click
        Try
            With Me.txtNotizen
                ' AndAlso skips the confirmation when the box holds only whitespace, and nothing
                ' is cleared unless the user answers Yes.
                If (.Text.Trim.Length > 0) AndAlso (MessageBox.Show(Me, "Notizen löschen?", "Tagesplanung Notizen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes) Then
                    .Text = String.Empty
                    ProjektData.SetDataNotizen(AppSettings.SelectedDate, String.Empty)
                End If
            End With
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#End Region

#Region "Menü Windows am oberen Fensterrand"


    Private Sub Event_radmnuMain_GotFocus(sender As Object, e As RoutedEventArgs) Handles radmnuMain.GotFocus
        Try
            ' Moving focus to the menu runs CheckNotizen.
            CheckNotizen()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub


#End Region

#Region "Projektdatenliste - Tagesplanung..."

    Private Sub Event_radgrdProjekte_SelectedCellsChanged(sender As Object,
                                                      e As GridViewSelectedCellsChangedEventArgs) Handles radgrdProjekte.SelectedCellsChanged
        ' Only projects already placed in the daily planning are scrolled into view and outlined.
        ' The Reparatur flag is passed on to the outlining.
        If Not IsNothing(Me.radgrdProjekte.SelectedItem) Then
            Dim DOProjekt As DataObjectProjekt = DirectCast(Me.radgrdProjekte.SelectedItem, DataObjectProjekt)
            If DOProjekt.InTagesplanung Then
                BringProjektIntoVisibleView(DOProjekt.PrjNr)
                BorderlineProjekt(DOProjekt.PrjNr, DOProjekt.Reparatur)
            End If
        End If
    End Sub

#End Region

#Region "Mitarbeiterliste..."


    Private Sub Event_chkMitarbeiterAktiv_CheckedUnChecked(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is CheckBox Then
                With Me.radgrdMitarbeiter
                    ' GetValueOrDefault treats an indeterminate checkbox as unchecked, which loads
                    ' GetDataMitarbeiter(True, True).
                    If DirectCast(sender, CheckBox).IsChecked.GetValueOrDefault Then
                        .ItemsSource = ProjektData.GetDataMitarbeiter(False, True)
                    Else
                        .ItemsSource = ProjektData.GetDataMitarbeiter(True, True)
                    End If
                    ' Project relations are recomputed after the employee list is replaced and
                    ' before Rebind, so the grid shows the new list with its relations.
                    DragDropActions.SetPositionenProjektBezüge()
                    .Rebind()
                End With
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "Overhead Info.."

    Private Sub Event_radbtnConfig_Click(sender As Object, e As RoutedEventArgs)

    End Sub


#End Region

#Region "Fields - Controls"


#End Region

End Class
