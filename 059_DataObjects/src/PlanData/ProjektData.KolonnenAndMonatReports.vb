' Builds two report lists from the planning database: a weekly crew overview and a monthly
' per-employee overview. The weekly report loads active employees, keeps those employed during the
' week, and tags each with a crew from AppSettings.Kolonnen. It then files each plan row of the
' week into that employee's weekday project lists, looking up the project start through
' GetDataProjekteStart. Finally it sorts the rows and folds together employees whose crew and
' weekday values match. The monthly report joins plan rows with employee master data and writes
' one short code per calendar day. Each call opens its own SqlConnection, and the Catch blocks
' return an empty list rather than rethrowing.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.ScheduleView
Imports DataObjects
Imports DocumentManagement
Imports Telerik.Windows.Data
Imports Telerik.Windows.Controls.GridView


Imports System.Xml.Serialization


Namespace PlanData
    Partial Public Class ProjektData

#Region "Reports"

#Region "Kolonnenübersicht"
        ''' <summary>
        ''' pbolDataExist is only ever set to False, when the week has no plan rows; in every other
        ''' case the caller's value is left as it was.
        ''' </summary>
        Public Shared Function GetDataReportKolonnenübersichtWoche(pdatStart As Date, ByRef pbolDataExist As Boolean) As List(Of DataObjects.DataObjectKolonnenübersichtWoche)

            Dim objResult As New List(Of DataObjects.DataObjectKolonnenübersichtWoche)
            Dim olecon As SqlClient.SqlConnection
            Dim oleadpt As SqlClient.SqlDataAdapter
            Dim olecmd As SqlClient.SqlCommand
            Dim objDataset As DataSet

            ' -------------------------------------------------------------------
            ' get data
            ' -------------------------------------------------------------------
            Try
                ' One connection serves both queries of this method and is closed in the Finally
                ' block.
                olecon = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)   '   new DB connection
                ' A single adapter is reused; its SelectCommand is swapped before each Fill.
                oleadpt = New SqlClient.SqlDataAdapter                           '   new data adpater
                olecon.Open()

                '   get all Mitarbeiter
                '   -------------------
                olecmd = New SqlClient.SqlCommand("SELECT * FROM SMitarb_Stammdaten WHERE Aktiv = 'TRUE' ORDER BY Name1", olecon)
                objDataset = New DataSet                                         '   new Dataset
                oleadpt.SelectCommand = olecmd
                oleadpt.Fill(objDataset)                                         '   load data
                ' Counts accepted employees from 1 upward and becomes their Index. MoveToIndex
                ' later points at these values, so 0 can safely mean "not merged".
                Dim intRows As Integer = 0
                For Each row As DataRow In objDataset.Tables(0).Rows
                    ' An employee starts as included. Only an exit date before pdatStart, or an
                    ' entry date more than 7 days after pdatStart, excludes them. The entry date
                    ' is checked only when the exit date is null. Example: an entry date exactly 7
                    ' days after pdatStart is kept, while 8 days after is dropped.
                    Dim bolIstZugewiesen As Boolean = True
                    ' A null Nummer becomes an empty string, which is then compared against crew
                    ' member numbers.
                    Dim strNummer As String = String.Empty
                    If Not IsDBNull(row.Item("Nummer")) Then
                        strNummer = CStr(row.Item("Nummer"))
                    End If
                    '   Gültigkeitsprüfung 
                    Dim dat As Date
                    If Not IsDBNull(row.Item("DatumAustritt")) Then
                        dat = CDate(row.Item("DatumAustritt"))
                        If dat < pdatStart Then
                            bolIstZugewiesen = False
                        End If
                    ElseIf Not IsDBNull(row.Item("DatumEintritt")) Then
                        dat = CDate(row.Item("DatumEintritt"))
                        If dat > DateAdd(DateInterval.Day, 7, pdatStart) Then
                            bolIstZugewiesen = False
                        End If
                    End If

                    ' if quali validate
                    If bolIstZugewiesen Then
                        intRows += 1
                        ' The label stays as is when no crew lists this number. When several crews
                        ' do, the first one in AppSettings.Kolonnen wins because of Exit For.
                        Dim strKolonne As String = "ohne Kolonnenzuordnung"
                        For Each kolonne In AppSettings.Kolonnen
                            Dim ListeMitarbeiter As List(Of DataObjects.DataObjectMitarbeiter) = kolonne.Mitarbeiter
                            If Not IsNothing(ListeMitarbeiter.Find(Function(fc) fc.Nummer = strNummer)) Then
                                strKolonne = kolonne.Bezeichnung
                                Exit For
                            End If
                        Next
                        ' Each accepted employee gets one row with MoveToIndex 0, meaning it has
                        ' not yet been folded into another row.
                        objResult.Add(New DataObjects.DataObjectKolonnenübersichtWoche With {.Index = intRows, .MoveToIndex = 0, .IndexKolonne = 0, .Kolonne = strKolonne, .Mitarbeiter = CStr(row.Item("Name1")), .Nummer = CStr(row.Item("Nummer"))})
                    End If
                Next

                '   load alle projekte für Kolonne in Prj und Rep Datatable
                '   -----------------------------------------------------
                Dim strSelect As String = "SELECT * FROM Plan_Projektdaten WHERE Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & DateAdd(DateInterval.Day, 6, pdatStart).ToString("dd.MM.yyyy") & "' AND Typ = 0"
                ' The range is pdatStart through pdatStart plus 6 days inclusive, so seven days,
                ' restricted to Typ 0. Dates are sent as dd.MM.yyyy text inside the SQL string.
                olecmd = New SqlClient.SqlCommand(strSelect, olecon)
                objDataset = New DataSet                                         '   new Dataset
                oleadpt.SelectCommand = olecmd
                ' When the week has no plan rows, the already loaded employee rows are discarded
                ' and an empty list is returned.
                If oleadpt.Fill(objDataset) = 0 Then
                    pbolDataExist = False
                    Return New List(Of DataObjects.DataObjectKolonnenübersichtWoche)
                End If

                For Each row As DataRow In objDataset.Tables(0).Rows
                    Dim strNummer As String = Common.VB.Classes.DataAccess.CStr(row.Item("Nummer"))
                    Dim strProjektNr As String = Common.VB.Classes.DataAccess.CStr(row.Item("PrjNr"))
                    ' A null Datum falls back to a fixed date, so the row still gets a weekday
                    ' below.
                    Dim dat As Date = If(Common.VB.Classes.DataAccess.CDate(row.Item("Datum")), New Date(2000, 1, 1))
                    Dim bolReparatur As Boolean = Common.VB.Classes.DataAccess.CBool(row.Item("Reparatur"))
                    Dim Projekt As String = String.Empty
                    Dim datStart As Nullable(Of Date) = Nothing

                    '   ohne
                    '   ----
                    If strProjektNr = "99999999" Then
                        ' PrjNr "99999999" marks a standard project. Its name comes from
                        ' ProjektListStandard by StdPrjIndex, or is empty when the index is not
                        ' found. No start date is looked up in this branch.
                        Dim stdPrjIndex = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = Common.VB.Classes.DataAccess.CInt(row.Item("StdPrjIndex")))
                        Projekt = If(IsNothing(stdPrjIndex), "", stdPrjIndex.Bezeichnung)

                    Else
                        ' For a regular project, the display text is the project's Suchbegriff, or
                        ' empty when the number is not in ProjektList.
                        Dim prjTemp As DataObjects.DataObjectProjekt = AppSettings.ProjektList.Find(Function(fc) fc.PrjNr = strProjektNr)
                        Projekt = If(IsNothing(prjTemp), "", prjTemp.Suchbegriff)
                        Dim strPrjNr As String
                        ' The prefix R or P is added to the project number before the start
                        ' lookup. For example, a repair on project 12345678 is queried as
                        ' "R12345678". Only the DatumZeit of the first returned row is used.
                        If bolReparatur Then
                            strPrjNr = "R" & strProjektNr
                        Else
                            strPrjNr = "P" & strProjektNr
                        End If
                        Dim objData As DataSet = GetDataProjekteStart(dat, strPrjNr)
                        If objData.Tables(0).Rows.Count > 0 Then
                            datStart = Common.VB.Classes.DataAccess.CDate(objData.Tables(0).Rows(0).Item("DatumZeit"))
                        End If
                    End If

                    ' Plan rows for employees who were filtered out above, or who are inactive,
                    ' find no result row and are skipped.
                    Dim itmResult As DataObjects.DataObjectKolonnenübersichtWoche = objResult.Find(Function(fc) fc.Nummer = strNummer)
                    If Not IsNothing(itmResult) Then
                        Dim ProjektItem As New DataObjects.DataObjectProjekt With {.PrjNr = strProjektNr, .Reparatur = bolReparatur, .Suchbegriff = Projekt, .PrjStart = datStart}
                        ' Weekday with its default Sunday start returns 1 for Sunday up to 7 for
                        ' Saturday, which matches the FirstDayOfWeek values used in the cases.
                        ' Sunday rows therefore reach Case Else and are not listed.
                        Dim Weekday = Microsoft.VisualBasic.Weekday(dat)
                        Select Case Weekday
                            Case FirstDayOfWeek.Monday
                                itmResult.MontagProjekte.Add(ProjektItem)
                            Case FirstDayOfWeek.Tuesday
                                itmResult.DienstagProjekte.Add(ProjektItem)
                            Case FirstDayOfWeek.Wednesday
                                itmResult.MittwochProjekte.Add(ProjektItem)
                            Case FirstDayOfWeek.Thursday
                                itmResult.DonnerstagProjekte.Add(ProjektItem)
                            Case FirstDayOfWeek.Friday
                                itmResult.FreitagProjekte.Add(ProjektItem)
                            Case FirstDayOfWeek.Saturday
                                itmResult.SamstagProjekte.Add(ProjektItem)
                            Case Else
                                ' do nothing
                        End Select
                    End If

                Next
                ' Sorting by Kolonne and then by the Montag through Samstag values places rows
                ' with identical values next to each other. The merge loop below depends on this,
                ' because it only compares neighbours.
                objResult = objResult.OrderBy(Function(fc) fc.Kolonne).ThenBy(Function(fc) fc.Montag).ThenBy(Function(fc) fc.Dienstag).ThenBy(Function(fc) fc.Mittwoch).ThenBy(Function(fc) fc.Donnerstag).ThenBy(Function(fc) fc.Freitag).ThenBy(Function(fc) fc.Samstag).ToList

                ' Indexes of rows to drop are collected first and removed only after the names
                ' have been merged, since both later loops still search objResult.
                Dim lstIndexDelete As New List(Of Integer)
                ' Each row is compared with its predecessor using the crew and six weekday values
                ' joined with ";". For three equal rows A, B, C, row B gets MoveToIndex = A.Index.
                ' Row C sees that B already has a MoveToIndex and copies it, so every duplicate
                ' points at the first row of its run.
                For i = 1 To objResult.Count - 1
                    Dim strITEM_i As String = objResult(i - 1).Mitarbeiter
                    Dim strITEM_i_1 As String = objResult(i).Mitarbeiter
                    Dim strString1 = objResult(i - 1).Kolonne & ";" & objResult(i - 1).Montag & ";" & objResult(i - 1).Dienstag & ";" & objResult(i - 1).Mittwoch & ";" & objResult(i - 1).Donnerstag & ";" & objResult(i - 1).Freitag & ";" & objResult(i - 1).Samstag
                    Dim strString2 = objResult(i).Kolonne & ";" & objResult(i).Montag & ";" & objResult(i).Dienstag & ";" & objResult(i).Mittwoch & ";" & objResult(i).Donnerstag & ";" & objResult(i).Freitag & ";" & objResult(i).Samstag
                    If strString1 = strString2 Then
                        If objResult(i - 1).MoveToIndex = 0 Then
                            objResult(i).MoveToIndex = objResult(i - 1).Index
                        Else
                            objResult(i).MoveToIndex = objResult(i - 1).MoveToIndex
                        End If

                        lstIndexDelete.Add(objResult(i).Index)
                    End If
                Next

                '   Mitarbeiter hinzufügen, wenn MoveToIndex > 0
                '   --------------------------------------------
                For Each ITEM In objResult
                    ' Each folded row appends its employee name on a new line to the target row,
                    ' in sorted order. In the A, B, C example, A ends up showing A, B and C on
                    ' separate lines.
                    If ITEM.MoveToIndex > 0 Then
                        Dim strAdd As String = ITEM.Mitarbeiter
                        Dim intIndex As Integer = ITEM.MoveToIndex
                        Dim itmFind As DataObjects.DataObjectKolonnenübersichtWoche = objResult.Find(Function(fc) fc.Index = intIndex)
                        If Not IsNothing(itmFind) Then
                            itmFind.Mitarbeiter &= vbNewLine & strAdd
                        End If
                    End If
                Next


                ' Only after the names are merged are the folded rows removed, looked up by their
                ' Index.
                For Each int As Integer In lstIndexDelete
                    Dim itmFind As DataObjects.DataObjectKolonnenübersichtWoche = objResult.Find(Function(fc) fc.Index = int)
                    If Not IsNothing(itmFind) Then
                        objResult.Remove(itmFind)
                    End If
                Next

                Return objResult

            Catch ex As Exception
                Return New List(Of DataObjects.DataObjectKolonnenübersichtWoche)
            Finally
                ' The connection is closed only if it reached the Open state.
                If olecon.State = ConnectionState.Open Then
                    olecon.Close()
                    olecon = Nothing
                End If
            End Try
        End Function

