' Keeps the project overview schedule view in step with its surrounding controls and drives its
' appointment context menu. When the visible range moves, the utilisation figures and the two date
' pickers are set from the range's start and the day before its end. The weeks slider sets the
' visible days of whichever planning view the company settings select. The Opening handler enables
' menu items from the selected appointment. A single Click handler then dispatches every item by
' comparing the sender, mostly passing on the selected appointment's Url. For work-order
' appointments, staff assignment may first create a project and a one-day construction phase, so
' that the assignment dialogs have a phase Url to work on.
Imports CommonPlanBZP

Imports System.Data.SqlClient
Imports System.Management
Imports System.Windows
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports CommonPlanBZP.MefObjects
Imports CommonPlanBZP.ActiveViewModels

Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports Common.VB.Data.Entities

Partial Public Class Main
    Inherits System.Windows.Window

    ''' <summary>
    ''' The Handles clauses below bind to these WithEvents fields, so all ten menu items feed the
    ''' one Click handler, and the two date pickers show the overview's visible range.
    ''' </summary>
    Friend WithEvents radschedViewTimeLineProjektÜbersicht As Telerik.Windows.Controls.TimelineViewDefinition
    Friend WithEvents radmnuPrjÜbersichtBearbeiten As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtLöschen As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtHinzufügen As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtUnterbrechen As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuPrjÜbersichtZusammenfassen As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuResourcenZuordnung As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuArbZeitVelvelorReset As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuResourcenZuordnungDetail As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuProjektArtReset As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents radmnuWinPlan As Telerik.Windows.Controls.RadMenuItem
    Friend WithEvents raddtpAuslastungVon As Telerik.Windows.Controls.RadDatePicker
    Friend WithEvents raddtpAuslastungBis As Telerik.Windows.Controls.RadDatePicker

