' Handles edits of construction-phase (Bauphase) bars in the project overview scheduler of the
' main window, along with a few related UI handlers and lookup helpers. When the scheduler reports
' a finished edit, the edited handler first turns event handlers off and then passes the
' appointment to AfterAppointmentEdited. That method normalises the end date and either discards
' the edit by reloading the overview, or writes the new start, duration and staff count into the
' matching Bauphase in AppSettings.ProjektÜbersichtBauphasen, recalculates, saves through
' BZPData.ProjektData.SetDataProjekt and redraws. AppointmentSaving compares against
' _appBeforeEditing and _strResNameBeforeEdit, which must already hold the state captured before
' editing began, and cancels saves that break the expected shape. The shared helpers resolve
' project numbers and vehicle or machine indexes from the lists cached in AppSettings.
Imports System.Windows
Imports System.Windows.Controls
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Controls.Navigation
Imports Telerik.Windows.Data

Imports Telerik.Windows.Documents

Imports System.Windows.Input
Imports Telerik.Windows.Media.Imaging
Imports System.Linq
Imports System.Transactions
Imports Common.VB.Dialogs
Imports Common.VB.Data
Imports CommonPlanBZP
Imports SQL_DB_Interface.SQLServer
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Telerik.Windows.Documents.Fixed.Model.ColorSpaces
Imports Telerik.Windows.Documents.Fixed.Model
Imports Telerik.Windows.Documents.Fixed.Model.Editing
Imports Telerik.Windows.Documents.Fixed.Model.Fonts
Imports System.Web