#End Region

#Region "Mitarbeiterübersicht"
        ''' <summary>
        ''' The report covers the day-of-month grid Tag01 to Tag31 for plan rows from pdatStart up
        ''' to, but excluding, the same day one month later.
        ''' </summary>
        Public Shared Function GetDataReportMitarbeiterübersichtMonat(pdatStart As Date) As List(Of DataObjects.DataObjectMitarbeiterübersichtMonat)
            ' datEnd is an exclusive upper bound; the SQL uses "<" against it.
            Dim datEnd As Date = DateAdd(DateInterval.Month, 1, pdatStart)
            ' Only plan rows whose Typ equals PositionTyp.Mitarbeiter are selected.
            Dim intTyp As Integer = Settings.PositionTyp.Mitarbeiter
            ' Days without any plan row keep this placeholder text.
            Dim strNone As String = "None"
            Dim lstResult As New List(Of DataObjects.DataObjectMitarbeiterübersichtMonat)
            ' The inner join leaves out plan rows that have no matching employee master record.
            ' Ordering by Name1 fixes the order of the result list.
            Dim strSelect As String = "" &
                "SELECT Plan_Projektdaten.PrjNr, Plan_Projektdaten.Datum, Plan_Projektdaten.Nummer, SMitarb_Stammdaten.Name1, Plan_Projektdaten.StdPrjIndex " &
                "FROM Plan_Projektdaten INNER JOIN SMitarb_Stammdaten ON Plan_Projektdaten.Nummer = SMitarb_Stammdaten.Nummer " &
                "WHERE (Plan_Projektdaten.Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Plan_Projektdaten.Datum < '" & datEnd.ToString("dd.MM.yyyy") & "') AND (Plan_Projektdaten.Typ = " & intTyp.ToString & ") " &
                "ORDER BY SMitarb_Stammdaten.Name1, Plan_Projektdaten.Datum"

            Dim objData As New DataSet
            Try
                Dim olecon As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim olecmd As New SqlCommand(strSelect, olecon)
                Dim oleadp As New SqlDataAdapter()
                olecon.Open()
                oleadp.SelectCommand = olecmd
                ' The connection is closed right after Fill, so the loop below works only on the
                ' in-memory DataSet.
                oleadp.Fill(objData)
                olecon.Close()
                olecon = Nothing

                For Each row As DataRow In objData.Tables(0).Rows
                    Dim strNummer As String = CStr(row.Item("Nummer"))
                    Dim sName1 As String = CStr(row.Item("Name1"))
                    ' The first row for an employee number creates their entry with all 31 days
                    ' set to the placeholder. Later rows for the same number reuse that entry.
                    If IsNothing(lstResult.Find(Function(fc) fc.Nummer = strNummer)) Then
                        lstResult.Add(New DataObjects.DataObjectMitarbeiterübersichtMonat With {.Nummer = strNummer, .Name = sName1, .Tag01 = strNone, .Tag02 = strNone, .Tag03 = strNone, .Tag04 = strNone, .Tag05 = strNone, .Tag06 = strNone, .Tag07 = strNone, .Tag08 = strNone, .Tag09 = strNone, .Tag10 = strNone, .Tag11 = strNone, .Tag12 = strNone, .Tag13 = strNone, .Tag14 = strNone, .Tag15 = strNone, .Tag16 = strNone, .Tag17 = strNone, .Tag18 = strNone, .Tag19 = strNone, .Tag20 = strNone, .Tag21 = strNone, .Tag22 = strNone, .Tag23 = strNone, .Tag24 = strNone, .Tag25 = strNone, .Tag26 = strNone, .Tag27 = strNone, .Tag28 = strNone, .Tag29 = strNone, .Tag30 = strNone, .Tag31 = strNone})
                    End If
                    Dim itmMit As DataObjects.DataObjectMitarbeiterübersichtMonat = lstResult.Find(Function(fc) fc.Nummer = strNummer)

                    Dim strT As String = String.Empty
                    ' The day code is chosen as follows: a standard project uses its
                    ' KurzBezeichnung, or stays empty if StdPrjIndex is unknown; a null
                    ' StdPrjIndex gives "?"; any other project number gives "P".
                    If row.Item("PrjNr") = "99999999" Then
                        If Not IsDBNull(row.Item("StdPrjIndex")) Then
                            Dim stdPrjIndex = AppSettings.ProjektListStandard.Find(Function(fc) fc.StdPrjIndex = CInt(row.Item("StdPrjIndex")))
                            If Not IsNothing(stdPrjIndex) Then
                                strT = stdPrjIndex.KurzBezeichnung
                            End If
                        Else
                            strT = "?"
                        End If
                    Else
                        strT = "P"
                    End If
                    ' The calendar day of Datum selects the matching TagNN property. A later row
                    ' for the same employee and day overwrites the earlier code.
                    Select Case DatePart(DateInterval.Day, CDate(row.Item("Datum")))
                        Case 1
                            itmMit.Tag01 = strT
                        Case 2
                            itmMit.Tag02 = strT
                        Case 3
                            itmMit.Tag03 = strT
                        Case 4
                            itmMit.Tag04 = strT
                        Case 5
                            itmMit.Tag05 = strT
                        Case 6
                            itmMit.Tag06 = strT
                        Case 7
                            itmMit.Tag07 = strT
                        Case 8
                            itmMit.Tag08 = strT
                        Case 9
                            itmMit.Tag09 = strT
                        Case 10
                            itmMit.Tag10 = strT
                        Case 11
                            itmMit.Tag11 = strT
                        Case 12
                            itmMit.Tag12 = strT
                        Case 13
                            itmMit.Tag13 = strT
                        Case 14
                            itmMit.Tag14 = strT
                        Case 15
                            itmMit.Tag15 = strT
                        Case 16
                            itmMit.Tag16 = strT
                        Case 17
                            itmMit.Tag17 = strT
                        Case 18
                            itmMit.Tag18 = strT
                        Case 19
                            itmMit.Tag19 = strT
                        Case 20
                            itmMit.Tag20 = strT
                        Case 21
                            itmMit.Tag21 = strT
                        Case 22
                            itmMit.Tag22 = strT
                        Case 23
                            itmMit.Tag23 = strT
                        Case 24
                            itmMit.Tag24 = strT
                        Case 25
                            itmMit.Tag25 = strT
                        Case 26
                            itmMit.Tag26 = strT
                        Case 27
                            itmMit.Tag27 = strT
                        Case 28
                            itmMit.Tag28 = strT
                        Case 29
                            itmMit.Tag29 = strT
                        Case 30
                            itmMit.Tag30 = strT
                        Case 31
                            itmMit.Tag31 = strT
                    End Select

                Next


                ' Entries appear in order of first occurrence, which follows the query's ordering
                ' by Name1.
                Return lstResult

            Catch ex As Exception
                ' Any exception during the query or the loop yields an empty report instead of a
                ' partial one.
                Return New List(Of DataObjects.DataObjectMitarbeiterübersichtMonat)
            End Try
        End Function

#End Region

#End Region
    End Class
End Namespace