#Region "! Partial Projektübersicht"

    Private Sub Event_radSchedBZP_VisibleRangeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles radSchedProjektÜbersicht.VisibleRangeChanged
        Try
            ' Range changes raised before the main window has finished loading are ignored, so
            ' start-up does not trigger utilisation updates or picker changes.
            If _bolMainLoaded = False Then Exit Sub
            Dim datStartDatum As DateTime = CType(radSchedProjektÜbersicht.VisibleRange, DateSpan).Start
            ' The visible range end is treated as exclusive, so one day is subtracted to get the
            ' last shown day; a range starting Monday the 1st with End on Monday the 15th gives
            ' the 1st to the 14th.
            Dim datEndeDatum As DateTime = DateAdd(DateInterval.Day, -1, CType(radSchedProjektÜbersicht.VisibleRange, DateSpan).End)
            AuslastungUpdatePro(AppSettings.ProjektÜbersichtBauphasen, datStartDatum, datEndeDatum)
            raddtpAuslastungVon.SelectedDate = datStartDatum
            raddtpAuslastungBis.SelectedDate = datEndeDatum
            ' Runs only after both pickers hold the new range, so it sees the same start and end
            ' as the utilisation update.
            SetFilterBeobachtungszeitraumPrjÜbersicht()

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radSchedBZP_VisibleRangeChanged()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radsldVisibleDays_ValueChanged(ByVal sender As Object, ByVal e As System.Windows.RoutedPropertyChangedEventArgs(Of Double)) Handles radsldVisibleWeeks.ValueChanged
        Try
            ' The slider can raise ValueChanged while the window is still being built, before the
            ' text block or the slider field is assigned, hence both checks.
            If Not IsNothing(txbVisibleWeeks) AndAlso Not IsNothing(radsldVisibleWeeks) Then
                txbVisibleWeeks.Text = radsldVisibleWeeks.Value.ToString()
            End If
            If _bolMainLoaded Then
                If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                    ' The slider counts weeks and the timeline counts days; 3 weeks gives 21 days,
                    ' and 2.5 weeks gives 17.5, which CType rounds to the nearest even integer,
                    ' 18.
                    radschedViewTimeLineProjektÜbersicht.VisibleDays = CType((radsldVisibleWeeks.Value * 7), Integer)

                    ' Reloads only when the appointments source holds at least one item; the first
                    ' appointment's first resource display name becomes the first argument for
                    ' rebuilding the overview at the current date.
                    If Not IsNothing(CType(radSchedProjektÜbersicht, RadScheduleView).AppointmentsSource?.Cast(Of Object)().FirstOrDefault()) Then
                        Dim aAppointmen As Telerik.Windows.Controls.ScheduleView.Appointment = CType(radSchedProjektÜbersicht, RadScheduleView).AppointmentsSource(0)
                        Dim aPrjFirmLoc As String = aAppointmen.Resources(0).DisplayName
                        SetDataProjektÜbersicht(aPrjFirmLoc, True, radSchedProjektÜbersicht.CurrentDate, False)
                    End If
                ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                    ' In column planning only the visible days of that view's timeline change; no
                    ' data is reloaded here.
                    Kolonnenplanung.radschedViewTimeLineKolonnenÜbersicht.VisibleDays = CType((radsldVisibleWeeks.Value * 7), Integer)
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radsldVisibleDays_ValueChanged()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radcnmPrjÜbersicht_Opening(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs) Handles radctmPrjÜbersicht.Opening
        Dim bolIsMenuEnable As Boolean = False

        Try
            Dim linqdb As New AppointmentSuche
            ' In info board mode the menu is closed and the event marked handled, so no item can
            ' be used.
            If AppSettings.Infoboard Then
                radctmPrjÜbersicht.IsOpen = False

                e.Handled = True
                Exit Sub
            End If

            ' bolIsMenuEnable records whether an appointment is selected and drives the edit,
            ' delete, split and merge items below.
            If Not IsNothing(radSchedProjektÜbersicht.SelectedAppointment) Then
                bolIsMenuEnable = True

                linqdb.Appointment = radSchedProjektÜbersicht.SelectedAppointment

                ' If the selected appointment matches a work-order term, only resource assignment
                ' and WinPlan stay enabled; the early Exit Sub skips the general enabling further
                ' down.
                If AppSettings.WinGALLENEXLizenziert Then
                    Dim aArbAufTermin As ArbAufTermin = AppSettings.ArbeitsauftraegeTermine.Find(AddressOf linqdb.Event_ArbeitsauftragTerminFindBlock)
                    If Not IsNothing(aArbAufTermin) Then
                        radmnuPrjÜbersichtBearbeiten.IsEnabled = False
                        radmnuPrjÜbersichtLöschen.IsEnabled = False
                        radmnuPrjÜbersichtHinzufügen.IsEnabled = False
                        radmnuPrjÜbersichtUnterbrechen.IsEnabled = False
                        radmnuPrjÜbersichtZusammenfassen.IsEnabled = False

                        radmnuResourcenZuordnung.IsEnabled = True
                        radmnuArbZeitVelvelorReset.IsEnabled = False
                        radmnuResourcenZuordnungDetail.IsEnabled = False
                        radmnuProjektArtReset.IsEnabled = False
                        radmnuWinPlan.IsEnabled = True
                        Exit Sub
                    End If
                End If
            End If

            ' Edit, delete, split and merge need a selection; Add is enabled later regardless.
            radmnuPrjÜbersichtBearbeiten.IsEnabled = bolIsMenuEnable
            radmnuPrjÜbersichtLöschen.IsEnabled = bolIsMenuEnable
            radmnuPrjÜbersichtUnterbrechen.IsEnabled = bolIsMenuEnable
            radmnuPrjÜbersichtZusammenfassen.IsEnabled = bolIsMenuEnable

            If bolIsMenuEnable Then
                ' The two resource assignment items follow the matched phase's Gerüst flag and are
                ' enabled only when it is False; if no phase matches, they keep whatever state
                ' they had.
                Dim aBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(AddressOf linqdb.Event_BauphaseFind)
                If Not IsNothing(aBauphase) Then
                    Dim nowBauphaseEnde As DateTime = DateTimeFunctions.DateBauphaseEnde(aBauphase.Beginn, aBauphase.Dauer, aBauphase.SamstagArbeit)

                    If aBauphase.Gerüst = False And bolIsMenuEnable Then
                        radmnuResourcenZuordnung.IsEnabled = True
                        radmnuResourcenZuordnungDetail.IsEnabled = True
                    Else
                        radmnuResourcenZuordnung.IsEnabled = False
                        radmnuResourcenZuordnungDetail.IsEnabled = False
                    End If
                End If
            End If

            ' These four items are enabled whether or not an appointment is selected.
            radmnuPrjÜbersichtHinzufügen.IsEnabled = True
            radmnuArbZeitVelvelorReset.IsEnabled = True
            radmnuWinPlan.IsEnabled = True
            radmnuProjektArtReset.IsEnabled = True

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radcnmPrjÜbersicht_Opening()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Event_radmnuPrjÜbersicht_Click(ByVal sender As Object, ByVal e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuPrjÜbersichtBearbeiten.Click, radmnuPrjÜbersichtLöschen.Click, radmnuPrjÜbersichtHinzufügen.Click, radmnuPrjÜbersichtUnterbrechen.Click, radmnuPrjÜbersichtZusammenfassen.Click, radmnuResourcenZuordnung.Click, radmnuArbZeitVelvelorReset.Click, radmnuResourcenZuordnungDetail.Click, radmnuProjektArtReset.Click, radmnuWinPlan.Click
        Try
            ' linqdb carries the selected appointment's Url and serves as the predicate object for
            ' the List.Find calls that locate phases and work-order terms.
            Dim linqdb As New AppointmentUrlSuche

            Dim strArtBereich As String = String.Empty
            Dim aAppointment As Telerik.Windows.Controls.ScheduleView.IOccurrence = radSchedProjektÜbersicht.SelectedAppointment
            ' The Url is reset to Nothing so that, without a selection, the actions below receive
            ' Nothing instead of a stale value.
            linqdb.Url = Nothing
            If Not IsNothing(aAppointment) Then
                linqdb.Url = CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url
                ' Location acts as an area marker: "ArbAuf" for work-order appointments and
                ' "Bauphase" for phases; any other value leaves strPrjNr empty in the assignment
                ' branch.
                strArtBereich = CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Location
            End If

            ' Select Case True with Is comparisons picks the branch for the clicked item, and only
            ' the first matching case runs.
            Select Case True
                Case sender Is radmnuPrjÜbersichtBearbeiten
                    BauphaseEdit(CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url, False)
                Case sender Is radmnuPrjÜbersichtHinzufügen
                    ' Add and merge pass linqdb.Url, which is Nothing without a selection,
                    ' together with 0 and DateTime.MinValue as further arguments.
                    BauphaseInsert(linqdb.Url, 0, DateTime.MinValue)
                Case sender Is radmnuPrjÜbersichtZusammenfassen
                    BauphaseMerge(linqdb.Url, 0, DateTime.MinValue)
                Case sender Is radmnuPrjÜbersichtLöschen
                    Dim bolReloadData As Boolean = False
                    BauphaseGerätDelete(CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url, True, bolReloadData)
                Case sender Is radmnuPrjÜbersichtUnterbrechen
                    BauphaseSplitten(CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url)
                ' Both assignment items share the same preparation: resolving the project number
                ' and phase Url, then the post-calculation check. Only after that does the code
                ' split on the sender.
                Case sender Is radmnuResourcenZuordnung Or sender Is radmnuResourcenZuordnungDetail
                    If Not IsNothing(linqdb.Url) Then
                        Dim strPrjNr As String = String.Empty
                        Dim intReparatur As Boolean = False

                        ' A work-order key must start with P or R; the first letter is stripped to
                        ' get the project number, so "P12345" gives "12345". Other prefixes leave
                        ' strPrjNr empty and the Url unchanged.
                        If strArtBereich = "ArbAuf" AndAlso AppSettings.WinGALLENEXLizenziert Then
                            Dim aArbAufTermin As ArbAufTermin = AppSettings.ArbeitsauftraegeTermine.Find(AddressOf linqdb.Event_ArbeitsauftragTerminFind)
                            If Not IsNothing(aArbAufTermin) Then
                                Dim linqdbArbAuf As New ArbeitsauftragSuche
                                linqdbArbAuf.ArbeitsauftragGUID = aArbAufTermin.ArbeitsauftragGUID

                                Dim aArbAuf As ViewModels.ArbeitsauftragViewModel = AppSettings.Arbeitsauftraege.Find(AddressOf linqdbArbAuf.Event_ArbeitsauftragFind)
                                If Not IsNothing(aArbAuf) Then
                                    Dim strPrjNrAuftrNr As String = aArbAuf.Dokument.AuftragKey.Trim
                                    If strPrjNrAuftrNr.StartsWith("P") Or strPrjNrAuftrNr.StartsWith("R") Then
                                        strPrjNrAuftrNr = strPrjNrAuftrNr.Substring(1)
                                        strPrjNr = strPrjNrAuftrNr
                                        intReparatur = False
                                        Dim linqdbProjekt As New ProjektAuswahlSuche
                                        linqdbProjekt.PrjNr = strPrjNrAuftrNr
                                        Dim aProjektAuswahl As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(AddressOf linqdbProjekt.Event_ProjektAuswahlFind)
                                        ' No project with that number exists yet, so one is
                                        ' created, named after Schlagworte when present and
                                        ' otherwise after the number itself.
                                        If IsNothing(aProjektAuswahl) Then
                                            'Projekt neu anlegen...
                                            Dim bolProjektAbgeschlossen As Boolean = False
                                            Dim strProjektBez As String = strPrjNrAuftrNr
                                            If String.IsNullOrEmpty(aArbAuf.Dokument.Schlagworte) = False Then
                                                strProjektBez = aArbAuf.Dokument.Schlagworte
                                            End If
                                            CommonPlanBZP.Classes.PlanBZPData.InsertNewProjekt(strPrjNrAuftrNr, String.Empty, strProjektBez, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, bolProjektAbgeschlossen, 0, String.Empty, String.Empty, 0, Nothing, True)

                                            Dim strMessage As String = String.Empty
                                            ' The project list is reloaded so later lookups find
                                            ' the new project; the filter argument is True unless
                                            ' the chkAktiviert box is checked.
                                            AppSettings.ProjektAuswahl = BZPData.ProjektData.GetDataProjektAuswahl(strMessage, Not Nullable.Equals(chkAktiviert.IsChecked, True), "", False)

                                            Dim lstBauphasen As New List(Of Bauphase)
                                            Dim strMitarbeiterZuordnungBlock As String = String.Empty
                                            Dim intMitarbeiterAnzahl As Integer = 1
                                            ' With one worker the loop builds "9999;", and the
                                            ' trailing semicolon is then cut, giving "9999", the
                                            ' same placeholder the other branch uses; two workers
                                            ' would give "9999;9999".
                                            For i As Integer = 1 To intMitarbeiterAnzahl
                                                strMitarbeiterZuordnungBlock = strMitarbeiterZuordnungBlock & "9999" & ";"
                                            Next
                                            strMitarbeiterZuordnungBlock = strMitarbeiterZuordnungBlock.Substring(0, strMitarbeiterZuordnungBlock.Length - 1)
                                            Dim strBauphaseGuid As String = Guid.NewGuid.ToString
                                            ' Only the date part of the term's DatumZeit is kept,
                                            ' so the phase begins and ends at midnight of that
                                            ' day.
                                            Dim datSuchDatum As Date = New Date(DatePart(DateInterval.Year, aArbAufTermin.DatumZeit), DatePart(DateInterval.Month, aArbAufTermin.DatumZeit), DatePart(DateInterval.Day, aArbAufTermin.DatumZeit))
                                            ' The phase lasts one day with one worker, so Aufwand
                                            ' is 1 * 1 = 1; its GUID serves as both BZPGUID and
                                            ' URL, so linqdb.Url can point to it afterwards.
                                            lstBauphasen.Add(New Bauphase With {.PrjNr = strPrjNrAuftrNr, .Reparatur = False, .Bauphase = 1, .MitarbeiterNachkalk = strMitarbeiterZuordnungBlock, .Bezeichnung = "ArbAuf [" & Date.Now.ToString("yyMMdd HHmm") & "]", .Dauer = 1, .MitarbeiterAnzahl = intMitarbeiterAnzahl, .Aufwand = .Dauer * .MitarbeiterAnzahl, .Beginn = datSuchDatum, .Ende = datSuchDatum, .PA_Index = 0, .KO_Index = 0, .BZPGUID = strBauphaseGuid, .URL = strBauphaseGuid})
                                            CommonPlanBZP.Classes.PlanBZPData.InsertBauphasen(lstBauphasen)
                                            ' The phase is also added to the in-memory list so the
                                            ' Find for the assignment dialog below can locate it
                                            ' without a reload.
                                            AppSettings.ProjektÜbersichtBauphasen.Add(lstBauphasen(0))
                                            linqdb.Url = lstBauphasen(0).URL
                                        Else
                                            ' For an existing project the search date comes from
                                            ' the appointment's own start, not from the term. The
                                            ' out parameters return the GUID of a phase already
                                            ' present on that day.
                                            Dim datSuchDatum As Date = New Date(DatePart(DateInterval.Year, CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Start), DatePart(DateInterval.Month, CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Start), DatePart(DateInterval.Day, CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Start))
                                            Dim strBauphaseGuidOut As String = String.Empty
                                            Dim strPrjNrOut As String = String.Empty
                                            Dim bolIsBauphaseVorhanden As Boolean = BZPData.ProjektData.GetBZPGUIDFromProjektdaten(strPrjNrAuftrNr, False, datSuchDatum, strPrjNrOut, strBauphaseGuidOut)
                                            ' If no phase exists on that day, a one-day
                                            ' placeholder phase is created exactly as for a new
                                            ' project.
                                            If bolIsBauphaseVorhanden = False Then
                                                Dim strBauphaseGuid As String = Guid.NewGuid.ToString
                                                Dim lstBauphasen As New List(Of Bauphase)
                                                lstBauphasen.Add(New Bauphase With {.PrjNr = strPrjNrAuftrNr, .Reparatur = False, .Bauphase = 1, .MitarbeiterNachkalk = "9999", .Bezeichnung = "ArbAuf [" & Date.Now.ToString("yyMMdd HHmm") & "]", .Dauer = 1, .MitarbeiterAnzahl = 1, .Aufwand = .Dauer * .MitarbeiterAnzahl, .Beginn = datSuchDatum, .Ende = datSuchDatum, .PA_Index = 0, .KO_Index = 0, .BZPGUID = strBauphaseGuid, .URL = strBauphaseGuid})
                                                CommonPlanBZP.Classes.PlanBZPData.InsertBauphasen(lstBauphasen)
                                                AppSettings.ProjektÜbersichtBauphasen.Add(lstBauphasen(0))
                                                linqdb.Url = strBauphaseGuid
                                            Else
                                                linqdb.Url = strBauphaseGuidOut
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf strArtBereich = "Bauphase" Then
                            ' For ordinary phases the project number and the Reparatur flag are
                            ' read from the appointment Url.
                            strPrjNr = GetPrjNrFromAppointmentURL(linqdb.Url, False)
                            intReparatur = GetReparaturFromAppointmentURL(linqdb.Url)
                        End If

                        Dim datAbgerechnetBis As DateTime
                        Dim intItemsCount As Integer

                        ' A positive result means post-calculation bookings already exist within
                        ' the appointment's span. The message shows datAbgerechnetBis, and the
                        ' handler returns before any dialog opens.
                        Dim intTmp As Integer = BZPData.ProjektData.CheckNachkalkulationMitarbeiterAusPlaner(strPrjNr, intReparatur, CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).Start, CType(aAppointment, Telerik.Windows.Controls.ScheduleView.Appointment).End, datAbgerechnetBis, intItemsCount)
                        If intTmp > 0 Then
                            Dim strBoxmeldung As String = "Die Mitarbeiterzuordnung darf nicht mehr verändert werden da am:  " & datAbgerechnetBis.ToString("dd.MM.yy") & " bereits Buchungen in der Nachkalkulation vorliegen."
                            MessageBox.Show(strBoxmeldung, "prüfe Bezüge aus der Nachkalkulation (Lohnwerte)...", MessageBoxButton.OK, MessageBoxImage.Information)
                            Exit Sub
                        End If

                        If sender Is radmnuResourcenZuordnung Then
                            ' For the plain assignment, employees already recorded for the phase
                            ' are read from the project data for its BZPGUID. Each row is matched
                            ' against AppSettings.Mitarbeiter.
                            Dim aBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(AddressOf linqdb.Event_BauphaseFindZuordnung)
                            Dim aMitarbeiterList As New List(Of DataObjects.Mitarbeiter)
                            If Not IsNothing(aBauphase) Then
                                Dim aDataSet As DataSet = BZPData.ProjektData.GetProjektdatenFromBZPGUID(aBauphase.BZPGUID, False)
                                If aDataSet.Tables(0).Rows.Count > 0 Then
                                    Dim strMitarbeiterName As String = String.Empty
                                    Dim intMitarbeiter As Integer = 0
                                    For Each aRow As DataRow In aDataSet.Tables(0).Rows
                                        Dim linqdb2 As New MitarbeiterRowSuche
                                        linqdb2.Row = aRow
                                        Dim linqdb3 As New MitarbeiterSuche
                                        linqdb3.Mitarbeiter = AppSettings.Mitarbeiter.Find(AddressOf linqdb2.Event_MitarbeiterFind)
                                        If Not IsNothing(linqdb3.Mitarbeiter) Then
                                            ' The duplicate check keeps each employee once in the
                                            ' list handed to the dialog; the counter numbers the
                                            ' name lines "1. ", "2. " and so on.
                                            If IsNothing(aMitarbeiterList.Find(AddressOf linqdb3.Event_MitarbeiterFind)) Then
                                                aMitarbeiterList.Add(linqdb3.Mitarbeiter)
                                                intMitarbeiter += 1
                                                strMitarbeiterName &= intMitarbeiter.ToString & ". " & linqdb3.Mitarbeiter.Name1 & vbNewLine
                                            End If
                                        End If
                                    Next
                                    If strMitarbeiterName.Length > 0 Then
                                        strMitarbeiterName = "Bitte beachten Sie dass bereits folgende Mitarbeiter der Bauphase zugeordnet wurden " & vbNewLine & strMitarbeiterName
                                    End If
                                End If
                            End If
                            ' The dialog gets the phase Url and the already assigned employees;
                            ' IsArbAuf repeats the work-order condition used above.
                            Dim aFrmMitarbeiterZuordnung As New MitarbeiterZuordnung(linqdb.Url, aMitarbeiterList)
                            If strArtBereich = "ArbAuf" AndAlso AppSettings.WinGALLENEXLizenziert Then
                                aFrmMitarbeiterZuordnung.IsArbAuf = True
                            Else
                                aFrmMitarbeiterZuordnung.IsArbAuf = False
                            End If
                            aFrmMitarbeiterZuordnung.ShowDialog()

                            ' Only a confirmed dialog refreshes data. Project data, the overview
                            ' and then utilisation are refreshed in that order, using the same
                            ' range computation as the visible range handler.
                            If aFrmMitarbeiterZuordnung.Cancel = False Then
                                BZPData.ProjektData.SetDataProjekt(strPrjNr, intReparatur, False)

                                SetDataProjektÜbersicht(GetPrjNrFromAppointmentURL(linqdb.Url, False), True, radSchedProjektÜbersicht.CurrentDate, False)

                                Dim datStartDatum As DateTime = CType(radSchedProjektÜbersicht.VisibleRange, DateSpan).Start
                                Dim datEndeDatum As DateTime = DateAdd(DateInterval.Day, -1, CType(radSchedProjektÜbersicht.VisibleRange, DateSpan).End)

                                AuslastungUpdatePro(AppSettings.ProjektÜbersichtBauphasen, datStartDatum, datEndeDatum)
                                ' _RegisterFehlzeitenMitarbeiterList is read from the
                                ' MitarbeiterZuordnung class rather than the dialog instance; when
                                ' it has entries they are passed to
                                ' ConvertMitarbeiterToVorplanung.
                                If MitarbeiterZuordnung._RegisterFehlzeitenMitarbeiterList.Count > 0 Then
                                    ConvertMitarbeiterToVorplanung(MitarbeiterZuordnung._RegisterFehlzeitenMitarbeiterList)
                                End If
                            End If

                        ElseIf sender Is radmnuResourcenZuordnungDetail Then

                            ' The detail dialog takes the project number derived from the Url plus
                            ' the Url itself. Its Cancel flag is likewise read from the class, not
                            ' from aFrmResourcenZuordnung.
                            Dim aFrmResourcenZuordnung As New ResourcenZuordnung(GetPrjNrFromAppointmentURL(linqdb.Url, False), linqdb.Url, False)
                            aFrmResourcenZuordnung.ShowDialog()
                            If ResourcenZuordnung.Cancel = False Then
                                SetDataProjektÜbersicht(GetPrjNrFromAppointmentURL(linqdb.Url, False), True, radSchedProjektÜbersicht.CurrentDate, False)
                            End If
                        End If
                    End If

                Case sender Is radmnuArbZeitVelvelorReset
                    ' The phase is looked up in the in-memory overview list by the selected
                    ' appointment's Url.
                    Dim aBauphase As Bauphase = AppSettings.ProjektÜbersichtBauphasen.Find(AddressOf linqdb.Event_BauphaseFindArbZeit)
                    If Not IsNothing(aBauphase) Then
                        ' Without VelveLor hours the dialog is not opened.
                        If aBauphase.ArbeitsStd = 0 Then
                            MessageBox.Show("Für die Bauphase: " & aBauphase.Bezeichnung & " liegen keine Arbeitsstunden aus der VelveLor-Projekterfassung vor.", "ermittle Arbeitsstunden...", MessageBoxButton.OK, MessageBoxImage.Information)
                        Else
                            Dim frmPosition As New ImportPositionManuell
                            With frmPosition
                                ' Takes the whole part of the days, then adds one
                                ' for any remainder of 8 hours. Example: 20 h gives 2.5, whole
                                ' part 2, remainder 4, so 3; Arbeitstage is 2.5. With 16 h the
                                ' result is 2.
                                Dim _intAnzahlMonteure As Integer = CType(Math.Floor(aBauphase.ArbeitsStd / 8), Integer)
                                If aBauphase.ArbeitsStd Mod 8 > 0 Then
                                    _intAnzahlMonteure += 1
                                End If
                                ' Arbeitstage keeps two decimals of hours divided by 8, so 10 h
                                ' gives 1.25 with Dauer 2.
                                .ProjektPositionVelveLor = New DataObjects.ProjektPositionVelveLor With {
                                    .Arbeitstage = Math.Round(aBauphase.ArbeitsStd / 8, 2),
                                    .ArbeitsStd = aBauphase.ArbeitsStd,
                                    .Dauer = _intAnzahlMonteure
                                }
                                .ShowDialog()
                            End With
                        End If
                    Else
                        ' Shown when no phase matches the Url, which includes the case where
                        ' nothing is selected.
                        MessageBox.Show("Bitte wählen Se zunächst eine Bauphase aus.", "Info...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                Case sender Is radmnuWinPlan
                    ' Receives Nothing when no appointment is selected.
                    StartWinPlaner(linqdb.Url)

                Case sender Is radmnuProjektArtReset
                    ' Like WinPlan, receives the selected appointment's Url, or Nothing.
                    ProjektArtReset(linqdb.Url)


            End Select

        Catch ex As Exception
            ' Any exception from a branch ends the click here, showing the message with the
            ' handler name. Database inserts made earlier in that branch remain.
            MessageBox.Show(Me, "Fehler " & ex.Message & " in Modul:Main.Event_radmnuPrjÜbersicht_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

#End Region

End Class
