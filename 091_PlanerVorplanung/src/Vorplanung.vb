' Shows a maximized dialog with a Gantt-style schedule of project staffing and, below it, a
' day-by-day chart of how many employees are planned, pre-planned or absent, so the user can pick
' a date. Load, and ShowMe on later showings, first set the schedule's time range and then read
' the planning rows into resources and time blocks. A timer waits until the schedule control
' reports a view end it can parse as a date, and only then builds the chart. Scrolling the
' schedule or resizing the form rebuilds the chart for the visible range. Double-clicks on the
' schedule or chart report a date through SelectDate, and closing is turned into hiding so the
' form can be shown again.
Imports AxSCHEDOCX2Lib
Imports System.Drawing.Drawing2D
Imports ZedGraph
Imports System.ComponentModel
Imports System.Runtime.InteropServices

''' <summary>
''' Exposes the form to COM under the three fixed GUIDs below; SelectDate becomes the COM event, and
''' ShowMe, HideMe and CloseMe are the callable methods.
''' </summary>
<ComClass(Vorplanung.ClassId, Vorplanung.InterfaceId, Vorplanung.EventsId)> _
Public Class Vorplanung
    ''' <summary>
    ''' Both objects live as long as the form; Load must copy the security settings into the
    ''' database object before it runs any query.
    ''' </summary>
    Dim MySecurity As New SecurityClass
    Dim MyDB As New cdDataBase

    ' Die GUIDs als Konstanten anlegen
    Public Const ClassId As String = "D7E3F5C9-50CC-40f0-946D-A34167BFDE05"
    Public Const InterfaceId As String = "D69804D6-524A-4d56-8B3B-66E019A833F6"
    Public Const EventsId As String = "9683F479-5E21-4afe-B827-BC1F2573FDE2"

    ''' <summary>
    ''' Start and end of the planning range: a Monday and the date six months later, set by
    ''' InitializeSchedule and used as the query bounds in PlanungLesen.
    ''' </summary>
    Private mdDatumVon As DateTime
    Private mdDatumBis As DateTime

    ''' <summary>
    ''' Carries the picked date to the COM client; the Closing handler raises it with Nothing.
    ''' </summary>
    Public Event SelectDate(ByVal Selected As Date)

    '**************************************************************************************************************************************
    Private Sub Vorplanung_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The database needs the security object and firm number before InitializeSchedule and
        ' PlanungLesen query it, and the range must be set before it is read.
        MyDB.Security = MySecurity
        MyDB.FirmenNr = MySecurity.FirmenNr
        InitializeSchedule()
        PlanungLesen()
        Me.Cursor = Cursors.Default
    End Sub

    '**************************************************************************************************************************************
    Private Sub InitializeGraph()
        ' Resets the pane before every rebuild, so curves from an earlier view do not pile up.
        Dim myPane As GraphPane = zedGraph.GraphPane

        myPane.CurveList.Clear()
        myPane.Title.IsVisible = False

        myPane.XAxis.Type = AxisType.Date

        myPane.XAxis.IsVisible = False
        myPane.XAxis.Title.Text = ""

        '-----------------------------
        myPane.YAxis.Scale.Min = 0
        ' Leaves headroom above the red capacity line: with 20 visible employees the Y axis runs
        ' from 0 to 25.
        myPane.YAxis.Scale.Max = (GetAnzahlMitarbeiter() * 1.25)
        '-----------------------------
        myPane.YAxis.IsVisible = False

        myPane.Legend.Position = LegendPos.TopFlushLeft
        myPane.Legend.Border.Color = Color.White

        myPane.IsFontsScaled = False
        ' Scrolling is driven by the schedule control above, not by the chart.
        zedGraph.IsShowHScrollBar = False
        zedGraph.IsAutoScrollRange = False

    End Sub

    '**************************************************************************************************************************************
    Private Sub CreateGraph()
        ' Rebuilds the whole chart for the range the schedule currently shows; it parses the
        ' control's view strings, so it may only run once those hold dates.
        Me.Cursor = Cursors.WaitCursor
        Dim Bar As BarItem
        Dim curve As LineItem
        With zedGraph.GraphPane

            InitializeGraph()
            Dim lstVerplant As PointPairList
            Dim lstVorplanung As PointPairList
            Dim lstAbwesend As PointPairList
            Dim lstAnzahlMitarbeiter As PointPairList

            lstVerplant = New PointPairList
            lstVorplanung = New PointPairList
            lstAbwesend = New PointPairList
            lstAnzahlMitarbeiter = New PointPairList
            '---------------------------------------------------------------------------------------------------------------------------
            ' Daten der Arbeitszeiten laden
            GraphDatenLaden(lstVerplant, lstVorplanung, lstAbwesend)

            '---------------------------------------------------------------------------------------------------------------------------
            ' fügen hinzu Balken nach rechts
            Bar = .AddBar("Verplante Mitarbeiter", lstVerplant, Color.SteelBlue)

            ' Gives each bar a gradient from its colour through white and back.
            Bar.Bar.Fill = New Fill(Color.SteelBlue, Color.White, Color.SteelBlue)

            ' fügen hinzu Balken nach rechts
            Bar = .AddBar("Vorplanung", lstVorplanung, Color.YellowGreen)

            Bar.Bar.Fill = New Fill(Color.YellowGreen, Color.White, Color.YellowGreen)

            ' fügen hinzu Balken nach rechts
            Bar = .AddBar("Abwesend", lstAbwesend, Color.RosyBrown)

            Bar.Bar.Fill = New Fill(Color.RosyBrown, Color.White, Color.RosyBrown)

            ' Each day's three bars stand at the same X value and overlap, drawn by value so that
            ' the smaller ones stay visible in front.
            .BarSettings.Type = BarType.SortedOverlay
            .BarSettings.ClusterScaleWidth = 2

            ' A two-point horizontal line from view start to view end at the number of visible
            ' employees, marking capacity against the bars.
            lstAnzahlMitarbeiter.Add(DateTime.Parse(schedVorplan.TSDateTimeView(0)).ToOADate, GetAnzahlMitarbeiter)
            lstAnzahlMitarbeiter.Add(DateTime.Parse(schedVorplan.TSDateTimeViewEnd(0)).ToOADate, GetAnzahlMitarbeiter)

            curve = .AddCurve("Anzahl Mitarbeiter", _
                lstAnzahlMitarbeiter, Color.Red, SymbolType.None)
            curve.Line.Width = 2.0F

            ' The X range is the schedule's visible range as OLE automation dates, so chart days
            ' line up with the schedule columns.
            .XAxis.Scale.Min = DateTime.Parse(schedVorplan.TSDateTimeView(0)).ToOADate
            .XAxis.Scale.Max = DateTime.Parse(schedVorplan.TSDateTimeViewEnd(0)).ToOADate

            .XAxis.MajorTic.Size = 1
            '---------------------------------------------------------------------------------------------------------------------------
        End With
        ' SortedOverlay draws as many days as AxisChange counted; the chart is then drawn anew.
        zedGraph.AxisChange()
        zedGraph.Invalidate()
        Me.Cursor = Cursors.Default
    End Sub

    '**************************************************************************************************************************************
    Private Function GetAnzahlMitarbeiter() As Long

        Dim dt As DataTable

        ' Counts the employees whose Anzeigen flag is non-zero; CreateGraph and InitializeGraph
        ' call this several times per rebuild, each time running the query again.
        dt = MyDB.createDataTableUsingSQLString(cdDataBase.eDB.Planer, "SELECT MA_INDEX FROM {Mitarbeiter} WHERE Anzeigen <> 0", "Mitarbeiter")
        GetAnzahlMitarbeiter = dt.Rows.Count
    End Function

    '**************************************************************************************************************************************
    Private Sub InitializeSchedule()

        With Me.schedVorplan
            ' Drawing is switched off while the timescale is changed and on again at the end.
            .Redraw = False

            ' Round-tripping through the short date string drops the time of day.
            Me.mdDatumVon = CDate(Now.ToShortDateString)

            ' Steps back to the most recent Monday, or stays on today if it is one; a Thursday
            ' moves back three days.
            Do Until mdDatumVon.DayOfWeek = DayOfWeek.Monday
                mdDatumVon = mdDatumVon.AddDays(-1)
            Loop

            ' The planning range spans six months from that Monday.
            Me.mdDatumBis = Me.mdDatumVon.AddMonths(6)

            .TSDateTimeBeg(0) = mdDatumVon.ToString
            .TSDateTimeEnd(0) = mdDatumBis.ToString

            .TSDateTimeView(0) = mdDatumVon.ToString

            ' Adds a non-work period in colour QBColor(7), stepped by "1 Day", over the whole
            ' timescale range just set.
            .NonWorkPeriodAdd(0, 3, 6, _
                        .TSDateTimeBeg(0), _
                        .TSDateTimeEnd(0), _
                        "1 Day", _
                        -1, _
                        -1, _
                        QBColor(7))


            ' Clears resources and time blocks; PlanungLesen counts both up again from zero while
            ' adding rows.
            .ResMax = 0
            .BarsMax = 500
            .TBMax = 0
            .Redraw = True
        End With
    End Sub

    '**************************************************************************************************************************************
    Private Sub PlanungLesen()
        ' Turns planning rows into schedule rows: one resource per project and one time block per
        ' run of consecutive working days of that project.
        Dim bEinschl_First As Boolean
        Dim bEinschlusszeitraum As Boolean
        Dim lngColorCode As UInteger
        Dim datEndeSchleife As DateTime
        Dim datVon As DateTime
        Dim dt As DataTable
        Dim lngPR_INDEX As Long
        Dim strBez As String
        Dim sCmd As String
        Dim lngMyResult As Integer
        Dim DR As DataRow
        Dim intAnzahlWE As Integer
        Dim varAnzahlWE As Object
        Dim varBem As Object
        Dim varQB As Object


        With Me.schedVorplan
            .ResMax = 0
            .TBMax = 0

            ' Jet and the other database type need different table names and date conversion, so
            ' the same query is written twice.
            If MyDB.DatabaseType = cdDataBase.eDatabaseType.Jet Then
                sCmd = "SELECT PLANUNG_MITARBEITER.PR_INDEX, PLANUNG_MITARBEITER.DATUM, PLANUNG_MITARBEITER.MA_INDEX, " & _
                       "PROJEKTE.BEZEICHNUNG as PrjBezeichnung, PROJEKTE.PR_NUMMER as PrjNr " & _
                       "FROM PLANUNG_MITARBEITER " & _
                       "INNER JOIN PROJEKTE ON PLANUNG_MITARBEITER.PR_INDEX = PROJEKTE.PR_INDEX " & _
                       "WHERE PLANUNG_MITARBEITER.DATUM >= CVDATE('" & CDate(mdDatumVon) & "') " & _
                       "AND PLANUNG_MITARBEITER.DATUM <= CVDATE('" & CDate(mdDatumBis) & "') " & _
                       "ORDER BY PLANUNG_MITARBEITER.PR_INDEX, PLANUNG_MITARBEITER.DATUM"

            Else
                sCmd = "SELECT PLAN_PLANUNG_MITARBEITER.PR_INDEX, PLAN_PLANUNG_MITARBEITER.DATUM, PLAN_PLANUNG_MITARBEITER.MA_INDEX, " & _
                       "PLAN_PROJEKTE.BEZEICHNUNG as PrjBezeichnung, PLAN_PROJEKTE.PR_NUMMER as PrjNr " & _
                       "FROM PLAN_PLANUNG_MITARBEITER " & _
                       "INNER JOIN PLAN_PROJEKTE ON PLAN_PLANUNG_MITARBEITER.PR_INDEX = PLAN_PROJEKTE.PR_INDEX " & _
                       "WHERE PLAN_PLANUNG_MITARBEITER.DATUM >= Convert(datetime,'" & CDate(mdDatumVon) & "') " & _
                       "AND PLAN_PLANUNG_MITARBEITER.DATUM <= Convert(datetime,'" & CDate(mdDatumBis) & "') " & _
                       "ORDER BY PLAN_PLANUNG_MITARBEITER.PR_INDEX, PLAN_PLANUNG_MITARBEITER.DATUM"
            End If

            dt = MyDB.createDataTableUsingSQLString(cdDataBase.eDB.Planer, sCmd, "Vorplanung")

            For Each DR In dt.Rows
                ' Only project indexes above 1999 are drawn; lower ones count as absences in the
                ' chart.
                If DR("PR_INDEX") > 1999 Then
                    '--------------------------------------------------------
                    ' Projekt geht los
                    '--------------------------------------------------------
                    If Not (DR("PR_INDEX") = lngPR_INDEX) Then

                        ' Rows come sorted by project and date, so a change of PR_INDEX means the
                        ' first row of a new project, which always opens a new block.
                        bEinschl_First = True
                        ' Farbe festlegen (eigentlich keine wichtig für uns)
                        If DR("PR_INDEX") < 1999 Then
                            lngColorCode = QBColor(15)
                        Else
                            lngColorCode = QBColor(14)
                        End If

                        bEinschlusszeitraum = True

                    Else
                        '--------------------------------------------------------
                        ' Projekt existiert schon
                        '--------------------------------------------------------
                        ' -> Arbeitszeit ist schon erfasst
                        bEinschl_First = False

                        ' Ah, endet gerade für die bestimmte Person,Löschzeitraum 

                        '##############################################################################
                        ' Aber startet es später weiter als am Folgetag? (wenn die Person auch Resource wäre)
                        If datEndeSchleife = Nothing Then
                            bEinschlusszeitraum = False
                        ElseIf DateDiff("d", datEndeSchleife, CDate(DR("DATUM"))) = 0 Or DateDiff("d", datEndeSchleife, CDate(DR("DATUM"))) = 1 Then
                            bEinschlusszeitraum = False
                        ElseIf DateDiff("d", datEndeSchleife, CDate(DR("DATUM"))) = 2 Then

                            ' Wochenende dazwischen? --> Dann nicht einschließen, aber abschneiden
                            bEinschlusszeitraum = IIf(Weekday(datEndeSchleife.AddDays(1)) = vbSunday, False, True)

                        ElseIf DateDiff("d", datEndeSchleife, CDate(DR("DATUM"))) > 2 Then
                            ' Tage dazwischen, wenn einer fehlt wird dieser automatisch raus genommen und in "Löschen" geschoben
                            ' Weil es eine neue Periode gibt
                            bEinschlusszeitraum = True
                        End If
                        '##############################################################################
                    End If

                    ' A new block starts on the current row's date; an extended block keeps its
                    ' start.
                    If bEinschlusszeitraum Then
                        ' mache alten Balken fertig
                        datVon = CDate(DR("DATUM"))
                    End If

                    ' neuen Start merken
                    lngPR_INDEX = DR("PR_INDEX")

                    ' Agktuelles Ende merken (zur Neuberechnung des Einschließens)
                    datEndeSchleife = CDate(DR("DATUM"))

                    ' Projektbezeichnung setzen
                    strBez = DR("PrjBezeichnung").ToString()
                    ' Projects without a description are labelled with their project number.
                    If strBez = "" Then strBez = DR("PrjNr").ToString()

                    '--------------------------------------------------------
                    ' Jetzt entscheiden: Neue Zeiten schreiben - oder alte Zeiten korrigieren
                    '--------------------------------------------------------
                    If bEinschlusszeitraum Then
                        ' Only a project's first block adds a resource row; later blocks of the
                        ' same project land on that row because ResMax is unchanged.
                        If bEinschl_First Then
                            .ResMax += 1
                            lngMyResult = .AddResource(.ResMax - 1, strBez, -1, "", "", "", "", 16, QBColor(15), 0, "", 85, False, False)

                        End If

                        ' Bar and time block share the index TBMax - 1, which the extending branch
                        ' relies on when it updates TBDur.
                        .TBMax += 1

                        lngMyResult = .AddBar(.TBMax - 1, "", 100, 0, lngColorCode, 70, 4, 5, 10, "", False, QBColor(0), "Arial", 70, False, False, 0, 0, QBColor(15), 90, 20, 0, 0, QBColor(15), 90, 20)
                        ' Duration counts calendar days inclusive minus Sundays: a block from
                        ' Monday to Wednesday gives 3 and "3 Days".
                        intAnzahlWE = DateDiff("d", datVon, CDate(DR("DATUM"))) + 1

                        varAnzahlWE = WochenendeZeitraum(datVon, CDate(DR("DATUM")))
                        intAnzahlWE = intAnzahlWE - varAnzahlWE

                        varBem = intAnzahlWE.ToString & IIf(intAnzahlWE = 1, " Day", " Days")

                        lngMyResult = .AddTimeBlock(.TBMax - 1, _
                                                    .ResMax - 1, _
                                                    datVon.ToString, _
                                                    "", _
                                                    varBem, _
                                                    .TBMax - 1, _
                                                    -1, _
                                                    strBez, _
                                                    "", _
                                                    "", _
                                                    "")
                    Else
                        '--------------------------------------------------------
                        ' Am Folgetag geht die Arbeit weiter
                        '--------------------------------------------------------
                        ' Alte Zeiten erhöhen

                        '--------------------------------------------------
                        ' Änderung: 25.01.2006
                        ' Jetzt statt RUN kuz; nur edn GANTZEN Zeitraum setzen

                        datEndeSchleife = CDate(DR("DATUM"))

                        ' Recomputes the duration from the block's fixed start to the new end
                        ' instead of adding one day, so repeated dates do not lengthen it.
                        intAnzahlWE = DateDiff("d", datVon, datEndeSchleife) + 1

                        varAnzahlWE = WochenendeZeitraum(datVon, datEndeSchleife)
                        intAnzahlWE = intAnzahlWE - varAnzahlWE

                        varQB = intAnzahlWE.ToString & IIf(intAnzahlWE = 1, " Day", " Days")

                        ' Updates the most recently added time block, which is always the current
                        ' project's open block.
                        .TBDur(.TBMax - 1) = varQB
                        '--------------------------------------------------

                    End If

                End If

            Next

        End With
    End Sub

    '***********************************************************************************************************************
    Private Function WochenendeZeitraum(ByVal pdDatumVon As Date, ByVal pdDatumBis As Date) As Integer

        ' Counts the Sundays from start to end inclusive; Monday through the following Sunday
        ' gives 1, and an end before the start gives 0.
        Do While pdDatumVon <= pdDatumBis
            If Weekday(pdDatumVon, vbSunday) = vbSunday Then
                WochenendeZeitraum = WochenendeZeitraum + 1
            End If
            pdDatumVon = pdDatumVon.AddDays(1)
        Loop

    End Function


    '**************************************************************************************************************************************
    Private Sub schedVorplan_TS0DateTimeViewChanged(ByVal sender As Object, ByVal e As AxSCHEDOCX2Lib._DSchedOCXEvents_TS0DateTimeViewChangedEvent) Handles schedVorplan.TS0DateTimeViewChanged
        Dim datTmp As DateTime

        ' Triggered when the schedule scrolls; CreateGraph then redraws for the new view.
        datTmp = DateTime.Parse(schedVorplan.TSDateTimeViewEnd(0))
        zedGraph.GraphPane.XAxis.Scale.Max = datTmp.Subtract(DateTime.Parse(schedVorplan.TSDateTimeView(0))).Days

        CreateGraph()
    End Sub

    '**************************************************************************************************************************************
    Private Sub GraphDatenLaden(ByRef lstVerplant As PointPairList, _
                                ByRef lstVorplanung As PointPairList, _
                                ByRef lstAbwesend As PointPairList)

        Dim datVon, datBis As DateTime
        Dim intAnzahlTage As Object
        Dim dt As DataTable
        Dim iTmp As Integer
        Dim aVor() As Integer
        Dim sCmd As String
        Dim DR As DataRow
        Dim aVerplant() As Integer
        Dim aAbwesend() As Integer

        ' Time of day is dropped so that each day offset is a whole number of days from datVon.
        datVon = CDate(schedVorplan.TSDateTimeView(0))
        datBis = CDate(schedVorplan.TSDateTimeViewEnd(0))
        datVon = datVon.Date
        datBis = datBis.Date


        If MyDB.DatabaseType = cdDataBase.eDatabaseType.Jet Then
            sCmd = "SELECT PLANUNG_MITARBEITER.PR_INDEX, PLANUNG_MITARBEITER.DATUM, PLANUNG_MITARBEITER.MA_INDEX, " & _
                    "PROJEKTE.BEZEICHNUNG as PrjBezeichnung " & _
                    "FROM PLANUNG_MITARBEITER " & _
                    "INNER JOIN PROJEKTE ON PLANUNG_MITARBEITER.PR_INDEX = PROJEKTE.PR_INDEX " & _
                    "WHERE PLANUNG_MITARBEITER.DATUM >= CVDATE('" & CDate(datVon) & "') " & _
                    "AND PLANUNG_MITARBEITER.DATUM <= CVDATE('" & CDate(datBis) & "') " & _
                    "ORDER BY PLANUNG_MITARBEITER.PR_INDEX, PLANUNG_MITARBEITER.DATUM"

        Else
            sCmd = "SELECT PLAN_PLANUNG_MITARBEITER.PR_INDEX, PLAN_PLANUNG_MITARBEITER.DATUM, PLAN_PLANUNG_MITARBEITER.MA_INDEX, " & _
                    "PLAN_PROJEKTE.BEZEICHNUNG as PrjBezeichnung " & _
                    "FROM PLAN_PLANUNG_MITARBEITER " & _
                    "INNER JOIN PLAN_PROJEKTE ON PLAN_PLANUNG_MITARBEITER.PR_INDEX = PLAN_PROJEKTE.PR_INDEX " & _
                    "WHERE PLAN_PLANUNG_MITARBEITER.DATUM >= Convert(datetime,'" & CDate(datVon) & "') " & _
                    "AND PLAN_PLANUNG_MITARBEITER.DATUM <= Convert(datetime,'" & CDate(datBis) & "') " & _
                    "ORDER BY PLAN_PLANUNG_MITARBEITER.PR_INDEX, PLAN_PLANUNG_MITARBEITER.DATUM"
        End If
        dt = MyDB.createDataTableUsingSQLString(cdDataBase.eDB.Planer, sCmd, "Vorplanung")

        ' The arrays need one slot per visible day including both ends: a view from one Monday to
        ' the next gives 7, so indices run from 0 to 7.
        intAnzahlTage = datBis.Subtract(datVon).Days

        ReDim aVerplant(CInt(intAnzahlTage))
        ReDim aVor(CInt(intAnzahlTage))
        ReDim aAbwesend(CInt(intAnzahlTage))

        For Each DR In dt.Rows

            ' Wie viele Tage verplant? Abziehen vom Operationstermin
            iTmp = DateTime.Parse(DR("Datum")).Subtract(datVon).Days

            'Abwesend sind negative Projektnummern!
            If DR("PR_INDEX") < 1999 Then
                ' Absent rows are counted and then skipped, so they never count as planned or
                ' pre-planned.
                aAbwesend(iTmp) += 1

                ' Rest der Schleife überspringen (sntn. liegt ja eine negative Projektnummer vor,
                ' dürfen wir keinesfalls verplantem Mitarbeiter zuordnen
                GoTo JumpBack
            End If


            ' Vorplanung (später dann verplant)
            If DR("MA_Index") = 3998 Then
                ' Rows with MA_Index 3998 go into the pre-planning bar; every other project row
                ' counts as planned.
                aVor(iTmp) += 1
            Else
                aVerplant(iTmp) += 1
            End If

JumpBack:
        Next

        Dim lngDatum As Long
        Dim datTmp As DateTime

        ' Adds one point per day to each list, including days with zero, so every day has all
        ' three bars.
        For i As Integer = 0 To CInt(intAnzahlTage)

            ' Daten für Curve und Bar in die Collecions eintragen
            datTmp = datVon.AddDays(i)
            ' datTmp is at midnight, so its OLE automation date is a whole number and storing it
            ' in a Long loses nothing.
            lngDatum = datTmp.ToOADate
            lstAbwesend.Add(lngDatum, aAbwesend(i))
            lstVerplant.Add(lngDatum, aVerplant(i))
            lstVorplanung.Add(lngDatum, aVor(i))
        Next

        ' Trick!! das Control wird mit erst viz gemacht, wenn das Grid fertig ist
        zedGraph.Visible = True

    End Sub

    '**************************************************************************************************************************************
    Private Sub Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer.Tick
        ' Polls until the schedule has a view end that parses as a date, then switches itself off
        ' and draws the chart once.
        Try

            If IsDate(schedVorplan.TSDateTimeViewEnd(0)) Then

                Timer.Enabled = False

                CreateGraph()

            End If

        Catch ex As Exception
            ' Only the cursor is restored; if the exception came from CreateGraph the timer is
            ' already off and does not try again.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    '**************************************************************************************************************************************
    Private Sub Vorplanung_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Dim datTmp As Date

        ' While the timer is still waiting the schedule has no usable view range, so resizing
        ' redraws only after the first chart is drawn.
        If Timer.Enabled = False Then

            datTmp = DateTime.Parse(schedVorplan.TSDateTimeViewEnd(0))
            zedGraph.GraphPane.XAxis.Scale.Max = datTmp.Subtract(DateTime.Parse(schedVorplan.TSDateTimeView(0))).Days

            CreateGraph()
        End If
    End Sub

    '**************************************************************************************************************************************
    Private Sub schedVorplan_TS0MajorDoubleClick(ByVal sender As Object, ByVal e As AxSCHEDOCX2Lib._DSchedOCXEvents_TS0MajorDoubleClickEvent) Handles schedVorplan.TS0MajorDoubleClick
        ' Reports the clicked day without its time; Close then passes through the Closing handler,
        ' so subscribers get this date and then Nothing.
        RaiseEvent SelectDate(DateTime.Parse(e.dateTime).Date)
        Close()
    End Sub

    '**************************************************************************************************************************************
    Private Sub schedVorplan_TS0MinorDoubleClick(ByVal sender As Object, ByVal e As AxSCHEDOCX2Lib._DSchedOCXEvents_TS0MinorDoubleClickEvent) Handles schedVorplan.TS0MinorDoubleClick
        RaiseEvent SelectDate(DateTime.Parse(e.dateTime).Date)
        Close()
    End Sub

    '**************************************************************************************************************************************
    Private Sub schedVorplan_SchedBackDoubleClick(ByVal sender As System.Object, ByVal e As AxSCHEDOCX2Lib._DSchedOCXEvents_SchedBackDoubleClickEvent) Handles schedVorplan.SchedBackDoubleClick
        RaiseEvent SelectDate(DateTime.Parse(e.dateTime).Date)
        Close()
    End Sub

    '**************************************************************************************************************************************
    Private Function zedGraphDoubleclick(ByVal sender As ZedGraph.ZedGraphControl, ByVal e As System.Windows.Forms.MouseEventArgs) As Boolean Handles zedGraph.DoubleClickEvent
        Dim ptMouse As System.Drawing.PointF
        Dim MyGraphPane As ZedGraph.GraphPane
        Dim myDate As Date
        Dim dblOADate As Double
        Dim dblScaleY As Double
        ptMouse = New PointF(e.X, e.Y)
        ' Gives Nothing when the click is outside the chart area, for example on the legend, and
        ' then no date is raised.
        MyGraphPane = sender.MasterPane.FindChartRect(ptMouse)

        If Not MyGraphPane Is Nothing Then
            ' Turns the pixel position into axis values; the X value is an OLE automation date
            ' that may still hold a time of day, and the form stays open.
            MyGraphPane.ReverseTransform(ptMouse, dblOADate, dblScaleY)
            myDate = System.DateTime.FromOADate(dblOADate)
            RaiseEvent SelectDate(myDate)
        End If
    End Function

    '** Fenster zeigen, positionieren und aktivieren *************************************************************************************
    <ComVisible(True)> _
    <DispId(1)> _
    Public Sub ShowMe()
        ' ShowDialog blocks the caller until the form is hidden, which both Closing and HideMe do.
        ' The wait cursor set here is reset at the end of Load, or below when the form was
        ' loaded before and Load does not run again.
        Me.Cursor = Cursors.WaitCursor
        If Me.IsHandleCreated Then
            InitializeSchedule()
            PlanungLesen()
            Me.Cursor = Cursors.Default
        End If
        Me.WindowState = FormWindowState.Maximized
        Me.ShowDialog()
    End Sub

    '** Fenster ausblenden ***************************************************************************************************************
    <ComVisible(True)> _
    <DispId(2)> _
    Public Sub HideMe()
        ' Hiding ends the blocking ShowDialog without raising SelectDate.
        Me.Hide()
    End Sub

    '** Fenster schließen ****************************************************************************************************************
    <ComVisible(True)> _
    <DispId(3)> _
    Public Sub CloseMe()
        ' Goes through the Closing handler, so the form is only hidden and keeps its handle for
        ' the next ShowMe.
        Close()
    End Sub

    '**************************************************************************************************************************************
    Private Sub Vorplanung_Closing(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Cancelling the close keeps the form and its data alive; SelectDate with Nothing tells
        ' the client that no date is pending.
        RaiseEvent SelectDate(Nothing)
        Me.Hide()
        e.Cancel = True
    End Sub
End Class
