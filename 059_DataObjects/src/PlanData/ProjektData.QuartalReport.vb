' Builds a quarter grid with one entry per active employee from the shared master list and 93 text
' cells per entry. The method first creates every entry with placeholder text. It then loads
' standard-project planning rows for the three months into a disconnected DataSet and writes each
' row's short code into the cell chosen by its calendar month and day. Last, it stamps each
' holiday across every entry. Both passes only change entries of that one list, so the list must
' be complete before they run. AppSettings supplies the employees, the project standards and the
' connection string.
Imports System.Data.SqlClient
Imports CommonPlanBZP
Imports CommonPlanBZP.DataObjects
Imports Geocoding
Imports Geocoding.Google
Imports Telerik

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Returns one row per active employee, with 93 day cells (three month blocks of 31) covering
    ''' the three months from pdatStart. Each cell holds a standard project's short code, "FEIERTAG"
    ''' or "None". pdatStart is expected to be the first day of a calendar quarter, because the
    ''' month block is chosen from the calendar month, not from the distance to pdatStart.
    ''' </summary>
    Public Shared Function GetDataReportMitarbeiterübersichtQuartal(ByVal pdatStart As Date) As List(Of DataObjects.DataObjectMitarbeiterübersichtQuartal)
        ' Everything up to the Return sits inside this one Try. If an exception occurs while the
        ' entry list is half filled, that list is thrown away, so the caller receives either the
        ' full grid or a new empty list, never a mixture of the two.
        Try
            ' DateAdd by months keeps the day number but clamps it to the length of the target
            ' month. So 30 November plus three months gives 28 or 29 February. The end is
            ' exclusive in both the query and the holiday loop, so a quarter start covers exactly
            ' three whole months, e.g. 1 July up to but not including 1 October.
            Dim datEnd As Date = Microsoft.VisualBasic.DateAdd(Microsoft.VisualBasic.DateInterval.Month, 3, pdatStart)
            ' This list is the only state the later passes write to. They look up and change
            ' entries in it but never add or remove one, so its count is fixed at the number of
            ' active employees once the employee loop ends. An empty master list yields an empty
            ' report even though the query and the holiday loop still run.
            Dim lstMitarbeiterübersichtQuartal As New List(Of DataObjects.DataObjectMitarbeiterübersichtQuartal)

            'erzeuge die Liste der Mitarbeiter; es werden alle aktiven Mitarbeiter als Datensatz erzeugt 
            For Each objMitarbeiter As DataObjects.DataObjectMitarbeiter In AppSettings.MitarbeiterAll
                ' Inactive employees get no row at all. They stay out of the report even when
                ' planning rows exist for them in the range.
                If objMitarbeiter.Aktiv Then
                    ' Inside the object initializer below, a leading dot binds to the new report
                    ' entry, not to this With target. That is why the employee values are read
                    ' through objMitarbeiter by name.
                    With objMitarbeiter
                        ' All 93 cells start as "None". That value stays in every cell without a
                        ' planned standard project or holiday, including day slots the month
                        ' doesn't have. Name and Nummer come from the employee master list, not
                        ' from the query.
                        Dim objData As New DataObjects.DataObjectMitarbeiterübersichtQuartal With {
                        .Name = objMitarbeiter.Name1,
                        .Nummer = objMitarbeiter.Nummer,
                        .M1_Tag01 = "None",
                        .M1_Tag02 = "None",
                        .M1_Tag03 = "None",
                        .M1_Tag04 = "None",
                        .M1_Tag05 = "None",
                        .M1_Tag06 = "None",
                        .M1_Tag07 = "None",
                        .M1_Tag08 = "None",
                        .M1_Tag09 = "None",
                        .M1_Tag10 = "None",
                        .M1_Tag11 = "None",
                        .M1_Tag12 = "None",
                        .M1_Tag13 = "None",
                        .M1_Tag14 = "None",
                        .M1_Tag15 = "None",
                        .M1_Tag16 = "None",
                        .M1_Tag17 = "None",
                        .M1_Tag18 = "None",
                        .M1_Tag19 = "None",
                        .M1_Tag20 = "None",
                        .M1_Tag21 = "None",
                        .M1_Tag22 = "None",
                        .M1_Tag23 = "None",
                        .M1_Tag24 = "None",
                        .M1_Tag25 = "None",
                        .M1_Tag26 = "None",
                        .M1_Tag27 = "None",
                        .M1_Tag28 = "None",
                        .M1_Tag29 = "None",
                        .M1_Tag30 = "None",
                        .M1_Tag31 = "None",
                        .M2_Tag01 = "None",
                        .M2_Tag02 = "None",
                        .M2_Tag03 = "None",
                        .M2_Tag04 = "None",
                        .M2_Tag05 = "None",
                        .M2_Tag06 = "None",
                        .M2_Tag07 = "None",
                        .M2_Tag08 = "None",
                        .M2_Tag09 = "None",
                        .M2_Tag10 = "None",
                        .M2_Tag11 = "None",
                        .M2_Tag12 = "None",
                        .M2_Tag13 = "None",
                        .M2_Tag14 = "None",
                        .M2_Tag15 = "None",
                        .M2_Tag16 = "None",
                        .M2_Tag17 = "None",
                        .M2_Tag18 = "None",
                        .M2_Tag19 = "None",
                        .M2_Tag20 = "None",
                        .M2_Tag21 = "None",
                        .M2_Tag22 = "None",
                        .M2_Tag23 = "None",
                        .M2_Tag24 = "None",
                        .M2_Tag25 = "None",
                        .M2_Tag26 = "None",
                        .M2_Tag27 = "None",
                        .M2_Tag28 = "None",
                        .M2_Tag29 = "None",
                        .M2_Tag30 = "None",
                        .M2_Tag31 = "None",
                        .M3_Tag01 = "None",
                        .M3_Tag02 = "None",
                        .M3_Tag03 = "None",
                        .M3_Tag04 = "None",
                        .M3_Tag05 = "None",
                        .M3_Tag06 = "None",
                        .M3_Tag07 = "None",
                        .M3_Tag08 = "None",
                        .M3_Tag09 = "None",
                        .M3_Tag10 = "None",
                        .M3_Tag11 = "None",
                        .M3_Tag12 = "None",
                        .M3_Tag13 = "None",
                        .M3_Tag14 = "None",
                        .M3_Tag15 = "None",
                        .M3_Tag16 = "None",
                        .M3_Tag17 = "None",
                        .M3_Tag18 = "None",
                        .M3_Tag19 = "None",
                        .M3_Tag20 = "None",
                        .M3_Tag21 = "None",
                        .M3_Tag22 = "None",
                        .M3_Tag23 = "None",
                        .M3_Tag24 = "None",
                        .M3_Tag25 = "None",
                        .M3_Tag26 = "None",
                        .M3_Tag27 = "None",
                        .M3_Tag28 = "None",
                        .M3_Tag29 = "None",
                        .M3_Tag30 = "None",
                        .M3_Tag31 = "None"}

                        ' The row is added before any planning is read. An active employee with no
                        ' planning still appears, holding only "None" and holiday cells.
                        lstMitarbeiterübersichtQuartal.Add(objData)
                    End With
                End If
            Next


            ' The date bounds are sent as typed parameters rather than written into the SQL text,
            ' so the query never depends on how the current culture formats a date. Only Nummer,
            ' Datum and StdPrjIndex decide which cell is written and with what.
            Dim strSQL As String

            ' Only rows with Typ = 0 and a non-null StdPrjIndex are read, so the CInt below never
            ' meets DBNull. The INNER JOIN drops planning rows whose Nummer has no entry in
            ' SMitarb_Stammdaten. A NULL Datum fails both range comparisons, so every returned row
            ' has a date.
            strSQL = "SELECT Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum, Plan_Projektdaten.Nummer, SMitarb_Stammdaten.Name1, Plan_Projektdaten.StdPrjIndex " &
                        "FROM Plan_Projektdaten INNER JOIN SMitarb_Stammdaten ON Plan_Projektdaten.Nummer = SMitarb_Stammdaten.Nummer " &
                        "WHERE (Plan_Projektdaten.Datum >= @datStart AND Plan_Projektdaten.Datum < @datEnd) AND (Plan_Projektdaten.Typ = 0) AND (StdPrjIndex IS NOT NULL) " &
                        "ORDER BY SMitarb_Stammdaten.Name1, Plan_Projektdaten.Datum"

            ' Fill adds one DataTable to this empty DataSet, so Tables(0) below is that query's
            ' result. If Fill throws, the code never reaches the point where the table is read.
            Dim dsPZR As New DataSet
            ' A new connection is created for each call and opened only inside the inner Try. A
            ' connection string that cannot be parsed throws here, and an unreachable server
            ' throws at Open; both end in the outer Catch.
            Dim sqlConnection1 As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            ' The command is bound to this connection, so both must stay alive until Fill has run.
            ' Both are disposed together in the Finally block.
            Dim cmd As New SqlCommand(strSQL, sqlConnection1)
            ' Both bounds are cut to midnight, so any time part of pdatStart is ignored. The first
            ' day is included whole and the day of datEnd is excluded whole. A Datum with a time
            ' on the last day before datEnd still falls inside the range.
            cmd.Parameters.Add("@datStart", SqlDbType.DateTime).Value = pdatStart.Date
            ' Example: pdatStart 1 October 08:30 gives datEnd 1 January 08:30, and the query then
            ' reads from 1 October 00:00 up to but not including 1 January 00:00.
            cmd.Parameters.Add("@datEnd", SqlDbType.DateTime).Value = datEnd.Date
            ' The adapter gets no command at construction. It is tied to the parameterised query
            ' only when SelectCommand is assigned inside the Try.
            Dim da As New SqlDataAdapter


            ' The connection is open only around Fill. All further work runs on the in-memory
            ' DataSet.
            Try
                ' Opening before Fill means Fill finds the connection open and leaves it open, so
                ' the Finally block is what closes it. A failure to open skips Fill, but the
                ' Finally block still runs before the exception reaches the outer Catch.
                sqlConnection1.Open()
                ' Fill throws if the adapter has no SelectCommand, so this assignment has to come
                ' before the Fill call.
                da.SelectCommand = cmd
                ' Fill runs the SELECT with both parameters and copies every returned row into a
                ' new table in dsPZR. The table's columns are named after the selected columns,
                ' which is why the loop below can read Nummer, Name1, StdPrjIndex and Datum by
                ' those names.
                da.Fill(dsPZR)
            Finally
                ' The Finally block runs whether Fill succeeded or threw. The connection, command
                ' and adapter are released before any exception moves on to the outer Catch.
                sqlConnection1.Close()
                ' Disposing the adapter and the command does not affect dsPZR; the filled rows
                ' stay readable after all three objects are released.
                da.Dispose()
                cmd.Dispose()
                ' After Close and Dispose, this connection object cannot be opened again. Any
                ' further database work would need a new connection.
                sqlConnection1.Dispose()
            End Try
            ' From here on only dsPZR is read; no database object is used again in this method.
            sqlConnection1 = Nothing

            ' Fill with a single SELECT yields one table. An empty result leaves all cells at
            ' "None", and the holiday pass still runs.
            For Each dsRow As DataRow In dsPZR.Tables(0).Rows
                ' Nummer is read as a string so it can be compared with the Nummer of the rows
                ' built above.
                Dim strNummer As String = CStr(dsRow.Item("Nummer"))
                ' CStr throws on a DBNull value, so an employee master record with a NULL Name1
                ' makes the whole report come back empty through the outer Catch. Nummer cannot be
                ' NULL at this point, because the INNER JOIN condition is never true for NULL.
                Dim strName1 As String = CStr(dsRow.Item("Name1"))
                ' CInt accepts any numeric column type. It rounds a fractional value to the
                ' nearest whole number, sending halves to the even neighbour, and it throws when
                ' the value lies outside the Integer range.
                Dim intStdPrjIndex As Integer = CInt(dsRow.Item("StdPrjIndex"))

                '### Hole den eindeutigen "KurzBezeichnung" aus der Liste der Projekt-Standards
                Dim objPzrStandard As DataObjects.DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(objStandard As DataObjects.DataObjectProjektStandard) objStandard.StdPrjIndex = intStdPrjIndex)
                ' A StdPrjIndex with no matching entry in ProjektListStandard is skipped. The cell
                ' then stays at "None", or keeps a code written by another row for the same day.
                ' Find returns the first standard with that Index, so the short code shown depends
                ' on Index being unique in the list.
                If IsNothing(objPzrStandard) Then
                    ' Skipping here, before the date is read, means a row with an unknown standard
                    ' changes no cell and does no further work.
                    Continue For
                End If
                ' This text is what the cell receives. A standard whose KurzBezeichnung is Nothing
                ' writes Nothing into the cell, replacing "None" or an earlier code.
                Dim strIndexBezeichnung As String = objPzrStandard.KurzBezeichnung

                ' The Object value is converted to Date implicitly. Any time part is kept but has
                ' no effect, because only the month and the day are taken from it below.
                Dim datPZR As Date = dsRow.Item("Datum")
                ' Rows are matched to the report by Nummer, and only rows created above exist. So
                ' planning for inactive employees, or for numbers missing from MitarbeiterAll, is
                ' dropped here. If two active entries share a Nummer, Find returns the first, so
                ' only that row receives codes, while the holiday pass marks both.
                Dim objData As DataObjects.DataObjectMitarbeiterübersichtQuartal = lstMitarbeiterübersichtQuartal.Find(Function(objItem As DataObjects.DataObjectMitarbeiterübersichtQuartal) objItem.Nummer = strNummer)
                ' Matching is an exact, case-sensitive string comparison. A Nummer stored with
                ' different padding or spacing in the two sources finds no entry and is skipped.
                If IsNothing(objData) Then
                    Continue For
                End If


                '******************************************
                'strNummer und datPZR sind bekannt und eindeutig
                'ermittle die Position im Datenrecord: objData
                Dim iMonat As Integer = 0
                ' The block is the calendar month taken modulo three. January, April, July and
                ' October go to M1, the middle month of each quarter to M2, and the last month to
                ' M3. Any three consecutive months land in three different blocks, but the blocks
                ' are in date order only when pdatStart is a quarter start. Example: a start of 1
                ' April puts April in M1, May in M2 and June in M3. A start of 1 February puts
                ' February in M2, March in M3 and April in M1. A mid-month start such as 15
                ' January puts both January 15–31 and April 1–14 into M1.
                Select Case Microsoft.VisualBasic.DatePart(DateInterval.Month, datPZR, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                    ' DatePart with DateInterval.Month returns 1 to 12. The week arguments only
                    ' matter for week intervals and do not change the month or day result.
                    Case 1, 4, 7, 10
                        iMonat = 1
                    Case 2, 5, 8, 11
                        iMonat = 2
                    ' Case Else takes months 3, 6, 9 and 12, the only values left after the two
                    ' lists above.
                    Case Else
                        iMonat = 3
                End Select
                ' The day of month, 1 to 31, picks the Tag column inside the month block.
                Dim iTag As Integer = Microsoft.VisualBasic.DatePart(DateInterval.Day, datPZR, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)


                '*********** erster Monat
                Select Case True
                    ' Exactly one case matches a valid date, and the first match wins. When
                    ' several rows fall on the same employee and day, each one overwrites the
                    ' cell, so the last row read stays. ORDER BY sorts only by Name1 and Datum,
                    ' which leaves the order among rows with equal values open. Day numbers a
                    ' month doesn't have (29–31 in February, 31 in 30-day months) never occur, so
                    ' those cells keep "None".
                    Case iMonat = 1 And iTag = 1
                        ' Each Case joins its two tests with And, which does not short-circuit.
                        ' With two plain integer comparisons that makes no difference to the
                        ' result.
                        objData.M1_Tag01 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 2
                        objData.M1_Tag02 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 3
                        objData.M1_Tag03 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 4
                        objData.M1_Tag04 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 5
                        objData.M1_Tag05 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 6
                        objData.M1_Tag06 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 7
                        objData.M1_Tag07 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 8
                        objData.M1_Tag08 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 9
                        objData.M1_Tag09 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 10
                        objData.M1_Tag10 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 11
                        objData.M1_Tag11 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 12
                        objData.M1_Tag12 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 13
                        objData.M1_Tag13 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 14
                        objData.M1_Tag14 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 15
                        objData.M1_Tag15 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 16
                        objData.M1_Tag16 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 17
                        objData.M1_Tag17 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 18
                        objData.M1_Tag18 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 19
                        objData.M1_Tag19 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 20
                        objData.M1_Tag20 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 21
                        objData.M1_Tag21 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 22
                        objData.M1_Tag22 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 23
                        objData.M1_Tag23 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 24
                        objData.M1_Tag24 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 25
                        objData.M1_Tag25 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 26
                        objData.M1_Tag26 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 27
                        objData.M1_Tag27 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 28
                        objData.M1_Tag28 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 29
                        objData.M1_Tag29 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 30
                        objData.M1_Tag30 = strIndexBezeichnung
                    Case iMonat = 1 And iTag = 31
                        ' M1_Tag31 can be written only for a 31-day first month. Example: in a
                        ' range from 1 January, 1 July or 1 October, day 31 lands here. In a range
                        ' from 1 April, no April date has day 31, so this cell keeps "None".
                        objData.M1_Tag31 = strIndexBezeichnung

                    '*********** zweiter Monat
                    Case iMonat = 2 And iTag = 1
                        ' The second month block begins here. For a quarter start it holds
                        ' February, May, August or November.
                        objData.M2_Tag01 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 2
                        objData.M2_Tag02 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 3
                        objData.M2_Tag03 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 4
                        objData.M2_Tag04 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 5
                        objData.M2_Tag05 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 6
                        objData.M2_Tag06 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 7
                        objData.M2_Tag07 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 8
                        objData.M2_Tag08 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 9
                        objData.M2_Tag09 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 10
                        objData.M2_Tag10 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 11
                        objData.M2_Tag11 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 12
                        objData.M2_Tag12 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 13
                        objData.M2_Tag13 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 14
                        objData.M2_Tag14 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 15
                        objData.M2_Tag15 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 16
                        objData.M2_Tag16 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 17
                        objData.M2_Tag17 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 18
                        objData.M2_Tag18 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 19
                        objData.M2_Tag19 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 20
                        objData.M2_Tag20 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 21
                        objData.M2_Tag21 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 22
                        objData.M2_Tag22 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 23
                        objData.M2_Tag23 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 24
                        objData.M2_Tag24 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 25
                        objData.M2_Tag25 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 26
                        objData.M2_Tag26 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 27
                        objData.M2_Tag27 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 28
                        objData.M2_Tag28 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 29
                        ' In February, M2_Tag29 is reached only in leap years: the 29th maps to
                        ' month 2, so block M2 and day 29. In other years that cell keeps "None".
                        ' May, August and November always have a day 29.
                        objData.M2_Tag29 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 30
                        objData.M2_Tag30 = strIndexBezeichnung
                    Case iMonat = 2 And iTag = 31
                        ' Of the middle months, only May and August have a day 31. So M2_Tag31
                        ' stays "None" in a range starting 1 January or 1 October.
                        objData.M2_Tag31 = strIndexBezeichnung

                    '*********** dritter Monat
                    Case iMonat = 3 And iTag = 1
                        ' The third month block starts here: March, June, September or December
                        ' for a quarter start.
                        objData.M3_Tag01 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 2
                        objData.M3_Tag02 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 3
                        objData.M3_Tag03 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 4
                        objData.M3_Tag04 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 5
                        objData.M3_Tag05 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 6
                        objData.M3_Tag06 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 7
                        objData.M3_Tag07 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 8
                        objData.M3_Tag08 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 9
                        objData.M3_Tag09 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 10
                        objData.M3_Tag10 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 11
                        objData.M3_Tag11 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 12
                        objData.M3_Tag12 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 13
                        objData.M3_Tag13 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 14
                        objData.M3_Tag14 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 15
                        objData.M3_Tag15 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 16
                        objData.M3_Tag16 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 17
                        objData.M3_Tag17 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 18
                        objData.M3_Tag18 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 19
                        objData.M3_Tag19 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 20
                        objData.M3_Tag20 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 21
                        objData.M3_Tag21 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 22
                        objData.M3_Tag22 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 23
                        objData.M3_Tag23 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 24
                        objData.M3_Tag24 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 25
                        objData.M3_Tag25 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 26
                        objData.M3_Tag26 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 27
                        objData.M3_Tag27 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 28
                        objData.M3_Tag28 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 29
                        objData.M3_Tag29 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 30
                        objData.M3_Tag30 = strIndexBezeichnung
                    Case iMonat = 3 And iTag = 31
                        ' March and December reach M3_Tag31; for June and September this cell
                        ' stays "None".
                        objData.M3_Tag31 = strIndexBezeichnung

                End Select
            Next

            '********************************************************************
            'Feiertage
            Dim datDay As Date = pdatStart
            ' This pass runs after the planning rows are written, so "FEIERTAG" replaces any
            ' project code already in a holiday cell. Swapping the two passes would let planned
            ' codes hide holidays. Each day from pdatStart up to but not including datEnd is
            ' checked once.
            While datDay < datEnd
                ' The holiday check gets a copy of the loop date. Whatever IsFeiertag does with
                ' its argument, the loop still advances from datDay.
                Dim datCheck As Date = datDay
                ' This variable is passed to IsFeiertag along with the date. The cells below
                ' receive the fixed text "FEIERTAG", not this name.
                Dim strFeierTagBezeichnung As String = String.Empty
                ' Only a True result leads to any change. On False, the Select below is skipped
                ' and only the day advances.
                If CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(datCheck, strFeierTagBezeichnung) Then
                    ' iMonat and iTag here are new locals of this block, separate from the ones
                    ' declared in the planning loop.
                    Dim iMonat As Integer = 0
                    ' This mapping has to stay identical to the one used for planning rows.
                    ' Otherwise a holiday would mark a different cell than the code it is meant to
                    ' replace.
                    Select Case Microsoft.VisualBasic.DatePart(DateInterval.Month, datDay, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
                        ' Example: if IsFeiertag returns True for 14 May, month 5 selects block M2
                        ' and day 14 selects M2_Tag14. A planning code already written to M2_Tag14
                        ' for any employee is then replaced.
                        Case 1, 4, 7, 10
                            iMonat = 1
                        Case 2, 5, 8, 11
                            iMonat = 2
                        Case Else
                            iMonat = 3
                    End Select
                    ' datDay still carries any time part of pdatStart. DatePart with
                    ' DateInterval.Day ignores it, so the day number is the same as at midnight.
                    Dim iTag As Integer = Microsoft.VisualBasic.DatePart(DateInterval.Day, datDay, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)


                    '*********** erster Monat
                    Select Case True
                        ' The Case layout and order match the planning Select exactly. A day
                        ' number that the month does not have never reaches a Case, so a holiday
                        ' cannot mark a slot for a non-existent day.
                        Case iMonat = 1 And iTag = 1
                            ' Every row in the list receives the mark, including employees with no
                            ' planning at all. The list holds only active employees.
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                ' With an empty list this inner loop does nothing, so holidays
                                ' leave no mark and raise no error.
                                objData.M1_Tag01 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 2
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag02 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 3
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag03 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 4
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag04 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 5
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag05 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 6
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag06 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 7
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag07 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 8
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag08 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 9
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag09 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 10
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag10 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 11
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag11 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 12
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag12 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 13
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag13 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 14
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag14 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 15
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag15 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 16
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag16 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 17
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag17 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 18
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag18 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 19
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag19 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 20
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag20 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 21
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag21 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 22
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag22 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 23
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag23 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 24
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag24 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 25
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag25 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 26
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag26 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 27
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag27 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 28
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag28 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 29
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag29 = "FEIERTAG"
                            Next
                        ' Every first month (January, April, July, October) has at least 30 days.
                        ' So only M1_Tag31 can lack a date, and only when the first month is
                        ' April.
                        Case iMonat = 1 And iTag = 30
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag30 = "FEIERTAG"
                            Next
                        Case iMonat = 1 And iTag = 31
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M1_Tag31 = "FEIERTAG"
                            Next

                        '*********** zweiter Monat
                        Case iMonat = 2 And iTag = 1
                            ' Holidays in the middle month of the quarter are written from here
                            ' on. For a range starting 1 January, that month is February.
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag01 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 2
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag02 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 3
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag03 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 4
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag04 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 5
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag05 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 6
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag06 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 7
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag07 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 8
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag08 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 9
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag09 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 10
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag10 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 11
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag11 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 12
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag12 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 13
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag13 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 14
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag14 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 15
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag15 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 16
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag16 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 17
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag17 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 18
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag18 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 19
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag19 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 20
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag20 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 21
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag21 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 22
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag22 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 23
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag23 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 24
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag24 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 25
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag25 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 26
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag26 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 27
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag27 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 28
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag28 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 29
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag29 = "FEIERTAG"
                            Next
                        ' February never reaches M2_Tag30 or M2_Tag31. In a range starting 1
                        ' January, both cells therefore keep "None", because neither pass writes
                        ' them.
                        Case iMonat = 2 And iTag = 30
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag30 = "FEIERTAG"
                            Next
                        Case iMonat = 2 And iTag = 31
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M2_Tag31 = "FEIERTAG"
                            Next


                        '*********** dritter Monat
                        Case iMonat = 3 And iTag = 1
                            ' Third-month holidays start here. Each Case still loops over the
                            ' whole list, so each holiday costs one pass over all entries.
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag01 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 2
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag02 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 3
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag03 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 4
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag04 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 5
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag05 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 6
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag06 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 7
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag07 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 8
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag08 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 9
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag09 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 10
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag10 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 11
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag11 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 12
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag12 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 13
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag13 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 14
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag14 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 15
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag15 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 16
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag16 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 17
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag17 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 18
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag18 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 19
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag19 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 20
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag20 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 21
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag21 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 22
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag22 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 23
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag23 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 24
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag24 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 25
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag25 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 26
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag26 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 27
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag27 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 28
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag28 = "FEIERTAG"
                            Next
                        ' March, June, September and December all have at least 30 days. In the
                        ' third block, only M3_Tag31 can stay unmarked for lack of a date.
                        Case iMonat = 3 And iTag = 29
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag29 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 30
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag30 = "FEIERTAG"
                            Next
                        Case iMonat = 3 And iTag = 31
                            For Each objData As DataObjects.DataObjectMitarbeiterübersichtQuartal In lstMitarbeiterübersichtQuartal
                                objData.M3_Tag31 = "FEIERTAG"
                            Next
                    End Select
                End If
                ' datEnd keeps any time part of pdatStart, so stepping one calendar day runs the
                ' loop once per day of the range. Example: a start of 1 April runs 91 times (30 +
                ' 31 + 30 days).
                datDay = Microsoft.VisualBasic.DateAdd(DateInterval.Day, 1, datDay)
            End While

            ' Rows come back in MitarbeiterAll order, not in the Name1 order of the query.
            Return lstMitarbeiterübersichtQuartal
        Catch ex As Exception
            ' Any failure ends here with an empty list and the exception discarded. That covers
            ' opening the connection, running the query, converting a field and checking a
            ' holiday. Callers see the same result as when there are no active employees.
            Return New List(Of DataObjects.DataObjectMitarbeiterübersichtQuartal)
        End Try
    End Function

End Class
End Namespace
