' Creates, checks and splits construction phases (Bauphase objects) in the shared list
' AppSettings.ProjektÜbersichtBauphasen, and warns about upcoming scaffold dates. A new phase
' takes its project, repair flag, dates and duration from one of three sources: the selected
' scheduler slot, the row selected in the Kolonnenplanung grid, or an existing phase it is to
' follow, found by its URL. It is then numbered after the highest phase of the same project and
' repair kind, added to the list, the list is re-sorted, and the phase is opened in BauphaseEdit.
' Splitting goes through a guard that finds the phase by URL, then a dialog whose changes are
' recalculated, sorted, saved and shown again. The multi-selection check sorts the selected
' appointments by start and tests each pair of neighbours for working days between them.
Imports System.Data.SqlClient
Imports Telerik.Windows.Controls
Imports System.Windows
Imports CommonPlanBZP
Imports DataLayer
Imports Common.VB.Data.Entities
Imports Telerik.Windows
Imports Telerik.Windows.Controls.Charting
Imports Telerik.Windows.Controls.ScheduleView
Imports Telerik.Windows.Documents.FormatProviders
Imports Telerik.Windows.Documents.Model
Imports Telerik.Windows.Data
Imports System.Windows.Interop
Imports Telerik.Windows.Controls.GridView

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' A Nothing pstrURL creates a phase from the current selection, depending on the default view.
    ''' Otherwise the new phase follows the phase with that URL. pintKOIndex and pdatStart are read
    ''' only on the Kolonnenplanung path with no URL, and pintKOIndex again when staff is assigned.
    ''' </summary>
    Public Sub BauphaseInsert(ByVal pstrURL As String, Optional ByVal pintKOIndex As Int32 = 0, Optional ByVal pdatStart As Date = Nothing)
        Try
            ' Cuts the "[G]" marker and everything after it, so "abc[G]xyz" becomes "abc", leaving
            ' text that can match a Bauphase URL.
            If Not String.IsNullOrEmpty(pstrURL) AndAlso pstrURL.Contains("[G]") Then
                pstrURL = pstrURL.Substring(0, pstrURL.IndexOf("[G]"))
            End If
            Dim maxBauphase As Int32 = 0
            Dim vorgängerBauphase As Int32 = 0
            Dim maxPA_Index As Int32 = 0
            Dim maxKO_Index As Int32 = 0
            Dim reparatur As Boolean
            Dim prjNr As String
            Dim datStartNew As Date
            Dim datEndNew As Date
            Dim dauer As Int32 = 1
            Dim colorIndexNew As Int32 = 1
            Dim bp As CommonPlanBZP.DataObjects.Bauphase = Nothing
            ' Only Nothing takes the selection path. An empty string is not Nothing, so it goes to
            ' the URL branch below.
            If IsNothing(pstrURL) Then
                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                    If IsNothing(radSchedProjektÜbersicht.SelectedSlot) Then Exit Sub
                    Dim selSlot As Slot = radSchedProjektÜbersicht.SelectedSlot
                    datStartNew = selSlot.Start
                    ' The slot end is moved back one day so the phase ends on the last selected
                    ' day: a slot from day 3 to day 5 gives an end on day 4.
                    datEndNew = DateAdd(DateInterval.Day, -1, selSlot.End)
                    dauer = DateTimeFunctions.GetDauer(datStartNew, datEndNew, False)
                    If selSlot.Resources.Count > 0 Then
                        Dim prjResource As ProjektÜbersichtResource = CType(selSlot.Resources(0), ProjektÜbersichtResource)
                        ' When WinGALLENEX is licensed, the "Reparatur" resource row is refused
                        ' before any project lookup.
                        If AppSettings.WinGALLENEXLizenziert AndAlso prjResource.ResourceName = "Reparatur" Then
                            MessageBox.Show(Me, "diese Funktion ist bei Arbeitsaufträgen aus WinGALLENEX nicht gültig.", "Zuordnung Bauphase...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            Exit Sub
                        End If
                        prjNr = prjResource.ResourceName
                        ' On the "Reparatur" row the user picks the real project in a dialog.
                        ' Closing it without a choice leaves PrjNrSelected Nothing, and the insert
                        ' is abandoned.
                        If prjNr = "Reparatur" Then
                            Dim reparaturProjekte = AppSettings.GetReparaturProjekteFromProjektAuswahl()
                            If reparaturProjekte.Count = 0 Then
                                MessageBox.Show(Me, "Es liegen keine Reparatur-Projekte vor.", "Zuordnung Bauphase zu Reparaturprojekt...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                Exit Sub
                            End If
                            Dim dlgProjektAuswahl As New ProjektAuswahl
                            With dlgProjektAuswahl
                                .Title = "Projektauswahl Reparatur..."
                                .txbInfotext.Text = "Welchem Projekt soll die Bauphase zugeordnet werden?"
                                .radgrdProjekte.ItemsSource = reparaturProjekte
                                .ShowDialog()
                                If IsNothing(.PrjNrSelected) Then Exit Sub
                                prjNr = .PrjNrSelected
                                reparatur = True
                            End With
                        End If
                    Else
                        ' A slot with no resource cannot be tied to a project, so nothing is
                        ' inserted.
                        Exit Sub
                    End If
                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    ' In Kolonnenplanung, start and end both begin at pdatStart, the column comes
                    ' from the caller, and the duration defaults to one day.
                    datStartNew = pdatStart
                    datEndNew = pdatStart
                    maxKO_Index = pintKOIndex
                    dauer = 1
                    If Not IsNothing(Me.Kolonnenplanung.radgrdProjekte.SelectedItem) Then
                        prjNr = CType(Me.Kolonnenplanung.radgrdProjekte.SelectedItem, DataObjects.ProjektAuswahl).PrjNr
                        reparatur = CType(Me.Kolonnenplanung.radgrdProjekte.SelectedItem, DataObjects.ProjektAuswahl).Reparatur
                        ' The duration is worked out from the Velvelor positions only when the
                        ' project has no phase in the list yet. Otherwise it stays one day.
                        Dim bauphaseVorhanden = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) f.PrjNr = prjNr)
                        If IsNothing(bauphaseVorhanden) Then
                            Dim lstMeldungen As New List(Of String)
                            Dim positionen = BZPData.ProjektData.GetDataVelveLorProjekt(prjNr, 0, "", lstMeldungen, 0, "", "")
                            Dim lohnminuten As Long = 0
                            If positionen.Count > 0 Then
                                For Each position In positionen
                                    lohnminuten = lohnminuten + position.Lohnminuten
                                Next
                            End If
                            ' Converts wage minutes to eight-hour days: 4800 minutes / 60 / 8 = 10
                            ' days.
                            Dim aufwandTage As Double = lohnminuten / 60 / 8
                            ' Column members are matched on maxKO_Index, which here equals
                            ' pintKOIndex. Example: 10 days over 3 members gives
                            ' Math.Ceiling(3.33) = 4 days.
                            Dim kolonnenMitarbeiter = AppSettings.KolonnenMitarbeiter.FindAll(Function(fa) fa.KO_Index = maxKO_Index)
                            If kolonnenMitarbeiter.Count = 0 Then
                                dauer = 1
                            Else
                                dauer = CInt(Math.Ceiling(aufwandTage / kolonnenMitarbeiter.Count))
                                ' A result of 0, for example with no wage minutes, falls back to
                                ' one day without showing the info message.
                                If dauer > 0 Then
                                    Dim strInfo As String = "Die Dauer wurde aus dem Velvelor-Projektergebnis ermittelt." & vbCrLf
                                    strInfo = strInfo & "Aufwand: " & Math.Round(aufwandTage, 2).ToString & " Tage (" & lohnminuten.ToString & " Lohnminuten)" & vbCrLf
                                    strInfo = strInfo & "Besetzung der Kolonne: " & kolonnenMitarbeiter.Count.ToString & " Mitarbeiter." & vbCrLf
                                    strInfo = strInfo & "berechnete Dauer (aufgerundet): " & dauer.ToString & " Tage."
                                    MessageBox.Show(strInfo, "automatische Berechnung der Dauer...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                                Else
                                    dauer = 1
                                End If
                            End If
                            ' The end date is derived from the start and the computed duration by
                            ' DateBauphaseEnde.
                            datEndNew = DateTimeFunctions.DateBauphaseEnde(datStartNew, dauer, False)
                        End If
                    Else
                        Exit Sub
                    End If
                End If
            Else
                ' When a URL is given, the project and repair flag are read from it, and the new
                ' phase is one day long.
                prjNr = GetPrjNrFromAppointmentURL(pstrURL, False)
                reparatur = GetReparaturFromAppointmentURL(pstrURL)
                dauer = 1
            End If
            If Not String.IsNullOrEmpty(pstrURL) Then
                ' The predecessor is looked up by its full URL. If none matches, bp stays Nothing
                ' and the block below is skipped.
                If Not String.IsNullOrEmpty(pstrURL) Then bp = AppSettings.ProjektÜbersichtBauphasen.Find(Function(f) f.URL.Equals(pstrURL))
                If Not IsNothing(bp) Then
                    ' The follow-up phase starts the day after the predecessor ends, and inherits
                    ' its PA_Index and KO_Index.
                    datStartNew = DateAdd(DateInterval.Day, 1, bp.Ende)
                    vorgängerBauphase = bp.Bauphase
                    maxPA_Index = bp.PA_Index
                    maxKO_Index = bp.KO_Index
                    For Each bauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                        If bauphase.PrjNr = prjNr Then
                            ' And binds tighter than Or, so only phases of this project with the
                            ' same repair flag are counted.
                            If reparatur And bauphase.Reparatur Or
                               Not reparatur And Not bauphase.Reparatur Then
                                If bauphase.Bauphase > maxBauphase Then maxBauphase = bauphase.Bauphase
                            End If
                        End If
                    Next
                    ' The next number comes after the highest one found: existing numbers 1, 2 and
                    ' 4 give 5.
                    maxBauphase = maxBauphase + 1
                    ' With Sunday as first day, Weekday returns 7 for Saturday and 1 for Sunday,
                    ' matching those enum values. A Saturday start moves two days and a Sunday
                    ' start one day, both to Monday. Holidays are not checked here.
                    If Weekday(datStartNew, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Saturday Then
                        datStartNew = DateAdd(DateInterval.Day, 2, datStartNew)
                    ElseIf Weekday(datStartNew, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Then
                        datStartNew = DateAdd(DateInterval.Day, 1, datStartNew)
                    End If
                    datEndNew = datStartNew
                    ' Colour indexes cycle through 1 to 10: a predecessor with 10 gives the new
                    ' phase 1.
                    colorIndexNew = bp.ColorIndex + 1
                    If colorIndexNew > 10 Then colorIndexNew = 1
                End If
            Else
                ' Without a predecessor the phase is numbered after the highest one of the same
                ' project and kind, has no predecessor and starts the colour cycle at 1.
                For Each bauphase As CommonPlanBZP.DataObjects.Bauphase In AppSettings.ProjektÜbersichtBauphasen
                    If bauphase.PrjNr = prjNr Then
                        If reparatur And bauphase.Reparatur Or
                           Not reparatur And Not bauphase.Reparatur Then
                            If bauphase.Bauphase > maxBauphase Then maxBauphase = bauphase.Bauphase
                        End If
                    End If
                Next
                maxBauphase = maxBauphase + 1
                vorgängerBauphase = 0
                colorIndexNew = 1
            End If

            Dim strURL As String
            Dim bauphaseNew As CommonPlanBZP.DataObjects.Bauphase
            bauphaseNew = New CommonPlanBZP.DataObjects.Bauphase
            ' A fresh GUID becomes the phase's URL, which is how BauphaseEdit and later lookups
            ' find it.
            strURL = Guid.NewGuid.ToString()
            With bauphaseNew
                .PrjNr = prjNr
                .Bauphase = maxBauphase
                ' Repair phases get an empty name; others are named "Bauphase-" plus their number.
                .Bezeichnung = IIf(reparatur, "", "Bauphase-" & maxBauphase.ToString)
                .Dauer = dauer
                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                    .MitarbeiterAnzahl = 1
                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    ' A new Kolonnenplanung phase with no predecessor starts with one worker and
                    ' "9999" as its worker number. These are replaced by the checked members of
                    ' column pintKOIndex, when any exist.
                    If IsNothing(bp) Then
                        .MitarbeiterAnzahl = 1
                        .MitarbeiterNachkalk = "9999"
                        If Not IsNothing(pintKOIndex) Then
                            Dim kolonne = AppSettings.Kolonnen.Find(Function(f) f.Index = pintKOIndex)
                            If Not IsNothing(kolonne) Then
                                Dim refMitarbeiter = kolonne.Mitarbeiter.FindAll(Function(fa) fa.Checked = True)
                                Dim refNummer As String = String.Empty
                                If refMitarbeiter.Count > 0 Then
                                    ' Checked members numbered 12 and 15 give "12;15" after the
                                    ' trailing semicolon is removed, and a worker count of 2.
                                    For Each refMA In refMitarbeiter
                                        refNummer = refNummer & refMA.Nummer & ";"
                                    Next
                                    If refNummer.EndsWith(";") Then
                                        refNummer = refNummer.Substring(0, refNummer.Length - 1)
                                    End If
                                    .MitarbeiterAnzahl = IIf(refMitarbeiter.Count > 0, refMitarbeiter.Count, 1)
                                    .MitarbeiterNachkalk = IIf(refNummer.Length > 0, refNummer, "9999")
                                End If
                            End If
                        End If
                    Else
                        ' A follow-up phase copies the staffing of the phase it follows.
                        .MitarbeiterAnzahl = bp.MitarbeiterAnzahl
                        .MitarbeiterNachkalk = bp.MitarbeiterNachkalk
                    End If
                End If
                ' Effort is worker count times duration, for example 2 × 4 = 8.
                .Aufwand = .MitarbeiterAnzahl * dauer
                .Beginn = datStartNew
                .Ende = datEndNew
                .VorgängerBauphase = vorgängerBauphase
                .Verzug = 0
                .Bemerkung = ""
                .URL = strURL
                .ColorIndex = colorIndexNew
                .Reparatur = reparatur
                .PA_Index = maxPA_Index
                .KO_Index = maxKO_Index
            End With
            AppSettings.ProjektÜbersichtBauphasen.Add(bauphaseNew)
            ' The list is re-sorted with SortBauphasen straight after the add, before the new
            ' phase is opened for editing.
            AppSettings.ProjektÜbersichtBauphasen.Sort(AddressOf CommonPlanBZP.DataObjects.Bauphase.SortBauphasen)
            BauphaseEdit(bauphaseNew.URL, True)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseInsert()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the scheduler's multi-selection. All selected phases must belong to one project, and
    ''' only weekends or holidays may lie between consecutive phases.
    ''' </summary>
    Public Sub BauphaseMerge(ByVal pstrURL As String, Optional ByVal pintKOIndex As Int32 = 0, Optional ByVal pdatStart As Date = Nothing)
        Try
            ' At least two selected appointments are required.
            If radSchedProjektÜbersicht.SelectedAppointments.Count <= 1 Then
                MessageBox.Show(Me, "Sie müssen mindestens zwei Bauphasen auswählen." & vbCrLf &
                                    "Drücken Sie die STRG-Taste und klicken Sie auf die Bauphasen, die anschließend zu einer Bauphase zusammengefasst werden sollen.",
                                    "Prüfe markierte Bauphasen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Sub
            Else
                Dim prjNrs As New List(Of String)
                Dim strPrjNrs As String = String.Empty
                Dim appointments As New List(Of Appointment)
                For Each schedAppointment In radSchedProjektÜbersicht.SelectedAppointments
                    Dim appointment As Appointment = CType(schedAppointment, Appointment)
                    appointments.Add(appointment)
                    ' The project is taken from each appointment's first resource. Distinct names
                    ' are collected and numbered for the error message.
                    Dim strPrj = appointment.Resources(0).ResourceName
                    If IsNothing(prjNrs.Find(Function(f) f.Equals(strPrj))) Then
                        prjNrs.Add(strPrj)
                        strPrjNrs = strPrjNrs & prjNrs.Count.ToString & ". " & strPrj & vbCrLf
                    End If
                Next
                If prjNrs.Count > 1 Then
                    MessageBox.Show(Me, "Sie dürfen nur Bauphasen von einem Projekt auswählen." & vbCrLf &
                        "Diese Funktion ist NICHT projektübergreifend möglich." & vbCrLf &
                        "Sie haben Bauphasen folgender Projekte ausgewählt: " & vbCrLf & strPrjNrs,
                        "Prüfe markierte Bauphasen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    Exit Sub
                Else
                    ' Sorting by start makes each pair (i, i+1) two consecutive phases.
                    appointments = appointments.OrderBy(Function(f) f.Start).ToList
                    For i As Int32 = 0 To appointments.Count - 1
                        ' The last appointment has no successor to compare with.
                        If i + 1 = appointments.Count Then Exit For
                        Dim endDate As Date = appointments.Item(i).End.Date
                        Dim startDate As Date = appointments.Item(i + 1).Start.Date
                        ' Only gaps of more than one calendar day are checked. Example: a phase
                        ' ending Friday and the next starting Monday gives 3. Saturday and Sunday
                        ' are checked, both are free, and no message appears.
                        If DateDiff(DateInterval.Day, endDate, startDate, FirstDayOfWeek.Sunday) > 1 Then
                            Dim checkDate As Date = DateAdd(DateInterval.Day, 1, endDate)
                            Dim bln As Boolean = False
                            Do Until checkDate > DateAdd(DateInterval.Day, -1, startDate)
                                bln = False
                                ' A day counts as free if it is a Saturday, a Sunday, or a holiday
                                ' according to IsFeiertag.
                                If Weekday(checkDate, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Saturday Or Weekday(checkDate, FirstDayOfWeek.Sunday) = FirstDayOfWeek.Sunday Then
                                    bln = True
                                ElseIf CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(checkDate, String.Empty) Then
                                    bln = True
                                End If
                                ' The loop stops at the first working day, so checkDate holds the
                                ' date shown in the message.
                                If Not bln Then Exit Do
                                checkDate = DateAdd(DateInterval.Day, 1, checkDate)
                            Loop
                            ' A message is shown for each pair that has a working day between
                            ' them, and checking continues with the next pair.
                            If Not bln Then
                                MessageBox.Show(Me, "Zwischen den Bauphasen dürfen KEINE freien Tage sein (Ausnahme: Wochenende oder Feiertage)." & vbCrLf &
                                                    "Datum: " & checkDate.ToString("dd.MM.yyyy"),
                                                    "Prüfe markierte Bauphasen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                            End If
                        End If
                    Next

                End If
                ' The selection is cleared once the gap check has run, whether or not a message
                ' appeared. The multi-project case leaves earlier without clearing it.
                radSchedProjektÜbersicht.SelectedAppointments.Clear()
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseInsert()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the split dialog for the phase with this URL, passing its project and repair flag. The
    ''' wait cursor covers only the dialog's construction and is reset before ShowDialog.
    ''' </summary>
    Private Sub BauphaseSplit(ByVal pstrURL As String)
        Try
            Dim prjNr As String = GetPrjNrFromAppointmentURL(pstrURL, False)
            Dim bolReparatur As Boolean = GetReparaturFromAppointmentURL(pstrURL)
            Me.Cursor = Windows.Input.Cursors.Wait
            Dim odlg As New BauphaseSplit
            With odlg
                .PrjNr = prjNr
                .Reparatur = bolReparatur
                .URL = pstrURL
                Me.Cursor = AppSettings.curDefault
                .ShowDialog()
                ' Changes are recalculated for the project and repair kind, and the list is
                ' re-sorted before it is saved.
                If .HasChanges Then
                    ReCalc(prjNr, bolReparatur)
                    AppSettings.ProjektÜbersichtBauphasen.Sort(AddressOf CommonPlanBZP.DataObjects.Bauphase.SortBauphasen)
                    ' PrjChanged is true only while the project is saved and the overview
                    ' reloaded, and is reset afterwards.
                    AppSettings.PrjChanged = True
                    Me.Cursor = Windows.Input.Cursors.Wait
                    BZPData.ProjektData.SetDataProjekt(prjNr, bolReparatur, True)
                    SetDataProjektÜbersicht(prjNr, False, Date.MinValue, False)
                    AppSettings.PrjChanged = False
                    Me.Cursor = AppSettings.curDefault
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseSplit()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Checks a split request before opening the dialog. "[G]" URLs are refused, and a phase one
    ''' day long cannot be interrupted. If no phase has this URL, nothing happens.
    ''' </summary>
    Private Sub BauphaseSplitten(ByVal pstrURL As String)
        Try
            If Not String.IsNullOrEmpty(pstrURL) AndAlso pstrURL.Contains("[G]") Then
                MessageBox.Show(Me, "Diese Funktion ist nur für Bauphasen gültig.", "Info...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                Exit Sub
            End If
            For Each bp In AppSettings.ProjektÜbersichtBauphasen
                If bp.URL = pstrURL Then
                    ' The first phase with a matching URL decides the outcome, and the loop ends
                    ' there in both branches.
                    If bp.Dauer = 1 Then
                        MessageBox.Show(Me, "Eine Unterbrechung der Bauphase ist erst bei einer Dauer von min. 2 Tagen möglich.", "Bauphase unterbrechen...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                        Exit Sub
                    Else
                        BauphaseSplit(pstrURL)
                        Exit Sub
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.BauphaseSplitten()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the scaffold planning dialog when phases returned by CheckGerüstPlanung for today have
    ''' a scaffold date within the next 20 days, including dates already past.
    ''' </summary>
    Private Sub CheckBauphaseGerüstStichtag()
        Try
            Dim msg As String = String.Empty
            Dim refBauphasen = BZPData.ProjektData.CheckGerüstPlanung(Date.Today, msg)
            If refBauphasen.Count > 0 Then
                Dim datStichtag As Date = DateAdd(DateInterval.Day, 20, Date.Today)
                ' GerüstStichtag is nullable, and a Nothing date makes the comparison false. Only
                ' dated entries pass, so the .Value below has a value.
                Dim fitr = refBauphasen.FindAll(Function(fa) fa.GerüstStichtag <= datStichtag)
                If fitr.Count > 0 Then
                    fitr = fitr.OrderBy(Function(s) s.GerüstStichtag).ToList
                    ' The dialog opens at the earliest of the filtered dates.
                    Dim min As Date = fitr(0).GerüstStichtag.Value
                    Dim gp As New GerüstPlanung(min)
                    gp.ShowDialog()
                    If gp.Refresh Then
                        ' The whole overview is reloaded only when the dialog reports Refresh.
                        SetDataProjektÜbersicht("", False, Date.MinValue, True)
                    End If
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.CheckBauphaseGerüstStichtag()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Hand)
        End Try
    End Sub

End Class