Partial Public Class Main
    Inherits Window

    ''' <summary>
    ''' Its text is copied into AppSettings.FirmenAdresse.PLZ and saved to the database each time
    ''' the box loses focus.
    ''' </summary>
    Friend WithEvents txtPLZ As System.Windows.Controls.TextBox
    ''' <summary>
    ''' Event_radtabChart_SelectionChanged recognises this tab only by the literal name string, so
    ''' renaming the element stops its chart from loading.
    ''' </summary>
    Friend WithEvents radtabitmAuslastung6Monate As Telerik.Windows.Controls.RadTabItem
    ''' <summary>
    ''' Like the six-month tab, this one is matched by its name string in the tab selection handler.
    ''' </summary>
    Friend WithEvents radtabitmAuswertungProjektArten As Telerik.Windows.Controls.RadTabItem

#Region "Funktionen Aktuelles Projekt"

    ''' <summary>
    ''' Takes the appointment after the scheduler has applied the user's drag or resize and decides
    ''' whether to keep it. Edits are discarded by calling SetDataProjektÜbersicht and leaving early
    ''' in several cases: the bar belongs to a work order, no Bauphase matches its Url, nothing
    ''' changed, the user refuses to drop a predecessor link, or staff reduction is blocked by
    ''' posted wages. Otherwise the Bauphase object is updated in place and the whole project is
    ''' saved and reloaded.
    ''' </summary>
    Private Sub AfterAppointmentEdited(ByVal app As ScheduleView.Appointment)
        Try
            '-angehängte Termine (planungsTermine) (machen nur in Zusammenhang mit Bauphasen Sinn)
            'Endwerte regulieren
            '(z.B. Ende: 30.4.2012- geändert auf 2.5.2011 00.00 ->muss auf vorherigen Tag 0.00 Uhr gehen)
            Dim bolRefreshItems As Boolean = False
            ' The bar's end is brought to midnight of the last day it covers. For example, an end
            ' of 2.5. 00:00 becomes 1.5. 00:00, and an end of 2.5. 14:30 becomes 2.5. 00:00.
            Dim intHourEnd As Integer = DatePart(DateInterval.Hour, app.End)
            If intHourEnd = 0 Then
                app.End = DateAdd(DateInterval.Day, -1, app.End)
            Else
                app.End = New DateTime(app.End.Year, app.End.Month, app.End.Day, 0, 0, 0)
            End If
            ' Once this flag is set, nothing from the edit is written back; the overview is
            ' rebuilt from the stored phases instead.
            Dim bolResetAppointment As Boolean = False

            'neuer Vergleich: die Originalbauphase abholen 'F31635
            If Not IsNothing(_appBeforeEditing) Then
                'Tests auf irgendwelche Veränderungen sind aus. 
                'bisher wurde das Ende mit dem alten Ende verglichen, hatte aber den unschönen Nebeneffekt, dass
                'der Anyway-Jahresbalken auch gleich verzogen wurde.
                'meiner Meinung nach, ist ein Vergleich nicht mehr notwendig, weil in der 
                'Aufruferroutine eh schon geprüft wurde, ob im Scheduler eine Veränderung durchgeführt wurde.
                'also nur einfach raus
                If app.End >= _appBeforeEditing.End Then

                Else
                    'Verkleinerungen zum Ende:
                    'hier müssen noch Arbeitsaufträge geprüft werden z.B. die Laufzetteleinträge.
                    'von daher muss auf jeden Fall die Bauphase abgebrochen werden!

                    'Nun soll aber nur dann eine Warnung ausgegeben werden, wenn irgend etwas verändert wurde 'F31871
                    If app.Start < Date.Today Or
                       app.End < Date.Today Then

                    End If

                End If
            End If

            'Besteht ein Arbeitsauftrag?
            If AppSettings.WinGALLENEXLizenziert Then
                ' Appointments that belong to work orders are matched by their GUID against the
                ' edited appointment's URL. These are only checked when WinGALLENEX is licensed.
                If Not IsNothing(AppSettings.ArbeitsauftraegeTermine.Find(Function(termin) termin.ArbAufTerminGUID = app.Url)) Then
                    ' Work-order appointments may not be moved, so the edit is only reported here
                    ' and then undone through the reset below.
                    MessageBox.Show("die Korrektur von Arbeitsaufträgen ist nicht zulässig", _
                                   "Prüfe Arbeitsaufträge...", _
                                   MessageBoxButton.OK, MessageBoxImage.Information)
                    bolResetAppointment = True
                End If
            End If

            'Die Bauphase des Kalendereintrages ermitteln:
            Dim Bauphase As Bauphase = _
              AppSettings.ProjektÜbersichtBauphasen.Find(Function(bp) bp.URL = app.Url)

            ' This check runs only if the edit has not already been rejected. A bar without a
            ' matching Bauphase, or one whose start and end BauphaseChanged reports as unchanged,
            ' is also treated as a reset.
            If Not bolResetAppointment _
                Then
                'Vergleich des Beginns bzw. Ende mit der Original-Bauphase
                'Keine Veränderung gegenüber der originalen Bauphase -> raus :
                If IsNothing(Bauphase) OrElse Not BZPData.ProjektData.BauphaseChanged(Bauphase, app.Start, app.End) Then bolResetAppointment = True
            End If

            'ggf. Kalender- Eintrag löschen und neu aufziehen...
            If bolResetAppointment Then
                ' If no phase was found, an empty project number is passed. The scheduler's
                ' current date is handed over so the reload can use the position the user was
                ' viewing.
                SetDataProjektÜbersicht(If(Bauphase?.PrjNr, ""), True, radSchedProjektÜbersicht.CurrentDate, False)
                Exit Sub
            End If


            'prüfung auf Wochenende:
            'Ist der Start an einem Sa oder So wird der Start um 1 bzw. 2 Werktage verschoben.
            If Weekday(app.Start, vbSunday) = vbSaturday Then
                ' Weekday counted from Sunday gives 7 for Saturday and 1 for Sunday. Start and end
                ' are shifted by the same number of days, so the length is kept. For example, a
                ' bar from Saturday to the following Wednesday becomes Monday to Friday.
                If MessageBox.Show(Me, _
                               "Beginn der Bauphase fällt auf einen Samstag." & vbCrLf & _
                               "Soll der Beginn auf Montag der Folgewoche verlegt werden?", _
                               "Verlegung der Bauphase...", _
                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes _
                    Then
                    app.Start = DateAdd(DateInterval.Day, 2, app.Start)
                    app.End = DateAdd(DateInterval.Day, 2, app.End)
                End If
            ElseIf Weekday(app.Start, vbSunday) = vbSunday Then
                ' A Sunday start moves by one day to Monday, and the end moves by one day as well,
                ' so the span stays the same.
                If MessageBox.Show(Me, _
                               "Beginn der Bauphase fällt auf einen Sonntag." & vbCrLf & _
                               "Soll der Beginn auf Montag der Folgewoche verlegt werden?", _
                               "Verlegung der Bauphase...", _
                               MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes _
                    Then
                    app.Start = DateAdd(DateInterval.Day, 1, app.Start)
                    app.End = DateAdd(DateInterval.Day, 1, app.End)
                End If
            End If

            'unterjährigen Beginn und Ende ermitteln:
            Dim dauer As Integer = DateTimeFunctions.GetDauer(app.Start, _
                                                              app.End, _
                                                              Bauphase.SamstagArbeit)

            ' The duration calculated just above already reflects any weekend shift and the
            ' phase's Saturday-work flag. Everything from here on works on the Bauphase object
            ' that is shared through AppSettings.ProjektÜbersichtBauphasen.
            If Not IsNothing(Bauphase) Then
                'Vorgänger–Bauphase vorhande? Der Benutzer muss gewarnt werden. Die Abhängigkeit 
                'wird gelöscht.
                Dim strProjektNr As String = Bauphase.PrjNr
                Dim bolNewMitarbeiterNachkalk As Boolean = False
                ' A dependent phase may only get a new start if its predecessor link is removed.
                ' Edits that leave Beginn unchanged, such as a pure end resize, do not trigger
                ' this question.
                If Bauphase.VorgängerBauphase > 0 Then
                    'nur dann eingreifen, wenn auch eine Terminverschiebung erfolgte. Nicht etwa, wenn 
                    'nachträglich die Mitarbeiter geändert wurdne- dann wäre ja gar nichts passiert...
                    If Bauphase.Beginn = app.Start Then

                    Else
                        If MessageBox.Show(Me, _
                                 "Die Bauphase " & Bauphase.Bezeichnung & " hat eine Abhängigkeit " & _
                                 "(Vorgänger) zu Bauphase: " & Bauphase.VorgängerBauphaseBezeichnung & "." & vbCrLf & _
                                 "Die Änderung kann nur vorgenommen werden, wenn die Abhängigkeit gelöscht wird." & vbCrLf & _
                                 "Wollen Sie die Abhängigkeit jetzt löschen?", _
                                 "Vorgänger-Bauphase vorhanden...", _
                                 MessageBoxButton.YesNo, MessageBoxImage.Question) _
                                              = MessageBoxResult.Yes _
                           Then
                            ' Both the predecessor reference and its Verzug value are cleared, so
                            ' the user-chosen start is kept instead of being derived from the
                            ' predecessor.
                            Bauphase.VorgängerBauphase = Nothing
                            Bauphase.Verzug = Nothing
                        Else '(Antwort auf die Abfrage zum Löschen der Vorgänger-Bauphase)
                            'neu laden und raus...
                            SetDataProjektÜbersicht(strProjektNr, False, Date.MinValue, False)
                            ' Declining reloads the project's overview with Date.MinValue as the
                            ' date and abandons the edit.
                            Exit Sub
                        End If
                    End If
                End If

                'ggf. neuen BeginnWert aufnehmen:
                Bauphase.Beginn = app.Start
                'Beginn ist nicht verändert -> Dauer ändern:
                If dauer = Bauphase.Dauer Then

                Else

                    ' Only a changed duration triggers the staff question. Phases flagged Gerüst
                    ' keep their MitarbeiterAnzahl without being asked.
                    Bauphase.Dauer = dauer

                    'sind für die Bauphase Mitarbeiter erfasst wurden, so müssen diese reduziert werden...
                    'aber: nicht bei Gerüstbau durchführen, da der Aufwand als Nachkalkulation
                    'wird beim Gerüstbau der Aufwand berücksichtigt...
                    If Bauphase.Gerüst Then

                    Else
                        ' The required staff is Aufwand divided by the new duration, rounded up to
                        ' a whole person whenever Mod 1 leaves a fraction. For example, an Aufwand
                        ' of 25 over 4 days gives 6.25, which becomes 7.
                        If MessageBox.Show(Me, _
                                           "Sie haben die Dauer verändert." & vbCrLf & _
                                           "Soll die Anzahl der Mitarbeiter neu berechnet werden?", _
                                           "Mitarbeiteranzahl neu berechnen?", _
                                           MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes _
                            Then
                            'Aufwand / Dauer
                            Dim dblMitarbeiter As Double = CDbl(Bauphase.Aufwand) / CDbl(dauer)
                            'aufrunden
                            If dblMitarbeiter Mod 1 > 0 Then dblMitarbeiter = Int(dblMitarbeiter) + 1

                            ' The message says whether the recalculated count differs from the
                            ' current MitarbeiterAnzahl; either way the user only confirms with
                            ' OK.
                            If dblMitarbeiter <> Bauphase.MitarbeiterAnzahl Then
                                bolRefreshItems = False
                                MessageBox.Show(Me, _
                                              "Sie benötigen nach der Neuberechnung " & dblMitarbeiter.ToString & " Mitarbeiter.", _
                                              "Neuberechnung der Mitarbeiteranzahl...", _
                                              MessageBoxButton.OK, MessageBoxImage.Information)
                            Else
                                MessageBox.Show(Me, _
                                              "Sie benötigen auch nach der Neuberechnung " & dblMitarbeiter.ToString & " Mitarbeiter.", _
                                              "Neuberechnung der Mitarbeiteranzahl...", _
                                              MessageBoxButton.OK, MessageBoxImage.Information)
                            End If

                            'falls Mitarbeiter reduziert wurden prüfen, ob dies zulässig ist:
                            If dblMitarbeiter < Bauphase.MitarbeiterAnzahl Then

                                ' Lowering the count is checked against post-calculation entries
                                ' stored for the phase's BZPGUID and project. Any entry found
                                ' blocks the reduction and reloads the project, so the user can
                                ' repeat the edit and answer No to the recalculation.
                                Dim intAuftragsFacts As Integer = BZPData.ProjektData.GetDataNachkalkulationFromBZPGuid(Bauphase.BZPGUID,
                                                                                                                         Bauphase.PrjNr)
                                If intAuftragsFacts > 0 Then

                                    Dim strMessage As String = "Das Reduzieren von Mitarbeitern ist nicht zulässig da bereits Lohnwerte (für die betroffenen Mitarbeiter)" &
                                              " verbucht wurden." & vbCrLf &
                                              "Die Aktion wird abgebrochen aber Sie haben anschließend die Möglichkeit " &
                                              "die Bauphase OHNE Mitarbeiter-Neuberechnung zu verändern."
                                    MessageBox.Show(strMessage,
                                                    "prüfe Abhängigkeiten zur Nachkalkulation...",
                                                    MessageBoxButton.OK, MessageBoxImage.Information)
                                    SetDataProjektÜbersicht(strProjektNr, False, Date.MinValue, False)
                                    Exit Sub

                                Else
                                    MessageBox.Show(Me,
                                                 "Sie benötigen nach der Neuberechnung " & dblMitarbeiter.ToString & " Mitarbeiter.",
                                                 "Neuberechnung der Mitarbeiteranzahl...",
                                                 MessageBoxButton.OK, MessageBoxImage.Information)

                                End If

                            End If

                            'neue Anzahl Mitarbeiter übernehmen:
                            Bauphase.MitarbeiterAnzahl = CInt(dblMitarbeiter)

                        End If

                    End If

                End If
                'neues Ende berechnen:
                Bauphase.Ende = DateTimeFunctions.DateBauphaseEnde(Bauphase.Beginn, Bauphase.Dauer, Bauphase.SamstagArbeit)
                ' The list is re-sorted after Beginn and Ende change, so its order matches the new
                ' dates before ReCalc walks the project's phases of the same repair kind.
                AppSettings.ProjektÜbersichtBauphasen.Sort(AddressOf Bauphase.SortBauphasen)
                ReCalc(strProjektNr, Bauphase.Reparatur)

                ' The flag stays set while the project is saved and the overview reloaded, and is
                ' cleared again once both have run.
                AppSettings.PrjChanged = True

                'die BauphasenTermine NICHT neu laden !-> wird in SetDataProjekt() ohnehin
                'getan. Dort wird auch verglichen, OB etwas verändert wurde. Sonst hätte das 
                'löschen eines einzelnen Termins zur Folge, dass alle Termine neu geladen
                'würden.
                'Prüfen ob dem Endtermin ein Standardprojekt zugeordnet ist.
                Dim strMessages As String = String.Empty
                ' MitarbeiterNachkalk holds employee numbers separated by semicolons. Each number
                ' that appears among the rows returned for the phase's new period is listed by
                ' name and Bezeichnung in the warning below.
                If Not String.IsNullOrEmpty(Bauphase.MitarbeiterNachkalk) Then
                    Dim dsStandard As DataSet = BZPData.ProjektData.GetDataProjektdatenZeitraumFehlzeiten(Bauphase.Beginn,
                                                                                                          Bauphase.Ende)
                    If dsStandard.Tables(0).Rows.Count > 0 Then

                        ' Splitting on ';' gives one entry per employee number; empty entries are
                        ' not filtered out here.
                        Dim arrMitarbeiter() As String = Bauphase.MitarbeiterNachkalk.Split(New Char() {CChar(";")})

                        For Each strMitarbeiter As String In arrMitarbeiter

                            ' Single quotes are doubled so that a number containing one still
                            ' forms a valid DataTable filter string. Only the first matching row
                            ' is used for the message.
                            Dim results() As DataRow = dsStandard.Tables(0).Select("Nummer Like '" & strMitarbeiter.Replace("'", "''") & "'")
                            If results.Length > 0 Then
                                'strUserName letztendlich ermitteln und anbringen:
                                strMessages += results(0)("Name1") + " (" + results(0)("Bezeichnung") + ")" + vbCrLf

                            End If

                        Next

                    End If
                End If
                ' Any conflict is shown to the user and also sets bolRefreshItems, which opens the
                ' staff assignment dialog next.
                If strMessages.Length > 0 Then
                    strMessages = "Folgende Mitarbeiter konnten der Bauphase nicht zugeordnet werden da innerhalb des Zeitraums " &
                                  "bereits Standardprojekte zugeordnet wurden:" & vbCrLf & strMessages & vbCrLf &
                                  "Bitte prüfen Sie die Mitarbeiterzuordnung."
                    MessageBox.Show(Me, _
                                    strMessages, _
                                    "Mitarbeiterzuordnung", _
                                    MessageBoxButton.OK, MessageBoxImage.Information)
                    bolRefreshItems = True
                End If
                If bolRefreshItems Then
                    ' The dialog is opened modally for this phase's URL with an empty employee
                    ' list, so the save below waits until it is closed.
                    Dim tmpMA As New MitarbeiterZuordnung(Bauphase.URL,
                                                          New List(Of DataObjects.Mitarbeiter))
                    tmpMA.ShowDialog()
                End If
                ' The wait cursor is shown while the project is written and reloaded, and the
                ' default cursor is restored after the reload.
                Me.Cursor = Cursors.Wait

                ' The phase has already been changed in memory, so this call persists the updated
                ' list for the project. The overview is then redrawn, positioned at the phase's
                ' new start.
                BZPData.ProjektData.SetDataProjekt(strProjektNr, Bauphase.Reparatur, True)
                'die Bauphasen werden neu geladen- dabei werden dann auch die 
                'BauphasenTermine und die Ressourcen erstellt !
                'die globalen Slots werden verändert-> vorher auslesen !!!
                SetDataProjektÜbersicht(strProjektNr, True, Bauphase.Beginn, False)
                AppSettings.PrjChanged = False

                Me.Cursor = AppSettings.curDefault

            End If

        Catch ex As Exception
            ' An exception ends processing with this message, and no save or reload takes place
            ' afterwards.
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.Event_radschedProjektÜbersicht_AppointmentEdited()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

#End Region

#Region "Display-Eigenschaften"

    ''' <summary>
    ''' Runs only for bars with exactly one resource. If the start did not move, the save is
    ''' cancelled unless the pre-edit end lies after the new start. The resource name is then
    ''' recorded, and any save that would put the bar on a different resource row than before
    ''' editing is cancelled.
    ''' </summary>
    Private Sub Event_radSchedProjektÜbersicht_AppointmentSaving(ByVal sender As Object,
                                                                 ByVal e As AppointmentSavingEventArgs) Handles radSchedProjektÜbersicht.AppointmentSaving
        Try
            'Appointments := Balken mit Text darauf
            'Slots := Kacheln (leer oder gefüllt)
            'Item := Overarching term to refer to Appointments & Slots
            If e.Appointment.Resources.Count = 1 Then

                'Event kommt bei Änderungen auch für TerminBereiche (also Ende verändern)
                'Anfasser auch wenn keine Ressource! Danach wäre dann die Bauphase aufgerissen.
                If Not IsNothing(_appBeforeEditing) Then
                    ' An unchanged start means the user resized the end, which is the only case
                    ' the end check applies to.
                    If e.Appointment.Start = _appBeforeEditing.Start Then
                        'wenn alter Wert größer muss okay sein. Keine Ahnung, warum 
                        'jetzt ab und zu die Meldungen kommen beim VersatzAnschalten F33156
                        'in den Anderungen steht: KEINE Information(weil vorher schon mal verkleinert)
                        'mal sehen... So ist es aber wie oben ...
                        If _appBeforeEditing.End > e.Appointment.Start Then
                        Else
                            e.Cancel = True
                        End If
                    End If
                End If

                'Wichtig: vorher die Ressource sperren, da sie durch Zuweisung einer neuen Ressource
                'Ursprug überschrieben wird!
                'Gültig für Versatz-Aus
                Dim res As IResource = CType(e.Appointment, Appointment).Resources(0)
                ' Kept in a field so the after-edit name is available next to the name captured
                ' before editing.
                _strResNameAfterEdit = res.ResourceName
                If _strResNameBeforeEdit = _strResNameAfterEdit Then
                Else
                    e.Cancel = True
                End If
            End If

        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.radSchedProjektÜbersicht_AppointmentSaving()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try

    End Sub

    ''' <summary>
    ''' No Handles clause is attached here. DisableEventHandler is called before the appointment is
    ''' processed, so whatever it turns off is already off while AfterAppointmentEdited changes
    ''' Start and End and reloads the overview.
    ''' </summary>
    Private Sub Event_radSchedProjektÜbersicht_AppointmentEdited(ByVal sender As Object,
                                                                 ByVal e As AppointmentEditedEventArgs)
        Try
            DisableEventHandler()

            Call AfterAppointmentEdited(e.Appointment)


        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_AppointmentEdited()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only when exactly one tab is newly selected. The chart for that tab is rebuilt every
    ''' time it is selected, and any other tab is ignored.
    ''' </summary>
    Private Sub Event_radtabChart_SelectionChanged(sender As Object,
                                                   e As Telerik.Windows.Controls.RadSelectionChangedEventArgs) _
                              Handles radtabChart.SelectionChanged
        Try
            If e.AddedItems.Count = 1 Then

                Dim itmAdded As RadTabItem = e.AddedItems(0)

                If itmAdded.Name = "radtabitmAuslastung6Monate" Then
                    'diese Auswertung ist immer aktuell
                    'es gibt aber auch hier eine Einschränkung filtern zu können 'F31920
                    Call SetChartDataAuslastung6Monate()
                ElseIf itmAdded.Name = "radtabitmAuswertungProjektArten" Then
                    Call SetChartDataAuswerungProjektArten()
                End If

            End If

        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.Event_radtabChart_SelectionChanged()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The sender is cast to RadScheduleView, which holds because this handler is attached only to
    ''' radSchedProjektÜbersicht.
    ''' </summary>
    Private Sub Event_radSchedProjektÜbersicht_MouseDoubleClick(sender As Object,
                                                                e As System.Windows.Input.MouseButtonEventArgs) _
                                Handles radSchedProjektÜbersicht.MouseDoubleClick
        Try
            'Ist der VelveLorImport sichtbar, 
            'so auf das Feld "BeginnDatum" das Datum übertragen !
            Dim win As Window

            ' The start of the selected slot is copied into every open VelveLorImport window. A
            ' double click without a selected slot changes nothing.
            For Each win In My.Application.Windows
                If TypeOf win Is VelveLorImport Then
                    Dim ignore As Boolean = win.IsActive

                    Dim slot As ScheduleView.Slot = CType(sender, RadScheduleView).SelectedSlot
                    If IsNothing(slot) Then
                        'nichts tun
                    Else
                        Dim wndImport As VelveLorImport = CType(win, VelveLorImport)
                        ' The slot is read as a DateSpan to get its start date; only the date
                        ' picker raddtpBeginn of the import window is changed.
                        wndImport.raddtpBeginn.SelectedDate = CType(slot, ScheduleView.DateSpan).Start
                    End If

                End If
            Next


        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedProjektÜbersicht_MouseDoubleClick()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The clicked link's Tag carries the value passed to ProjektEdit. A Tag equal to "Reparatur"
    ''' does nothing, so ProjektEdit is always called with False for repairs. Senders other than a
    ''' Hyperlink or TextBlock are ignored.
    ''' </summary>
    Private Sub Event_hyptxbPrjEdit_Click(sender As Object,
                                          e As System.Windows.RoutedEventArgs)
        Try
            Dim strTagString As String
            Dim bolReparatur As Boolean


            If TypeOf (sender) Is System.Windows.Documents.Hyperlink Then
                Dim hypLink As System.Windows.Documents.Hyperlink = DirectCast(sender, System.Windows.Documents.Hyperlink)
                strTagString = hypLink.Tag
            ElseIf TypeOf (sender) Is TextBlock Then
                Dim txtblkLink As TextBlock = DirectCast(sender, TextBlock)
                strTagString = txtblkLink.Tag
            Else
                Exit Sub
            End If

            bolReparatur = False
            bolReparatur = String.Equals(strTagString, "Reparatur")

            If Not bolReparatur Then
                Call ProjektEdit(strTagString, bolReparatur)
            End If


        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler " & ex.Message & " in Modul:Main.Event_radbtnPrjLöschen_Click()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The postal code is first written into the shared AppSettings.FirmenAdresse and then saved.
    ''' If the save reports an error, the in-memory value keeps the new text while the user sees the
    ''' details dialog.
    ''' </summary>
    Private Sub Event_txtPLZ_LostFocus(sender As Object, e As RoutedEventArgs)
        Try
            AppSettings.FirmenAdresse.PLZ = txtPLZ.Text

            Dim strErr = ""
            BZPData.ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, strErr)
            If Not String.IsNullOrEmpty(strErr) Then
                Dim strMsg = "Fehler beim Speichern der Postleitzahl."

                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strErr, "Details",
                                 MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show(Me, _
                       "Fehler: " & ex.Message & " in Modul:Main.Event_txtPLZ_LostFocus()", _
                       "Fehlermeldung...", _
                       MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Enter with a non-empty box opens the typed project number, trimmed, as a non-repair project.
    ''' Text made only of spaces passes the check and is trimmed to an empty string.
    ''' </summary>
    Private Sub Event_actbProjektNr_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles actbProjektNr.PreviewKeyDown
        If e.Key = System.Windows.Input.Key.Enter Then
            If Not String.IsNullOrEmpty(Me.actbProjektNr.Text) Then
                If e.Key = Input.Key.Enter Then
                    OpenProjekt(Me.actbProjektNr.Text.Trim, False)
                End If
            End If
        End If
    End Sub

    Private Sub ExitProjekt()
        Try
        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.ExitProjekt()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' UpgradeNewRelease acts as a one-time flag. While it is True, Upgrade copies the user
    ''' settings from the previous application version, after which the flag is cleared and saved so
    ''' the copy happens once per release.
    ''' </summary>
    Private Sub CheckUpgrade()
        Try

            Dim _settings As My.MySettings = My.Settings

            If _settings.UpgradeNewRelease Then
                'settings upgraden
                _settings.Upgrade()

                _settings.UpgradeNewRelease = False

                _settings.Save()
            End If
            _settings = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Searches the cached project list in order and returns the Kunde of the first entry with an
    ''' equal PrjNr. An unknown number shows a service-notification message box and returns Nothing,
    ''' and so does an exception.
    ''' </summary>
    Public Shared Function GetKundeFromPrjNr(ByVal pstrPrjNr As String) As String

        Try
            Dim result As DataObjects.ProjektAuswahl

            For Each result In AppSettings.ProjektAuswahl
                If result.PrjNr = pstrPrjNr Then
                    GetKundeFromPrjNr = result.Kunde
                    Exit Function
                End If

            Next
            MessageBox.Show("Achtung: die Projektnummer: " & pstrPrjNr & " ist nicht bekannt.", _
                             "Function: GetKundeFromPrjNr", _
                            MessageBoxButton.OK, MessageBoxImage.Error, _
                            MessageBoxResult.OK, MessageBoxOptions.ServiceNotification)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' The index is placed by range: the vehicle range from GetMinFMIndex to GetMaxFMIndex, both
    ''' ends included, is checked first, then the machine range. Only the list matching that range
    ''' is searched. An index found in neither range or list shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function GetMaschineFromIndex(ByVal plngIndex As Long) As String

        Dim FM As DataObjects.FahrzeugMaschine
        Try

            If plngIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) _
                AndAlso Not plngIndex > PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then

                For Each FM In AppSettings.Fahrzeuge
                    If FM.FM_Index = plngIndex Then
                        GetMaschineFromIndex = FM.Bezeichnung
                        Exit Function
                    End If
                Next
            ElseIf plngIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) _
                AndAlso Not plngIndex > PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then

                For Each FM In AppSettings.Maschinen
                    If FM.FM_Index = plngIndex Then
                        GetMaschineFromIndex = FM.Bezeichnung
                        Exit Function
                    End If
                Next
            End If

            MessageBox.Show("Achtung: Index " & plngIndex.ToString & " des Gerätes oder Fahrzeug " & _
                             " ist nicht bekannt.", _
                             "Function: GetMaschineFromIndex", _
                            MessageBoxButton.OK, MessageBoxImage.Error, _
                            MessageBoxResult.OK, MessageBoxOptions.ServiceNotification)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Function

    ''' <summary>
    ''' Finds the number, start date and colour for a new phase of a project, counting only existing
    ''' phases whose Reparatur flag equals pbolReparatur, and returns them through the ByRef
    ''' arguments. The incoming pdatBeginn also takes part in the search for the latest end.
    ''' </summary>
    Private Function GetNewParameterBauphase(ByVal pstrPrjNr As String,
                                             ByRef pintBauphase As Integer,
                                             ByRef pdatBeginn As Date,
                                             ByRef pintColorIndex As Integer,
                                             ByVal pbolReparatur As Boolean)
        Dim Bauphase As Integer = 0
        Dim bolFound As Boolean = False

        pintBauphase = 0

        Try
            Dim bp As Bauphase
            For Each bp In AppSettings.ProjektÜbersichtBauphasen
                If bp.PrjNr = pstrPrjNr Then
                    ' And binds tighter than Or, so this keeps exactly the phases whose Reparatur
                    ' flag equals pbolReparatur.
                    If pbolReparatur And bp.Reparatur Or _
                       Not pbolReparatur And Not bp.Reparatur Then

                        bolFound = True
                        'neue Bauphase -> größte Bauphase ermitteln
                        If bp.Bauphase > pintBauphase Then
                            pintBauphase = bp.Bauphase
                            pintColorIndex = bp.ColorIndex
                        End If

                        'größtes Datum ermitteln:
                        If bp.Ende > pdatBeginn Then
                            pdatBeginn = bp.Ende
                        End If
                    End If
                End If
            Next

            ' For example, phases 1 to 3 where phase 3 has colour 3 and the latest end falls on a
            ' Friday give phase 4, colour 4, and a start on Saturday that the weekend check below
            ' moves to Monday. The colour is taken from the highest-numbered phase, not from the
            ' one that ends last.
            If bolFound Then
                pintBauphase = pintBauphase + 1

                pdatBeginn = DateAdd(DateInterval.Day, 1, pdatBeginn)

                'Farbe: 10 vordefinierte Farben:
                pintColorIndex = pintColorIndex + 1
                ' The colour index cycles through the ten predefined colours, so 10 is followed by
                ' 1 again.
                If pintColorIndex > 10 Then
                    pintColorIndex = 1
                End If
            Else
                'erste Bauphase
                pintBauphase = 1
                ' With no matching phase, numbering and colour start at 1 and the start is the
                ' date the scheduler currently shows.
                pdatBeginn = radSchedProjektÜbersicht.CurrentDate
                'erste ColorIndex:
                pintColorIndex = 1
            End If


            'Beginn am Wochenende auf den folgenden Montag verschieben
            If DateAndTime.Weekday(pdatBeginn, FirstDayOfWeek.Sunday) = vbSaturday Then
                ' Saturday moves forward two days and Sunday one day, so a new phase always starts
                ' on a Monday to Friday.
                pdatBeginn = DateAdd(DateInterval.Day, 2, pdatBeginn)
            ElseIf DateAndTime.Weekday(pdatBeginn, FirstDayOfWeek.Sunday) = vbSunday Then
                pdatBeginn = DateAdd(DateInterval.Day, 1, pdatBeginn)
            End If

        Catch ex As Exception
            MessageBox.Show(Me,
                            "Fehler: " & ex.Message & " in Modul:Main.GetNewParameterBauphase()",
                            "Fehlermeldung...",
                            MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Function

    ''' <summary>
    ''' Loads the project selection into AppSettings.ProjektAuswahl. The second argument is True
    ''' whenever chkAktiviert is not checked, including when its state is indeterminate. A Nothing
    ''' result together with an error text closes the main window after the message.
    ''' </summary>
    Private Sub GetProjektAuswahl()
        Try
            Dim strErrMsg As String = ""

            Me.Cursor = Cursors.Wait

            AppSettings.ProjektAuswahl =
                BZPData.ProjektData.GetDataProjektAuswahl(strErrMsg, Not Nullable.Equals(chkAktiviert.IsChecked, True), "", False)

            Me.Cursor = AppSettings.curDefault

            If IsNothing(AppSettings.ProjektAuswahl) And _
                strErrMsg.Length > 0 Then
                MessageBox.Show(Me, _
                               "Es ist ein Fehler beim Zugriff auf die Datenbank 'BZP' aufgetreten." & vbCrLf & _
                               "Bitte überprüfen Sie die Einstellungen 'ConnectionString_SQLCLIENT' in der Konfiguratonsdatei: APP.CONFIG." & vbCrLf & _
                               "Beschreibung: " & strErrMsg, _
                               "kein Zugiff auf die BZP-Datenbank möglich", _
                               MessageBoxButton.OK, _
                               MessageBoxImage.Error)

                Me.Close()

            Else
                ' The auto-complete values are refreshed from AppSettings.ProjektAuswahl, which
                ' GetKundeFromPrjNr searches as well.
                SetValuesAutoCompleteBox()
            End If

        Catch ex As Exception
            MessageBox.Show(Me, _
                           "Fehler: " & ex.Message & " in Modul:Main.GetProjektAuswahl()", _
                           "Fehlermeldung...", _
                           MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub


End Class
