' Writes planning, payroll-hour and master data back to SQL Server tables through shared methods.
' Each method opens its own SqlConnection from AppSettings.ConnectionString_SQLClient, runs its
' statements on it one after another without a transaction, and closes it. The main path copies
' the hours per Lohnart of every employee position of a loaded project into Nachka_Lohnwerte rows
' of up to ten LohnartRecNr/Stunden pairs, and SetDataStdProjektLohnwerteKomprimieren merges
' several such rows per employee for PrjNr '99999999' into one. Errors are shown through
' CdMsgBox.ShowErr and not rethrown. Dates are written as dd.MM.yyyy text, and decimals have
' commas replaced by dots.
Imports System.Data.SqlClient
Imports System.Windows

Imports Common.VB.Dialogs

Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports DataObjects

Namespace PlanData
Partial Public Class ProjektData

#Region "Update Data"

    ''' <summary>
    ''' Rebuilds the Nachka_Lohnwerte rows for one project, Reparatur flag and day from the
    ''' in-memory project found in AppSettings.Projekte. It first deletes the non-imported rows of
    ''' every employee position, then inserts one new row per employee position that has non-zero
    ''' hours. If no project matches both PrjNr and Reparatur, nothing is deleted or inserted and
    ''' only the connection is closed.
    ''' </summary>
    Public Shared Sub SetDataProjektLohnwerte(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pdatStichtag As Date)

        Dim lngNewRecNr As Long
        Dim strSQL As String
        Dim myDaSet As DataSet
        Dim myConn As SqlClient.SqlConnection
        Dim myCmd As SqlClient.SqlCommand
        Dim myProjekt As DataObjectProjekt

        Try
            lngNewRecNr = GetNewRecordNrLohnwerte()
            ' The existing rows are loaded before the deletes below, so myDaSet still holds the
            ' ZeitKommt/ZeitGeht values of rows that are deleted and written again. The Reparatur
            ' column is compared with the Boolean's ToString text, "True" or "False".
            strSQL = "SELECT * FROM Nachka_Lohnwerte WHERE Datum = '" & pdatStichtag.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "'"
            myDaSet = New DataSet()
            myConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myCmd = New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr.ToString)
            Dim myDa As New SqlClient.SqlDataAdapter
            ' This single open connection is reused by every delete and insert command below.
            myConn.Open()
            myDa.SelectCommand = myCmd
            myDa.Fill(myDaSet)

            myProjekt = AppSettings.Projekte.Find(Function(x) x.PrjNr = pstrPrjNr AndAlso x.Reparatur = pbolReparatur)

            If Not IsNothing(myProjekt) Then

                'Check ob es bereits Werte gibt die der Zeiterfassung "gehören"
                Dim strSQLdelete As String
                Dim lngMitarbeRecNr As Integer
                ' All deletes run in this separate pass before any insert. As a result, an
                ' employee who appears in two positions does not lose the row inserted for the
                ' first position when the second position is processed.
                For Each mitarb As DataObjectProjektPosition In myProjekt.ItemsSource
                    If mitarb.Typ = ResourceTyp.Mitarbeiter Then
                        Dim mitarbeFound As DataObjectMitarbeiter
                        ' A position whose Nummer has no match in AppSettings.MitarbeiterAll is
                        ' skipped here and again in the insert pass, so its existing rows stay
                        ' untouched.
                        mitarbeFound = AppSettings.MitarbeiterAll.Find(Function(x) x.Nummer = mitarb.Nummer)
                        If Not IsNothing(mitarbeFound) Then
                            lngMitarbeRecNr = mitarbeFound.RecordNr
                            ' Only rows not marked ImpoZeitApp are removed; rows imported by the
                            ' time recording stay. This delete is limited to the given Reparatur
                            ' value, like the select above.
                            strSQLdelete = "DELETE FROM Nachka_Lohnwerte WHERE (Datum = '" & pdatStichtag.ToString("dd.MM.yyyy") & "') AND (PrjNr = @PrjNr) AND (ImpoZeitApp IS NULL or ImpoZeitApp = 'FALSE') AND (MitarbeiterRecNr = " & lngMitarbeRecNr.ToString & ") AND (Reparatur = '" & pbolReparatur.ToString & "')"
                            myCmd = New SqlClient.SqlCommand(strSQLdelete, myConn)
                            myCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr.ToString)
                            myCmd.ExecuteNonQuery()
                        End If
                    End If
                Next

                For Each itemMitarb As DataObjectProjektPosition In myProjekt.ItemsSource
                    If itemMitarb.Typ = ResourceTyp.Mitarbeiter Then
                        Dim strMa As String = itemMitarb.Stunden
                        Dim strMa_S As String = itemMitarb.Name
                        Dim mitarbeiter As DataObjectMitarbeiter
                        mitarbeiter = AppSettings.MitarbeiterAll.Find(Function(x) x.Nummer = itemMitarb.Nummer)
                        If Not IsNothing(mitarbeiter) Then
                            ' intLoop counts only the Lohnarten with non-zero Stunden. These fill
                            ' slots 1 to 10 in list order, and an eleventh or later one falls into
                            ' Case Else and is dropped. Example: hours 0, 2.5, 0, 4 give slot 1 =
                            ' 2.5 and slot 2 = 4, each with its RecordNr, while slots 3 to 10 stay
                            ' 0/0.
                            Dim intLoop As Integer = 0
                            Dim stdLA_1 As Single = 0
                            Dim stdLA_2 As Single = 0
                            Dim stdLA_3 As Single = 0
                            Dim stdLA_4 As Single = 0
                            Dim stdLA_5 As Single = 0
                            Dim stdLA_6 As Single = 0
                            Dim stdLA_7 As Single = 0
                            Dim stdLA_8 As Single = 0
                            Dim stdLA_9 As Single = 0
                            Dim stdLA_10 As Single = 0
                            Dim lngRecNr_LA_1 As Integer = 0
                            Dim lngRecNr_LA_2 As Integer = 0
                            Dim lngRecNr_LA_3 As Integer = 0
                            Dim lngRecNr_LA_4 As Integer = 0
                            Dim lngRecNr_LA_5 As Integer = 0
                            Dim lngRecNr_LA_6 As Integer = 0
                            Dim lngRecNr_LA_7 As Integer = 0
                            Dim lngRecNr_LA_8 As Integer = 0
                            Dim lngRecNr_LA_9 As Integer = 0
                            Dim lngRecNr_LA_10 As Integer = 0
                            Dim bolImpoZeitApp As Boolean = False
                            For Each lart As DataObjectLohnart In itemMitarb.StdLohnart
                                ' Once any Lohnart has ImpoZeitApp set, the loop stops with
                                ' bolImpoZeitApp True. The employee then gets no new row, even if
                                ' earlier slots were already filled. This matches the delete
                                ' above, which kept the rows marked ImpoZeitApp.
                                bolImpoZeitApp = lart.ImpoZeitApp
                                If bolImpoZeitApp Then
                                    Exit For
                                ElseIf lart.Stunden <> 0 Then
                                    intLoop += 1
                                    Select Case intLoop
                                        Case 1
                                            stdLA_1 = lart.Stunden
                                            lngRecNr_LA_1 = lart.RecordNr
                                        Case 2
                                            stdLA_2 = lart.Stunden
                                            lngRecNr_LA_2 = lart.RecordNr
                                        Case 3
                                            stdLA_3 = lart.Stunden
                                            lngRecNr_LA_3 = lart.RecordNr
                                        Case 4
                                            stdLA_4 = lart.Stunden
                                            lngRecNr_LA_4 = lart.RecordNr
                                        Case 5
                                            stdLA_5 = lart.Stunden
                                            lngRecNr_LA_5 = lart.RecordNr
                                        Case 6
                                            stdLA_6 = lart.Stunden
                                            lngRecNr_LA_6 = lart.RecordNr
                                        Case 7
                                            stdLA_7 = lart.Stunden
                                            lngRecNr_LA_7 = lart.RecordNr
                                        Case 8
                                            stdLA_8 = lart.Stunden
                                            lngRecNr_LA_8 = lart.RecordNr
                                        Case 9
                                            stdLA_9 = lart.Stunden
                                            lngRecNr_LA_9 = lart.RecordNr
                                        Case 10
                                            stdLA_10 = lart.Stunden
                                            lngRecNr_LA_10 = lart.RecordNr
                                        Case Else
                                    End Select
                                End If
                            Next

                            ' A row is inserted only when at least one Lohnart had non-zero hours
                            ' and no ImpoZeitApp Lohnart was met. A position with only zero hours
                            ' therefore ends with no row, because its old row was already deleted.
                            If intLoop > 0 And Not bolImpoZeitApp Then
                                lngNewRecNr = lngNewRecNr + 1

                                Dim myRows1() As System.Data.DataRow
                                ' The filter runs on the DataSet loaded before the deletes. The
                                ' quote is doubled because this is a DataTable expression, not
                                ' SQL. When several rows match, only the first one's times are
                                ' used.
                                myRows1 = myDaSet.Tables(0).Select("PrjNr = '" & pstrPrjNr.Replace("'", "''") & "' AND MitarbeiterRecNr = " & mitarbeiter.RecordNr.ToString)

                                'COMMENT: Zeiten übernehmen aus Zeiterfassung ZeitAnwesend
                                Dim strTimeKommt As String = String.Empty
                                Dim strTimeGeht As String = String.Empty

                                If myRows1.Length > 0 Then
                                    If Not IsDBNull(myRows1(0).Item("ZeitKommt")) Then
                                        ' The column value is assigned to a String by implicit
                                        ' late-bound conversion. A DBNull leaves the string empty,
                                        ' and the empty string is mapped back to NULL at the
                                        ' insert.
                                        strTimeKommt = myRows1(0).Item("ZeitKommt")
                                    End If
                                    If Not IsDBNull(myRows1(0).Item("ZeitGeht")) Then
                                        strTimeGeht = myRows1(0).Item("ZeitGeht")
                                    End If
                                End If

                                ' Each Stunden value is a Single formatted with the current
                                ' culture, and Replace turns a decimal comma into a dot for the
                                ' SQL literal. Example: 2.5 formatted as "2,5" is written as 2.5.
                                ' Unused slots are written as 0, 0, and Reparatur as 'True' or
                                ' 'False'.
                                strSQL = "INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2, LohnartRecNr_3, Stunden_3, LohnartRecNr_4, Stunden_4, LohnartRecNr_5, Stunden_5, LohnartRecNr_6, Stunden_6, LohnartRecNr_7, Stunden_7, LohnartRecNr_8, Stunden_8, LohnartRecNr_9, Stunden_9, LohnartRecNr_10, Stunden_10, Reparatur, ZeitKommt, ZeitGeht) VALUES ('" & pdatStichtag.ToString("dd.MM.yyyy") & "', @PrjNr, " & mitarbeiter.RecordNr.ToString & ", " & lngRecNr_LA_1.ToString & ", " & Replace(stdLA_1.ToString, ",", ".") & ", " & lngRecNr_LA_2.ToString & ", " & Replace(stdLA_2.ToString, ",", ".") & ", " & lngRecNr_LA_3.ToString & ", " & Replace(stdLA_3.ToString, ",", ".") & ", " & lngRecNr_LA_4.ToString & ", " & Replace(stdLA_4.ToString, ",", ".") & ", " & lngRecNr_LA_5.ToString & ", " & Replace(stdLA_5.ToString, ",", ".") & ", " & lngRecNr_LA_6.ToString & ", " & Replace(stdLA_6.ToString, ",", ".") & ", " & lngRecNr_LA_7.ToString & ", " & Replace(stdLA_7.ToString, ",", ".") & ", " & lngRecNr_LA_8.ToString & ", " & Replace(stdLA_8.ToString, ",", ".") & ", " & lngRecNr_LA_9.ToString & ", " & Replace(stdLA_9.ToString, ",", ".") & ", " & lngRecNr_LA_10.ToString & ", " & Replace(stdLA_10.ToString, ",", ".") & ", '" & pbolReparatur.ToString & "', @ZeitKommt, @ZeitGeht)"
                                myCmd = New SqlClient.SqlCommand(strSQL, myConn)
                                myCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
                                ' IIf evaluates both branches, but only the chosen value is
                                ' passed. An empty time string becomes DBNull.Value, so the column
                                ' is stored as SQL NULL.
                                myCmd.Parameters.AddWithValue("@ZeitKommt", IIf(strTimeKommt = String.Empty, DBNull.Value, strTimeKommt))
                                myCmd.Parameters.AddWithValue("@ZeitGeht", IIf(strTimeGeht = String.Empty, DBNull.Value, strTimeGeht))
                                myCmd.ExecuteNonQuery()

                            End If
                        End If
                    End If
                Next
            End If

            myConn.Close()
            myConn = Nothing

        Catch ex As Exception
            If Not IsNothing(myConn) Then myConn.Close()
            ' Every statement that ran before the failure stays committed, because no transaction
            ' wraps the deletes and inserts.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Writes the selected Lohnart number of each standard project into its
    ''' Plan_BZP_ProjekteStandard row, matched by StdPrjIndex, with one UPDATE per list item. A
    ''' negative LohnartSelectedIndex means no selection and writes an empty LA_Nummer. A Nummer
    ''' that is Nothing is also written as an empty string.
    ''' </summary>
    Public Shared Sub SetDataStandardProjekteLohnarten(ByVal pStandardProjekte As List(Of DataObjectProjektStandard))

        Try
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()

            For Each itemStdProjekt As DataObjectProjektStandard In pStandardProjekte

                Dim strSQL As String = "UPDATE Plan_BZP_ProjekteStandard SET LA_Nummer = @LA_Nummer"
                Dim strLA As String = String.Empty
                If itemStdProjekt.LohnartSelectedIndex >= 0 Then
                    strLA = itemStdProjekt.Lohnarten.Item(itemStdProjekt.LohnartSelectedIndex).Nummer
                End If
                strSQL = strSQL & " WHERE StdPrjIndex = " & itemStdProjekt.StdPrjIndex.ToString
                Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
                myCmd.Parameters.AddWithValue("@LA_Nummer", If(strLA, String.Empty))
                myCmd.ExecuteNonQuery()

            Next

            myConn.Close()
            myConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
    ''' <summary>
    ''' Merges all Nachka_Lohnwerte rows of the given day with PrjNr '99999999' into one row per
    ''' MitarbeiterRecNr. It returns False when the day has no such rows or when an exception
    ''' occurs, and True after every employee has been deleted and rewritten.
    ''' </summary>
    Public Shared Function SetDataStdProjektLohnwerteKomprimieren(ByVal pdatStichtag As Date) As Boolean

        Dim bolReturn As Boolean
        Dim myConnNachKalk As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            Dim lstNachKalkDuplicates As New List(Of DataObjectNachKalkDuplicates)
            Dim strSQL As String
            ' Rows come ordered by employee and RecordNr. The distinct-employee list built below
            ' therefore follows ascending MitarbeiterRecNr.
            strSQL = "SELECT * FROM Nachka_Lohnwerte WHERE Datum = '" & pdatStichtag.ToString("dd.MM.yyyy") & "' AND PrjNr = '99999999' ORDER BY MitarbeiterRecNr, RecordNr"
            Dim myDaSet As New DataSet
            Dim myCmdNachKalk As New SqlClient.SqlCommand(strSQL, myConnNachKalk)
            Dim myDaNachKalk As New SqlClient.SqlDataAdapter
            myConnNachKalk.Open()
            myDaNachKalk.SelectCommand = myCmdNachKalk
            myDaNachKalk.Fill(myDaSet)
            If myDaSet.Tables(0).Rows.Count = 0 Then
                bolReturn = False
                ' Exit Try skips the rest of the block but still runs Finally, which closes the
                ' connection, and the function returns False.
                Exit Try
            End If

            'Update Nachkalkulation (Lohnwerte)

            Dim lngMitarbeiter As Long

            Dim lstDuplicateMitarb As New List(Of Long)
            ' Collects each MitarbeiterRecNr once, in first-seen order, so each employee is
            ' deleted and rewritten exactly once.
            For Each myRow1 As System.Data.DataRow In myDaSet.Tables(0).Rows
                lngMitarbeiter = myRow1.Item("MitarbeiterRecNr")
                If lstDuplicateMitarb.IndexOf(lngMitarbeiter) < 0 Then
                    lstDuplicateMitarb.Add(lngMitarbeiter)
                End If
            Next

            Dim strSQL_Delete As String
            Dim strSQL_Insert As String
            Dim myRows1 As System.Data.DataRow()
            For Each itemDuplicateMitarb As Long In lstDuplicateMitarb
                myRows1 = myDaSet.Tables(0).Select("MitarbeiterRecNr = " & itemDuplicateMitarb.ToString)
                lstNachKalkDuplicates = New List(Of DataObjectNachKalkDuplicates)
                For Each rowMitarb As System.Data.DataRow In myRows1
                    For i As Integer = 1 To 10
                        ' A slot counts only if its LohnartRecNr is above 0 and its Stunden value,
                        ' converted late-bound to Boolean, is True. A value of 0 converts to
                        ' False, so zero-hour slots are ignored.
                        If rowMitarb.Item("LohnartRecNr_" & i.ToString) > 0 AndAlso rowMitarb.Item("Stunden_" & i.ToString) Then
                            Dim itemLohnArt As DataObjectNachKalkDuplicates = lstNachKalkDuplicates.Find(Function(x) x.LohnartRecNr = rowMitarb.Item("LohnartRecNr_" & i.ToString))
                            If IsNothing(itemLohnArt) Then
                                ' The first occurrence of a Lohnart creates the entry and records
                                ' the RecordNr of the row it came from. Later rows with the same
                                ' LohnartRecNr are handled in the Else branch.
                                lstNachKalkDuplicates.Add(New DataObjectNachKalkDuplicates With {.LohnartRecNr = rowMitarb.Item("LohnartRecNr_" & i.ToString),
                                                                                .Stunden = rowMitarb.Item("Stunden_" & i.ToString),
                                                                                .RecordNr = rowMitarb.Item("RecordNr")})
                            Else
                                'Update Stunden:
                                If rowMitarb.Item("RecordNr") > itemLohnArt.RecordNr Then
                                    ' Hours are replaced, not summed. Example: rows with RecordNr
                                    ' 10 (Lohnart 5, 3 h) and RecordNr 12 (Lohnart 5, 4 h) leave
                                    ' one entry for Lohnart 5 with 4 h. The stored RecordNr stays
                                    ' 10, so every later row compares against the first row's
                                    ' number.
                                    itemLohnArt.Stunden = rowMitarb.Item("Stunden_" & i.ToString)
                                End If
                            End If

                        End If
                    Next
                Next

                ' All of the employee's rows for this day and project are removed, with no
                ' ImpoZeitApp filter. The single merged row inserted next then replaces them.
                strSQL_Delete = "DELETE FROM Nachka_Lohnwerte WHERE PrjNr = '99999999' AND Datum = '" & pdatStichtag.ToString("dd.MM.yyyy") & "' AND MitarbeiterRecNr = " & itemDuplicateMitarb.ToString
                myCmdNachKalk = New SqlClient.SqlCommand(strSQL_Delete, myConnNachKalk)
                myCmdNachKalk.ExecuteNonQuery()

                strSQL_Insert = "INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2, LohnartRecNr_3, Stunden_3, LohnartRecNr_4, Stunden_4, LohnartRecNr_5, Stunden_5, LohnartRecNr_6, Stunden_6, LohnartRecNr_7, Stunden_7, LohnartRecNr_8, Stunden_8, LohnartRecNr_9, Stunden_9, LohnartRecNr_10, Stunden_10, Reparatur) VALUES ("
                strSQL_Insert = strSQL_Insert & "'" & pdatStichtag.ToString("dd.MM.yyyy") & "', '99999999', " & itemDuplicateMitarb.ToString & ", "
                Dim intCount As Integer = 0
                For Each itemLA As DataObjectNachKalkDuplicates In lstNachKalkDuplicates
                    intCount = intCount + 1
                    ' Only the first ten distinct Lohnarten are written, and any further ones are
                    ' dropped. Trim cuts the trailing space, and the rebuild puts ", " back so the
                    ' final Reparatur literal can follow.
                    If intCount > 10 Then
                        strSQL_Insert = strSQL_Insert.Trim
                        If strSQL_Insert.EndsWith(",") Then
                            strSQL_Insert = strSQL_Insert.Substring(0, strSQL_Insert.Length - 1) & ", "
                        End If
                        Exit For
                    Else
                        strSQL_Insert = strSQL_Insert & itemLA.LohnartRecNr.ToString & ", " & Replace(itemLA.Stunden.ToString, ",", ".") & ", "
                    End If
                Next

                ' Pads the unused slots with 0, 0 so all ten column pairs get values. Example: 3
                ' Lohnarten leave intCount at 3, so slots 4 to 10 add seven "0, 0, " pairs. With
                ' 10 or more Lohnarten, intCount is 10 or 11 and nothing is padded.
                If intCount < 10 Then
                    For i As Integer = intCount + 1 To 10
                        strSQL_Insert = strSQL_Insert & "0, 0, "
                    Next
                End If
                ' The merged row always gets Reparatur 'FALSE'. ZeitKommt and ZeitGeht are not in
                ' the column list, so they are not carried over from the deleted rows.
                strSQL_Insert = strSQL_Insert & "'FALSE')"
                myCmdNachKalk = New SqlClient.SqlCommand(strSQL_Insert, myConnNachKalk)
                myCmdNachKalk.ExecuteNonQuery()

            Next
            bolReturn = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' Runs after success, after the early Exit Try and after a caught exception, so the
            ' connection is closed on every path.
            If Not IsNothing(myConnNachKalk) Then
                If myConnNachKalk.State = ConnectionState.Open Then
                    myConnNachKalk.Close()
                    myConnNachKalk = Nothing
                End If
            End If
        End Try

        Return bolReturn

    End Function

    ''' <summary>
    ''' Each entry has the form "Nummer;Wert" and is split at its first ';'. Wert is parsed with
    ''' Double.TryParse under the current culture, and an entry that does not parse is skipped
    ''' without notice. An entry with no ';' makes Substring throw, which ends the loop in the Catch
    ''' and leaves the remaining entries unprocessed.
    ''' </summary>
    Public Shared Sub SetDataUrlaubGenommen(ByVal pstrListUpdate As List(Of String))

        Try
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()

            For Each itemUrlaubUpdate As String In pstrListUpdate

                Dim strMAnummer As String = itemUrlaubUpdate.Substring(0, itemUrlaubUpdate.IndexOf(";"))
                Dim strUrlaub As String = itemUrlaubUpdate.Substring(itemUrlaubUpdate.IndexOf(";") + 1)
                Dim intUrlaub As Double = 0
                If Double.TryParse(strUrlaub, intUrlaub) Then

                    ' The value is rounded to two decimals and its comma turned into a dot.
                    ' Example: "A1;12,5" under a comma culture parses to 12.5, formats as "12,50"
                    ' and is written as 12.50 for Nummer A1.
                    Dim strSQL As String = "UPDATE SMitarb_Stammdaten SET UrlaubGenommen = " & Replace(intUrlaub.ToString("0.00"), ",", ".") & " WHERE Nummer = @Nummer"
                    Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
                    myCmd.Parameters.AddWithValue("@Nummer", strMAnummer)
                    myCmd.ExecuteNonQuery()

                End If

            Next

            myConn.Close()
            myConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Updates one Plan_Fahrzeuge_Maschinen row, matched by FM_Index, setting Bezeichnung, the
    ''' Anzeigen flag and the driver. When FahrerNummer is Nothing, the parameter gets DBNull.Value,
    ''' so the column becomes SQL NULL.
    ''' </summary>
    Public Shared Sub UpateFahrzeugMaschine(ByVal pFahrzeugMaschine As DataObjectFahrzeugMaschine)

        Try
            Dim strSQL As String
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()
            Dim strFahrer As String = String.Empty
            If IsNothing(pFahrzeugMaschine.FahrerNummer) Then
                strFahrer = "NULL"
            Else
                strFahrer = pFahrzeugMaschine.FahrerNummer
            End If
            strSQL = "UPDATE Plan_Fahrzeuge_Maschinen SET " &
                     "Bezeichnung = @Bezeichnung, " &
                     "Anzeigen = '" & IIf(pFahrzeugMaschine.Anzeigen = True, "true", "false") & "', " &
                     "FahrerNummer = @FahrerNummer " &
                     "WHERE FM_Index = " & pFahrzeugMaschine.FM_Index.ToString
            Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@Bezeichnung", If(pFahrzeugMaschine.Bezeichnung, String.Empty))
            myCmd.Parameters.AddWithValue("@FahrerNummer", IIf(IsNothing(pFahrzeugMaschine.FahrerNummer), DBNull.Value, strFahrer))
            myCmd.ExecuteNonQuery()
            myConn.Close()
            myConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Updates a Kolonne's names, then replaces its complete membership. All of its
    ''' Plan_Kolonne_Mitarbeiter rows are deleted, and one row is inserted for each employee whose
    ''' Checked flag is set. Unchecked employees are removed, and the re-inserted members get
    ''' Bau_Leiter and Techn_Leiter 'false', whatever they held before.
    ''' </summary>
    Public Shared Sub UpateKolonne(ByVal pKolonne As DataObjectKolonne)

        Try
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()
            Dim strSQL As String
            strSQL = "UPDATE Plan_Kolonne SET Bezeichnung = @Bezeichnung, Kurzbezeichnung = @Kurzbezeichnung WHERE KO_Index = " & pKolonne.KO_Index.ToString
            Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@Bezeichnung", If(pKolonne.Bezeichnung, String.Empty))
            myCmd.Parameters.AddWithValue("@Kurzbezeichnung", If(pKolonne.Kurzbezeichnung, String.Empty))
            myCmd.ExecuteNonQuery()

            'Set Mitarbeiter
            Dim strSQLmitarb As String = "DELETE FROM Plan_Kolonne_Mitarbeiter WHERE KO_Index = " & pKolonne.KO_Index.ToString
            Dim myCmdMitarb As New SqlClient.SqlCommand(strSQLmitarb, myConn)
            myCmdMitarb.ExecuteNonQuery()

            ' Without a transaction, a failure during these inserts leaves the Kolonne with only
            ' the members inserted so far, because the delete has already run.
            For Each mitarb As DataObjectMitarbeiter In pKolonne.Mitarbeiter
                If mitarb.Checked Then
                    Dim strSQLmitarb_insert As String = "INSERT INTO Plan_Kolonne_Mitarbeiter (KO_Index, Nummer, Bau_Leiter, Techn_Leiter) VALUES (" & pKolonne.KO_Index.ToString & ", @Nummer, 'false', 'false')"
                    Dim myCmdMitarbInsert As New SqlClient.SqlCommand(strSQLmitarb_insert, myConn)
                    myCmdMitarbInsert.Parameters.AddWithValue("@Nummer", If(mitarb.Nummer, String.Empty))
                    myCmdMitarbInsert.ExecuteNonQuery()
                End If
            Next

            myConn.Close()
            myConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Updates Nummer and Bezeichnung of the Nachka_Lohnarten row with this RecordNr, writing an
    ''' empty string for either value that is Nothing.
    ''' </summary>
    Public Shared Sub UpateLohnArt(ByVal pLohnArt As DataObjectLohnart)

        Try
            Dim strSQL As String
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()
            strSQL = "UPDATE Nachka_Lohnarten SET Nummer = @Nummer, Bezeichnung = @Bezeichnung WHERE RecordNr = " & pLohnArt.RecordNr.ToString
            Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@Nummer", If(pLohnArt.Nummer, String.Empty))
            myCmd.Parameters.AddWithValue("@Bezeichnung", If(pLohnArt.Bezeichnung, String.Empty))
            myCmd.ExecuteNonQuery()
            myConn.Close()
            myConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Sets one text column of the Plan_Zusatz_Info row for a day and project, creating that row
    ''' first if it is missing. Only the first non-Nothing argument, checked in the order Wetter,
    ''' Notizen, ZusatzInfoboard, is written, and the others are ignored in that call. An empty
    ''' string counts as given and clears that column to ''.
    ''' </summary>
    Public Shared Sub UpatePlanZusatzInfo(ByVal pdatDatum As Date, ByVal pstrPrjNr As String, Optional ByVal pstrWetter As String = Nothing, Optional pstrNotizen As String = Nothing, Optional pstrZusatzInfoboard As String = Nothing)

        Try
            If Not IsNothing(pstrWetter) Then
                ' Each given text first passes through PlanBZPData.RemoveSonderzeichen, and the
                ' result of that call is what gets stored.
                pstrWetter = PlanBZPData.RemoveSonderzeichen(pstrWetter)
            End If
            If Not IsNothing(pstrNotizen) Then
                pstrNotizen = PlanBZPData.RemoveSonderzeichen(pstrNotizen)
            End If
            If Not IsNothing(pstrZusatzInfoboard) Then
                pstrZusatzInfoboard = PlanBZPData.RemoveSonderzeichen(pstrZusatzInfoboard)
            End If

            Dim strSQL As String
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim daObject As New SqlClient.SqlDataAdapter
            myConn.Open()
            strSQL = "SELECT * FROM Plan_Zusatz_Info WHERE Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr"

            Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            daObject.SelectCommand = myCmd
            Dim dsTable As New DataSet
            daObject.Fill(dsTable)

            ' The row is inserted with all three texts NULL only when the select found none. The
            ' UPDATE below then always has a row to change.
            If dsTable.Tables(0).Rows.Count = 0 Then
                strSQL = "INSERT INTO Plan_Zusatz_Info (Datum, PrjNr, Wetter, Notizen, ZusatzInfoboard) VALUES ('" & pdatDatum.ToString("dd.MM.yyyy") & "', @PrjNr, NULL, NULL, NULL)"
                myCmd = New SqlClient.SqlCommand(strSQL, myConn)
                myCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                myCmd.ExecuteNonQuery()
            End If

            ' When all three texts are Nothing, no column follows SET. ExecuteNonQuery then
            ' throws, the Catch shows the error, and any row just inserted stays with NULL texts.
            strSQL = "UPDATE Plan_Zusatz_Info SET "

            Dim strWert As String = String.Empty
            If Not IsNothing(pstrWetter) Then
                strSQL = strSQL & "Wetter = @Wert"
                strWert = pstrWetter
            ElseIf Not IsNothing(pstrNotizen) Then
                strSQL = strSQL & "Notizen = @Wert"
                strWert = pstrNotizen
            ElseIf Not IsNothing(pstrZusatzInfoboard) Then
                strSQL = strSQL & "ZusatzInfoboard = @Wert"
                strWert = pstrZusatzInfoboard
            End If
            strSQL = strSQL & " WHERE Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr"

            myCmd = New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@Wert", strWert)
            myCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            myCmd.ExecuteNonQuery()
            myConn.Close()
            myConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the names and both validity flags of the Plan_BZP_ProjekteStandard row with this
    ''' StdPrjIndex. The two flags are written as the quoted text of their ToString, and a name that
    ''' is Nothing is written as an empty string.
    ''' </summary>
    Public Shared Sub UpateProjektStandard(ByVal pProjektStandard As DataObjectProjektStandard)

        Try
            Dim myConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConn.Open()
            Dim strSQL As String = "UPDATE Plan_BZP_ProjekteStandard SET Bezeichnung = @Bezeichnung, Kurzbezeichnung = @Kurzbezeichnung, GültigMitarbeiter = '" & pProjektStandard.GültigMitarbeiter.ToString & "', GültigFahrzeugGerät = '" & pProjektStandard.GültigFahrzeugGerät.ToString & "' WHERE StdPrjIndex = " & pProjektStandard.StdPrjIndex.ToString

            Dim myCmd As New SqlClient.SqlCommand(strSQL, myConn)
            myCmd.Parameters.AddWithValue("@Bezeichnung", If(pProjektStandard.Bezeichnung, String.Empty))
            myCmd.Parameters.AddWithValue("@Kurzbezeichnung", If(pProjektStandard.KurzBezeichnung, String.Empty))
            myCmd.ExecuteNonQuery()
            myConn.Close()
            myConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub
#End Region

End Class
End Namespace
