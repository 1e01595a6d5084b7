' Handles the main window's buttons and menu items for Bauphasen and projects, and hands each
' action on to methods of Main such as BauphaseGerätDelete, BauphaseEdit, BauphaseInsert,
' BauphaseSplit and ProjektEdit. The Bauphase handlers take the selected appointment from the
' schedule view chosen by AppSettings.EinstellungenFirma.AnsichtDefaultEnum: either the standard
' project overview or the Kolonnenplanung view. In the standard view they refuse appointments
' whose Location is "ArbAuf". Delete, edit and split then use the appointment's Url to find the
' Bauphase in the shared list AppSettings.ProjektÜbersichtBauphasen. The Bausteine import builds
' new Bauphase objects one after another, adds them to that list, then sorts, recalculates and
' reloads the project view. Each handler catches every exception and shows its message together
' with the handler's own name.
Option Strict Off
Option Explicit On

Imports Common.VB.Data.Entities
Imports CommonPlanBZP
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports System.Windows

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Löschen einer markierten Bauphase
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnBauphaseDelete_Click(sender As Object, e As RoutedEventArgs)
        ' app stays Nothing when nothing is selected, or when the view setting is neither Standard
        ' nor Kolonnenplanung; both cases end in the "please select" message further down.
        Try
            Dim app As Telerik.Windows.Controls.ScheduleView.Appointment = Nothing
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                If Not IsNothing(radSchedProjektÜbersicht.SelectedAppointment) Then
                    ' CType throws if the selected occurrence is not an Appointment, and the Catch
                    ' block below then reports the error.
                    app = CType(radSchedProjektÜbersicht.SelectedAppointment, Appointment)
                    ' prüfen, ob Bauphase nicht aus WinGALLENEX stammt (Location=ArbAuf), dann Löschen verhindern
                    If Not IsNothing(app.Location) AndAlso app.Location = "ArbAuf" Then
                        ' The "ArbAuf" check runs only for the standard view; a selection in the
                        ' Kolonnenplanung view goes straight on to the wage check.
                        MessageBox.Show("Diese Funktion ist bei Arbeitsaufträgen (WinGALLENEX) nicht zulässig!", "Prüfe Arbeitsauftrag...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                If Not IsNothing(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment) Then
                    app = CType(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment, Appointment)
                End If
            End If
            If Not IsNothing(app) Then
                ' The appointment's Url is the key that links the schedule item to its Bauphase
                ' object in the shared list, which must be filled for the current project.
                Dim b As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(x As Bauphase) x.URL = app.Url)
                Dim datBis As Date = Date.Today
                ' Passes the phase's project number, repair flag and Beginn–Ende range with today
                ' as datBis; any result above zero means wage values are already recorded and
                ' blocks the delete.
                If BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(b.PrjNr, b.Reparatur, b.Beginn, b.Ende, datBis, 0) > 0 Then
                    ' Info ausgeben
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & b.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbNewLine & "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                Else
                    ' Bauphase gerät löschen
                    BauphaseGerätDelete(app.Url, True, False)
                End If
                ' Marks the routed click as handled after either outcome, so it does not travel
                ' further up; the ArbAuf exit and the no-selection path leave it unhandled.
                e.Handled = True
            Else
                ' Reached only when neither view gave a selected appointment.
                MessageBox.Show(Me, "Bitte wählen Sie die Bauphase aus die gelöscht werden soll.", "Baupahse löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnBauphaseDelete_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Bearbeiten einer markierten Bauphase
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnBauphaseEdit_Click(sender As Object, e As RoutedEventArgs)
        ' Follows the same selection and guard sequence as the delete handler, but ends in
        ' BauphaseEdit.
        Dim gerät As Appointment = Nothing
        Try
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                If Not IsNothing(radSchedProjektÜbersicht.SelectedAppointment) Then
                    gerät = CType(radSchedProjektÜbersicht.SelectedAppointment, Appointment)
                    ' prüfen, ob Bauphase nicht aus WinGALLENEX stammt (Location=ArbAuf), dann Bearbeiten verhindern
                    If Not IsNothing(gerät.Location) AndAlso gerät.Location = "ArbAuf" Then
                        MessageBox.Show("Diese Funktion ist bei Arbeitsaufträgen (WinGALLENEX) nicht zulässig!", "Prüfe Arbeitsauftrag...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Exit Sub
                    End If
                End If
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                If Not IsNothing(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment) Then
                    gerät = CType(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment, Appointment)
                End If
            End If
            If Not IsNothing(gerät) Then
                Dim b As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(x As Bauphase) x.URL = gerät.Url)
                Dim datBis As Date = Date.Today
                If BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(b.PrjNr, b.Reparatur, b.Beginn, b.Ende, datBis, 0) > 0 Then
                    ' Info ausgeben
                    MessageBox.Show("Für den betroffenen Zeitraum und die zugeordneten Mitarbeiter wurden für das Projekt: " & b.PrjNr & " bereits Lohnwerte in der Nachkalkulation erfasst." & vbNewLine & "Dadurch dürfen nachträglich keine Änderungen mehr in der Bauphase vorgenommen werden.", "Prüfe Lohnwerte aus der Nachkalkulation", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' Leaving here means BauphaseEdit runs only when the Nachkalkulation check
                    ' returns zero or less.
                    Exit Sub
                End If
                ' The Url identifies the phase to edit; the wage check above has already passed
                ' for this phase's date range.
                BauphaseEdit(gerät.Url, False)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnBauphaseEdit_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Neue BauphaseInsert einfügen über InputDialog
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnBauphaseInsert_Click(sender As Object, e As RoutedEventArgs)
        ' Unlike delete and edit, this handler casts the selection without checking it first;
        ' casting Nothing gives Nothing, so an empty selection becomes gerät = Nothing.
        Dim gerät As Appointment = Nothing
        Try
            ' je nach Ansicht
            ' Standardansicht => 1. Option
            ' Kolonnenansicht => 2. Option
            ' bei einer Kolonne, aus dem rechten Bildschirmbereich ein Projekt zuweisungen
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                ' In the Kolonnenplanung view no ArbAuf check is made, so any selected appointment
                ' may serve as the base for a new phase.
                gerät = CType(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment, Appointment)
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                gerät = CType(radSchedProjektÜbersicht.SelectedAppointment, Appointment)
                ' prüfen, ob Bauphase nicht aus WinGALLENEX stammt (Location=ArbAuf), dann Hinzufügen verhindern
                If Not IsNothing(gerät) AndAlso Not IsNothing(gerät.Location) AndAlso gerät.Location = "ArbAuf" Then
                    MessageBox.Show("Diese Funktion ist bei Arbeitsaufträgen (WinGALLENEX) nicht zulässig!", "Prüfe Arbeitsauftrag...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If
            ' With no selection, the standard view starts a new Bauphase without a base Url, while
            ' the Kolonnenplanung view refuses, because there the project must come from drag and
            ' drop or from a selected phase.
            If IsNothing(gerät) Then
                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    ' Bausteine hinzufügen (ChildAppointment) deaktiviert Info ausgeben
                    MessageBox.Show("Sie müssen in der Kolonnenansicht bei neuen Bauphasen ein Projekt auswählen. Dies erfolgt über die Auswahl im rechten Bildschirmbereich (Drag and Drop)." & vbNewLine & "Oder Sie wählen vorher eine bereits vorhandene Bauphase aus und wählen anschließend die Funktion [Hinzufügen].", "Bauphasen hinzufügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                    ' Stops before BauphaseInsert, so the Kolonnenplanung view never creates a
                    ' phase without a base appointment.
                    Exit Sub
                Else
                    ' neue Bauphase erfassen
                    BauphaseInsert(Nothing, 0, Date.MinValue)
                End If
            Else
                ' es kann nur eine neue Bauphase hinzugefügt werden (ParentAppointment)
                BauphaseInsert(gerät.Url, 0, Date.MinValue)
            End If


        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnBauphaseInsert_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Bauphase teilen (Unterbrechung)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnBauphaseSplit_Click(sender As Object, e As RoutedEventArgs)
        ' Split follows the insert pattern: an unchecked cast of the selection, with the ArbAuf
        ' guard only in the standard view.
        Try
            Dim gerät As Appointment = Nothing

            ' je nach Ansicht
            ' Standardansicht => 1. Option
            ' Kolonnenansicht => 2. Option
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                gerät = CType(Kolonnenplanung.radschedKolonnenÜbersicht.SelectedAppointment, Appointment)
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                gerät = CType(radSchedProjektÜbersicht.SelectedAppointment, Appointment)
                ' prüfen, ob Bauphase nicht aus WinGALLENEX stammt (Location=ArbAuf), dann Teilen verhindern
                If Not IsNothing(gerät) AndAlso Not IsNothing(gerät.Location) AndAlso gerät.Location = "ArbAuf" Then
                    MessageBox.Show("Diese Funktion ist bei Arbeitsaufträgen (WinGALLENEX) nicht zulässig!", "Prüfe Arbeitsauftrag...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Exit Sub
                End If
            End If
            ' Without a selected appointment there is no Url to look up, so the handler stops
            ' here.
            If IsNothing(gerät) Then
                MessageBox.Show(Me, "Bitte wählen Sie die Bauphase aus die unterbrochen werden soll.", "Bauphase unterbrechen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            ' Bauphasen-Obj anhand guid ermitteln
            Dim b As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(Function(x As Bauphase) x.URL = gerät.Url)
            ' eine neue Bauphase wird angehängt, die alte Bauphase im Ende entsprechend neu festgelegt
            If b.Dauer = 1 Then
                ' es wird mind. ein Tag mehr an Dauer benötigt
                MessageBox.Show(Me, "Eine Unterbrechung der Bauphase ist erst bei einer Dauer von min. 2 Tagen möglich.", "Bauphase unterbrechen...", MessageBoxButton.OK, MessageBoxImage.Information)
                ' Only a Dauer of exactly 1 is refused here; a phase must span at least two days
                ' to be cut into two parts.
                Exit Sub
            End If
            Dim datMin As Date = Date.Today
            ' BauphaseSplit receives only the Url; it does the cutting itself, appending a new
            ' phase and moving the old phase's end.
            BauphaseSplit(gerät.Url)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnBauphaseSplit_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Start einer WinBZPPlanung
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnWinPlaner_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Always reads the standard project overview, whatever view is configured; with no
            ' selection, Nothing is passed on to StartWinPlaner.
            Dim occurence As IOccurrence = radSchedProjektÜbersicht.SelectedAppointment
            Dim appoint As String
            If IsNothing(occurence) Then
                appoint = Nothing
            Else
                ' Only the appointment's Url is handed on; the cast throws if the occurrence is
                ' not an Appointment.
                appoint = CType(occurence, Appointment).Url
            End If
            StartWinPlaner(appoint)
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnWinPlaner_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Applikation beenden
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_btnBeenden_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Ends the WPF application through the current Application object; any error is still
            ' reported through the message box.
            Application.Current.Shutdown()
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnBeenden_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Hinweis zur Mehrfachzuordnung anzeigen (am Menüeintrag wird der ToolTip hinterlegt)
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub Event_radmnuitmInfo_Click(sender As Object, e As RoutedEventArgs) Handles radmnuitmInfo.Click
        Try
            Dim ausgabe As String = ""
            ' The text comes from the menu item's own ToolTip, so changing that ToolTip in the
            ' window's markup changes what this box shows.
            ausgabe = CStr(CType(sender, Telerik.Windows.Controls.RadMenuItem).ToolTip)
            ' An empty ToolTip produces no message box at all.
            If ausgabe.Length > 0 Then
                MessageBox.Show(Me, ausgabe, "Mehrfachzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radmnuitmInfo_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Imports chosen Projektbausteine as new Bauphasen of the selected project; only the standard
    ''' view supports this.
    ''' </summary>
    Private Sub Event_btnProjektBausteineEinfügen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektBausteineEinfügen.Click
        Try
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                MessageBox.Show("Diese Funktion ist in der Kolonnenansicht nicht möglich.", "Bausteine einfügen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            Dim repa As Boolean = False
            ' repa starts False and is tested after this call, so the call is what can mark the
            ' selection as a repair project.
            Dim prjNr As String = GetProjektNrFromScheduleView(repa)
            If repa = True Then
                ' nachfragen, welcher Reparaturauftrag
                Dim prjList As List(Of DataObjects.ProjektAuswahl) = AppSettings.GetReparaturProjekteFromProjektAuswahl()
                Dim Dialog As New ProjektAuswahl
                With Dialog
                    .Title = "Projektauswahl Reparatur..."
                    .txbInfotext.Text = "Welchem Projekt soll(en) die Bauphase(n) zugeordnet werden?"
                    .radgrdProjekte.ItemsSource = prjList
                    .ShowDialog()
                    ' Closing the dialog without a selected row cancels the whole import.
                    If IsNothing(.radgrdProjekte.SelectedItem) Then
                        Exit Sub
                    Else
                        ' The project picked in the dialog replaces the number read from the
                        ' schedule view.
                        prjNr = CType(.radgrdProjekte.SelectedItem, DataObjects.ProjektAuswahl).PrjNr
                    End If
                End With
            End If
            ' prüfen ob gültig
            If IsNothing(prjNr) Then
                ' A missing project number stops the import before the Bausteine dialog opens.
                MessageBox.Show(Me, "Bitte wählen Sie ein Projekt aus." & vbNewLine & "Klicken Sie hierzu innerhalb der Projektübersicht auf die Zeile mit dem Projekt (beliebiger Tag) und wiederholen Sie anschließend den Vorgang.", "Projekt löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            ' Projektbausteine einfügen, oder neue Baupahsen erstellen oder Projekt explizit öffnen
            Dim bau As New ProjektBausteineEinfügen
            With bau
                ' Reset before the dialog opens, so only the dialog itself can switch the import
                ' on.
                .ImportData = False
                ' The dialog's master grid must already hold its Bausteine list once it is
                ' constructed; an empty list ends the handler without showing the dialog.
                If CType(.radgrdProjektBausteineMaster.ItemsSource, List(Of DataObjects.ProjektBaustein)).Count = 0 Then
                    MessageBox.Show(Me, "Es wurden noch keine Projektbausteine hinterlegt.", "Projektbausteine...", MessageBoxButton.OK, MessageBoxImage.Information)
                    bau = Nothing
                    Exit Sub
                End If
                ' Dialog-Fenster
                .ShowDialog()

                If .ImportData = True AndAlso Not IsNothing(.ProjektBausteine) Then
                    Dim NewPosition As Integer = 0
                    ' Anzahl Bausteine nach Löschungen ermitteln
                    For Each Project As DataObjects.ProjektBaustein In .ProjektBausteine
                        If Project.Checked = True Then
                            NewPosition += 1
                        End If
                    Next

                    ' Nothing checked means nothing to import, so the handler returns without
                    ' asking.
                    If NewPosition = 0 Then
                        Exit Sub
                    End If

                    Dim result As MessageBoxResult = MessageBox.Show(Me, NewPosition.ToString & " Baustein(e) in Projekt: " & prjNr & " importieren?", "Bausteine einfügen...", MessageBoxButton.YesNo)
                    If result <> MessageBoxResult.Yes Then
                        Exit Sub
                    End If


                    ' nun die entsprechenden Bausteine hinzufügen
                    Dim bauphaseNr As Integer = 0
                    ' Start values that GetNewParameterBauphase receives together with the project
                    ' and the repair flag, so it can continue from the project's last Bauphase.
                    Dim datBeginVon As Date = #1/1/2000#
                    Dim Color As Integer = 1
                    ' letzte Bauphase ermitteln und dessen Werte verwenden
                    GetNewParameterBauphase(prjNr, bauphaseNr, datBeginVon, Color, repa)

                    ' prüfen, ob ein Datum ausgewöhlt wurde
                    Dim auswahlSlot As Slot = radSchedProjektÜbersicht.SelectedSlot
                    ' A time slot selected in the project overview overrides the start date taken
                    ' from the last Bauphase.
                    If Not IsNothing(auswahlSlot) Then
                        datBeginVon = auswahlSlot.Start
                    End If

                    ' der erste Eintrag soll als neue Bauphase verwendet werden
                    Dim first As Boolean = True
                    ' Each checked Baustein becomes one Bauphase; the loop carries the phase
                    ' number, the color and the start date over from one phase to the next.
                    For Each item As DataObjects.ProjektBaustein In .ProjektBausteine
                        If item.Checked = True Then
                            ' neuen Baustein anlegen
                            Dim bauphase2 As New Bauphase
                            bauphase2.Bauphase = bauphaseNr
                            bauphase2.Beginn = datBeginVon
                            bauphase2.Bemerkung = ""
                            ' The Baustein's name is passed through RemoveSonderzeichen before it
                            ' becomes the phase's Bezeichnung.
                            bauphase2.Bezeichnung = BZPData.ProjektData.RemoveSonderzeichen(item.Bezeichnung)
                            bauphase2.ColorIndex = Color
                            bauphase2.Dauer = item.Dauer
                            ' The end date comes from Beginn, Dauer and the phase's SamstagArbeit
                            ' setting, so it must be computed after those are set.
                            bauphase2.Ende = DateTimeFunctions.DateBauphaseEnde(bauphase2.Beginn, bauphase2.Dauer, bauphase2.SamstagArbeit)
                            bauphase2.MitarbeiterAnzahl = item.AnzahlMitarbeiter
                            ' Adds one placeholder "9999" per worker, e.g. AnzahlMitarbeiter 3
                            ' gives "9999;9999;9999;", and the trailing separator is cut below.
                            For i As Integer = 1 To bauphase2.MitarbeiterAnzahl
                                bauphase2.MitarbeiterNachkalk &= "9999" & ";"
                            Next
                            If bauphase2.MitarbeiterNachkalk.EndsWith(";") Then
                                bauphase2.MitarbeiterNachkalk = bauphase2.MitarbeiterNachkalk.Substring(0, bauphase2.MitarbeiterNachkalk.Length - 1)
                            End If
                            bauphase2.PrjNr = prjNr
                            ' Each phase gets a new GUID as its URL, which is the key the schedule
                            ' appointments use to find it.
                            bauphase2.URL = Guid.NewGuid.ToString
                            ' Effort is workers times days, e.g. 3 workers for 4 days gives an
                            ' Aufwand of 12.
                            bauphase2.Aufwand = bauphase2.MitarbeiterAnzahl * item.Dauer
                            bauphase2.Verzug = 0 ' Verzug
                            bauphase2.Reparatur = repa
                            ' Vorgängerbauphase
                            If first = True Then
                                bauphase2.VorgängerBauphase = 0
                                first = False
                            Else
                                bauphase2.VorgängerBauphase = bauphaseNr - 1
                            End If

                            ' The phase joins the shared list before its resource is inserted, and
                            ' before the sort and recalculation that run after the loop.
                            AppSettings.ProjektÜbersichtBauphasen.Add(bauphase2)
                            ' Mitarbeiter zuweisen (Mit 9999)
                            Dim CalcHours As Integer = 0
                            ' Assigns the placeholder employee "9999" with the phase's worker
                            ' count.
                            BZPData.ProjektData.InsertResource(bauphase2, 0, "9999", CalcHours, bauphase2.MitarbeiterAnzahl, True, Nothing)

                            bauphaseNr += 1
                            ' Colors cycle through 1 to 10 and then start over at 1.
                            Color += 1
                            If Color > 10 Then Color = 1
                            ' The next phase starts the day after this one ends, moved past a
                            ' weekend: an end on Friday gives Saturday, plus 2 days is Monday; an
                            ' end on Saturday gives Sunday, plus 1 day is Monday. With Sunday as
                            ' first day, Weekday returns vbSunday = 1 and vbSaturday = 7.
                            datBeginVon = DateAdd(DateInterval.Day, 1, bauphase2.Ende)
                            ' Wochenende überspringen
                            If Weekday(datBeginVon, FirstDayOfWeek.Sunday) = vbSaturday Then
                                ' Samstag => 2 Tage addieren
                                datBeginVon = DateAdd(DateInterval.Day, 2, datBeginVon)
                            ElseIf Weekday(datBeginVon, FirstDayOfWeek.Sunday) = vbSunday Then
                                ' Sonntag => 1 Tage addieren
                                datBeginVon = DateAdd(DateInterval.Day, 1, datBeginVon)
                            End If
                        End If
                    Next

                    ' nun die Bauphasen sortieren lassen
                    AppSettings.ProjektÜbersichtBauphasen.Sort(AddressOf Bauphase.SortBauphasen)

                    ' alle Bauphasen neu verschieben (wg. ScheduleViewUpdate)
                    ReCalc(prjNr, repa)
                    ' The PrjChanged flag stays True, with a wait cursor shown, while the project
                    ' data and the overview are reloaded, and is cleared afterwards.
                    AppSettings.PrjChanged = True
                    Me.Cursor = Input.Cursors.Wait
                    ' alle HashDictionary updaten und Tage neu berechnen
                    BZPData.ProjektData.SetDataProjekt(prjNr, repa, True)
                    ' Redraws the project overview for this project, keeping the schedule's
                    ' current date.
                    SetDataProjektÜbersicht(prjNr, True, radSchedProjektÜbersicht.CurrentDate, False)
                    AppSettings.PrjChanged = False
                    Me.Cursor = AppSettings.curDefault

                End If
            End With

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnProjektBausteineEinfügen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the Bausteine dialog modally and reads no result from it; any changes stay inside that
    ''' dialog.
    ''' </summary>
    Private Sub Event_btnProjektBausteineNeu_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektBausteineNeu.Click
        Try
            ' nur Bausteine hinzufügen
            Dim projekt As New Bausteine
            projekt.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnProjektBausteineNeu_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same project lookup as the Bausteine import, but without the repair-project dialog,
    ''' so the repa flag from the schedule view goes straight to ProjektEdit.
    ''' </summary>
    Private Sub Event_btnProjektEdit_Click(sender As Object, e As RoutedEventArgs) Handles radbtnProjektEdit.Click
        Try
            Dim projektNr As String
            Dim repa As Boolean = False
            ' Projekt ermitteln
            projektNr = GetProjektNrFromScheduleView(repa)
            ' prüfen ob gültig
            If IsNothing(projektNr) Then
                ' With no project number there is nothing to edit, so the handler stops before
                ' ProjektEdit.
                MessageBox.Show("Sie haben kein Projekt ausgewählt.", "Projekt bearbeiten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If
            ProjektEdit(projektNr, repa)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnProjektEdit_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


End Class
