' Reads, repairs and deletes rows of the planning tables in the SQL Server database named by
' AppSettings.ConnectionString_SQLClient, all through shared methods that need no instance. Each
' method that touches the database opens its own connection, so no connection is shared between
' calls. Errors inside the Try blocks are caught and shown through CdMsgBox.ShowErr, except in
' CheckMitarbeiterbezüge, which returns an empty string instead. Callers therefore get a default
' value back rather than an exception. Several methods compare database values against lists
' already loaded in AppSettings (Mitarbeiter, Fahrzeuge, Maschinen, KolonnenMitarbeiter), so those
' lists must be filled before these methods are called.
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs
Imports System.Data.SqlClient


Namespace BZPData
Partial Public Class ProjektData

    ' Konstante für den PRovider einer Jet-Datenbank
    Public Const ConnectionstringJET As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Public Const MaxColorIndex As Integer = 10

#Region "Bauzeitenplan"

    ''' <summary>
    ''' Counts the rows of Plan_ProjektDaten whose Nummer equals the argument, so 0 means the number
    ''' appears nowhere; a Nothing argument is sent as an empty string. If the query fails, the
    ''' error is shown and the function falls through to the Integer default of 0, which callers
    ''' cannot tell apart from "no rows".
    ''' </summary>
    Public Shared Function GetResourcesMitarbeiterFromNummer(ByVal pstrNummer As String) As Integer

        Dim SQLConn As SqlClient.SqlConnection = Nothing
        Try
            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE Nummer = @Nummer"
            Dim dsProjekt As New DataSet
            SQLConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            sqlCmd.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim dataAdapter As New SqlClient.SqlDataAdapter

            SQLConn.Open()
            dataAdapter.SelectCommand = sqlCmd

            dataAdapter.Fill(dsProjekt)
            ' On success the connection is closed and the variable cleared, so the Finally block
            ' only disposes a connection that an exception left behind.
            SQLConn.Close()
            SQLConn = Nothing
            Return dsProjekt.Tables(0).Rows.Count

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConn IsNot Nothing Then SQLConn.Dispose()
        End Try

    End Function


    ''' <summary>
    ''' Collects the distinct positive FM_Index values of one plan's rows that have a Typ other than
    ''' 0 and a PlanerEdit that is still NULL. The order follows the rows as the server returns
    ''' them, because the query has no ORDER BY. After an error the result is Nothing, not an empty
    ''' list.
    ''' </summary>
    Public Shared Function GetResourcesFahrzeugeMaschinenFromBZPGUID(ByVal pstrBZPGUID As String) As List(Of Integer)

        Dim intTyp As Integer = 0
        Dim SQLConn As SqlClient.SqlConnection = Nothing
        Try
            ' intTyp is always 0 here, so the filter reads Typ <> 0; only the GUID is passed as a
            ' parameter.
            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE BZPGUID = @BZPGUID AND Typ <> " & intTyp.ToString & " AND PlanerEdit IS NULL"
            Dim dsProjekt As New DataSet
            SQLConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            sqlCmd.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, String.Empty))
            Dim dataAdapter As New SqlClient.SqlDataAdapter

            SQLConn.Open()
            dataAdapter.SelectCommand = sqlCmd

            dataAdapter.Fill(dsProjekt)
            SQLConn.Close()
            SQLConn = Nothing

            Dim arrFahrzeugMaschine As New List(Of Integer)
            For Each row As DataRow In dsProjekt.Tables(0).Rows
                ' Null and non-positive indexes are skipped, and the IndexOf test keeps each index
                ' once. For example, rows with 12, 12, 0 and 15 give {12, 15}.
                If Not IsDBNull(row("FM_Index")) AndAlso row("FM_Index") > 0 Then
                    Dim tmpFM_Index As Integer = CInt(row("FM_Index"))

                    If arrFahrzeugMaschine.IndexOf(tmpFM_Index) < 0 Then
                        arrFahrzeugMaschine.Add(tmpFM_Index)
                    End If
                End If
            Next

            Return arrFahrzeugMaschine

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConn IsNot Nothing Then SQLConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the Nummer of every Typ 0 row of one plan, ordered by Datum, with one entry per row
    ''' rather than per person: a worker planned on three days appears three times. Null or empty
    ''' numbers are left out, '9999' is not filtered, and after an error the result is Nothing.
    ''' </summary>
    Public Shared Function GetResourcesMitarbeiterFromBZPGUID(ByVal pstrBZPGUID As String) As List(Of String)

        Dim intTyp As Integer = 0
        Dim SQLConn As SqlClient.SqlConnection = Nothing
        Try

            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE BZPGUID = @BZPGUID AND Typ = " & intTyp.ToString & " ORDER BY Datum"
            Dim dsProjekt As New DataSet
            SQLConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            sqlCmd.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, String.Empty))
            Dim dataAdapter As New SqlClient.SqlDataAdapter


            SQLConn.Open()
            dataAdapter.SelectCommand = sqlCmd

            Dim rows As Integer = dataAdapter.Fill(dsProjekt)
            SQLConn.Close()
            SQLConn = Nothing

            Dim arrPlanMitarbeiter As New List(Of String)
            For Each row As DataRow In dsProjekt.Tables(0).Rows
                If Not IsDBNull(row("Nummer")) AndAlso Not String.IsNullOrEmpty(row("Nummer")) Then
                    arrPlanMitarbeiter.Add(row("Nummer"))
                End If
            Next

            Return arrPlanMitarbeiter

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConn IsNot Nothing Then SQLConn.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Writes numbers and BL/TL flags from a saved DataSet back into the plan. For each saved row,
    ''' one row with the same BZPGUID and date that still holds Nummer '9999' receives the saved
    ''' Nummer and flags. Each UPDATE runs on its own, with no transaction, so rows updated before
    ''' an exception stay changed while the function returns False.
    ''' </summary>
    Public Shared Function RestoreProjektdatenFromBZPGUID(ByVal pstrBZPGUID As String, ByVal pdsRestorePlanProjekdaten As DataSet) As Boolean
        Dim instance As SqlConnection = Nothing
        Try

            instance = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCmd As SqlCommand
            Dim sqlCmdText As String
            Dim rows As Integer = 0


            instance.Open()



            ' Only the first table of the DataSet is read, and it must have Nummer, Datum, BL and
            ' TL columns. A null Datum makes CDate throw, which ends the loop and returns False.
            For Each row As DataRow In pdsRestorePlanProjekdaten.Tables(0).Rows

                ' BL und TL initialisieren
                Dim bolBL As Boolean = False
                Dim bolTL As Boolean = False

                ' A null BL or TL counts as False.
                If Not IsDBNull(row("BL")) Then
                    bolBL = CBool(row("BL"))
                End If

                If Not IsDBNull(row("TL")) Then
                    bolTL = CBool(row("TL"))
                End If

                ' TOP (1) lets each saved row take at most one '9999' row on that day, so three
                ' saved rows for one date fill three such rows in turn. If none is left,
                ' ExecuteNonQuery affects 0 rows and the loop continues without error. The date
                ' goes in as dd.MM.yyyy text, so the match depends on the server reading that
                ' format.
                sqlCmdText = "UPDATE TOP (1) Plan_Projektdaten SET Nummer = @Nummer, " &
                    "BL = " & IIf(bolBL = True, "'TRUE'", "'FALSE'") & ", " &
                    "TL = " & IIf(bolTL = True, "'TRUE'", "'FALSE'") & " " &
                    "WHERE BZPGUID = @BZPGUID AND Datum = '" & CDate(row("Datum")).ToString("dd.MM.yyyy") & "' AND Nummer = '9999'"

                sqlCmd = New SqlCommand(sqlCmdText, instance)
                sqlCmd.Parameters.AddWithValue("@Nummer", row("Nummer").ToString())
                sqlCmd.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, String.Empty))
                Dim rowsAffected As Integer = sqlCmd.ExecuteNonQuery()

            Next

            instance.Close()
            instance = Nothing

            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        Finally
            If instance IsNot Nothing Then instance.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Fills the '9999' rows of a Bauphase's plan with the workers of its Kolonne, taken from
    ''' AppSettings.KolonnenMitarbeiter by KO_Index. A worker who already has a row with PrjNr
    ''' '99999999' on that date is not written again, and that slot keeps '9999'. Returns True when
    ''' the loop finishes and False after a shown error.
    ''' </summary>
    Public Shared Function RestoreKolonneMitarbeiterAfterChanged(ByVal pbpSelected As CommonPlanBZP.DataObjects.Bauphase) As Boolean
        Dim instance As SqlConnection = Nothing
        Try

            ' Kolonenmidt finden
            Dim ko_Index As Integer = pbpSelected.KO_Index
            Dim strBZPGUID As String = pbpSelected.BZPGUID

            instance = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            instance.Open()

            ' Kolonnenmitarbeiter aus der entsprechenden Kolonne abrufen
            Dim arrKolonnenMitarbeiter As List(Of DataObjects.KolonneMitarbeiter) = AppSettings.KolonnenMitarbeiter.FindAll(Function(f) f.ko_index = ko_Index)

            ' Loads all '9999' rows of the plan, sorted by date so that rows of the same day sit
            ' together for the position count below.
            Dim strSelect As String = "SELECT Nummer, Datum FROM Plan_Projektdaten WHERE (BZPGUID = @BZPGUID) AND (Nummer = '9999') ORDER BY Datum"
            Dim dsProjektdaten As New DataSet
            Dim sqlCmd As New SqlClient.SqlCommand(strSelect, instance)
            sqlCmd.Parameters.AddWithValue("@BZPGUID", If(strBZPGUID, String.Empty))
            Dim dataAdapter As New SqlClient.SqlDataAdapter(sqlCmd)

            dataAdapter.Fill(dsProjektdaten)

            ' Vorhandene Mitarbeiter ermitteln und austauschen mit Mitarbeiter aus der selektierten Kolonne oder 9999
            strSelect = "SELECT * FROM Plan_Projektdaten WHERE (Datum >= '" & pbpSelected.Beginn.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pbpSelected.Ende.ToString("dd.MM.yyyy") & "') AND (PrjNr = '99999999')"
            ' This set is not limited to the phase's BZPGUID: it holds every row dated from Beginn
            ' to Ende whose PrjNr is '99999999'. It is read once, before any update, so it does
            ' not reflect workers written during the loop.
            Dim dsProjektdaten_Found As New DataSet
            sqlCmd = New SqlClient.SqlCommand(strSelect, instance)
            dataAdapter = New SqlClient.SqlDataAdapter(sqlCmd)

            dataAdapter.Fill(dsProjektdaten_Found)

            If dsProjektdaten.Tables(0).Rows.Count > 0 Then

                Dim datRowDatum As Date = New Date(2000, 1, 1)
                Dim intIndex As Integer = -1

                For Each row As DataRow In dsProjektdaten.Tables(0).Rows

                    ' intIndex is a row's position within its date: the first row of a new date
                    ' gets 0, and each further row of that date gets 1, 2 and so on. datRowDatum
                    ' starts at 1 Jan 2000 before any row has been seen.
                    If CDate(row("Datum")) <> datRowDatum Then
                        datRowDatum = CDate(row("Datum"))
                        intIndex = 0
                    Else
                        intIndex += 1
                    End If

                    ' The nth '9999' row of a day gets the nth worker of the Kolonne. Example: a
                    ' day with two '9999' rows and workers A, B and C gives A to index 0 and B to
                    ' index 1, and C is not used. With only one worker, the second row is skipped
                    ' and keeps '9999'.
                    If intIndex <= arrKolonnenMitarbeiter.Count - 1 Then
                        Dim strVorhanden As String = arrKolonnenMitarbeiter(intIndex).Nummer
                        ' Searches the rows loaded before the loop for this worker on this date;
                        ' the filter compares Datum as dd.MM.yyyy text.
                        Dim foundRow As DataRow() = dsProjektdaten_Found.Tables(0).Select("Nummer = '" & strVorhanden & "' AND Datum = '" & datRowDatum.ToString("dd.MM.yyyy") & "'")
                        If foundRow.Length > 0 Then
                            ' Mitarbeiter ist schon vorhanden
                        Else
                            ' Restore Mitarbeiter
                            Dim strSQLUpdate As String = "UPDATE TOP (1) Plan_Projektdaten SET Nummer = @Nummer WHERE (BZPGUID = @BZPGUID) AND (Datum = '" & datRowDatum.ToString("dd.MM.yyyy") & "') AND (Nummer = '9999')"
                            Dim command As New SqlCommand(strSQLUpdate, instance)
                            command.Parameters.AddWithValue("@Nummer", If(strVorhanden, String.Empty))
                            command.Parameters.AddWithValue("@BZPGUID", If(strBZPGUID, String.Empty))
                            ' TOP (1) changes just one '9999' row of that day per pass, so
                            ' successive slots of the same date fill successive rows.
                            Dim i As Integer = command.ExecuteNonQuery()
                        End If
                    End If

                Next
            End If

            instance.Close()
            instance = Nothing

            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        Finally
            If instance IsNot Nothing Then instance.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Loads the Typ 0 rows of one plan as a DataSet, leaving out '9999' rows unless pbolVorplanung
    ''' is True. After an error the result is Nothing, so callers must check it before reading
    ''' Tables(0).
    ''' </summary>
    Public Shared Function GetProjektdatenFromBZPGUID(ByVal pstrBZPGUID As String, Optional ByVal pbolVorplanung As Boolean = False) As DataSet
        Dim intTyp As Integer = 0
        Dim SQLConn As SqlClient.SqlConnection = Nothing
        Try
            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE BZPGUID = @BZPGUID AND Typ = " & intTyp.ToString
            If Not pbolVorplanung Then
                strSQL &= " AND Nummer <> '9999'"
            End If
            ' Sortierung nach Datum, damit beim Runterrechnen immer die Anz. Tage richtig festgestellt werden kann
            strSQL &= " ORDER BY Datum"
            Dim dsProjekt As New DataSet
            SQLConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlCmd As New SqlClient.SqlCommand(strSQL, SQLConn)
            sqlCmd.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, String.Empty))
            Dim dataAdapter As New SqlClient.SqlDataAdapter

            SQLConn.Open()
            dataAdapter.SelectCommand = sqlCmd

            Dim rows As Integer = dataAdapter.Fill(dsProjekt)
            SQLConn.Close()
            SQLConn = Nothing

            Return dsProjekt

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConn IsNot Nothing Then SQLConn.Dispose()
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Sets Aktiviert and SelectAll on each project from its status in Projek_Vormaske, then
    ''' removes the activated ones. A project with no status row is removed, as is one whose status
    ''' contains 'Schlußrechnung gedruckt' or 'Rechnung gedruckt'. A project whose status row has a
    ''' null or empty Status keeps its previous Aktiviert value.
    ''' </summary>
    Public Shared Sub CheckProjekteSchlussRechnung(ByRef ProjekteToCheck As List(Of DataObjects.ProjektAuswahl))
        Dim SQLConn As SqlClient.SqlConnection = Nothing
        Try
            Dim dsProjektStatus As New DataSet
            SQLConn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            ' All status rows are loaded once and then searched in memory for each project,
            ' instead of running one query per project.
            Dim sqlCmd As New SqlClient.SqlCommand("SELECT PrjNr, Status FROM Projek_Vormaske", SQLConn)
            Dim dataAdapter As New SqlClient.SqlDataAdapter

            SQLConn.Open()
            dataAdapter.SelectCommand = sqlCmd

            Dim rows As Integer = dataAdapter.Fill(dsProjektStatus)
            SQLConn.Close()
            SQLConn = Nothing

            For Each projekt As DataObjects.ProjektAuswahl In ProjekteToCheck
                Dim strPrjNr As String = projekt.PrjNr
                ' Single quotes are doubled for the DataTable filter expression. Without
                ' wildcards, LIKE acts as an equality test, but * or % inside a PrjNr would act as
                ' wildcards. Only the first matching row is used.
                Dim PrjStat() As DataRow = dsProjektStatus.Tables(0).Select("PrjNr LIKE '" & Replace(strPrjNr, "'", "''") & "'")

                If PrjStat.Length = 0 Then
                    ' aktivieren, weil kein Velvelor-Projekt.
                    projekt.Aktiviert = True
                    projekt.SelectAll = "kein Velvelor-Projekt."
                Else
                    If Not IsDBNull(PrjStat(0)("Status")) AndAlso Not String.IsNullOrEmpty(PrjStat(0)("Status")) Then
                        Dim strStatus As String = CStr(PrjStat(0)("Status"))
                        If Not String.IsNullOrEmpty(strStatus) Then
                            ' Keeps only the text before the first '|', so 'A|B' becomes 'A'.
                            If strStatus.Contains("|") Then
                                strStatus = strStatus.Substring(0, strStatus.IndexOf("|"))
                            End If
                        End If
                        projekt.SelectAll = strStatus
                        ' Contains is case-sensitive, so the phrases must appear in exactly this
                        ' spelling.
                        If strStatus.Contains("Schlußrechnung gedruckt") Or strStatus.Contains("Rechnung gedruckt") Then
                            ' aktivieren, weil star Schlußrechnung vorhanden.
                            projekt.Aktiviert = True
                        Else
                            projekt.Aktiviert = False
                        End If
                    End If
                End If
            Next

            ' RemoveAll changes the list object itself, so the caller sees the shortened list.
            ProjekteToCheck.RemoveAll(Function(f) f.Aktiviert = True)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConn IsNot Nothing Then SQLConn.Dispose()
        End Try
    End Sub

    ' Prüft, ob eine Tabelle schon vorhanden ist
    Public Shared Function TableExists(ByVal tableNameAndSchema As String) As Boolean
        ' OBJECT_ID with type 'U' finds only user tables, and the name may include a schema, such
        ' as 'dbo.Plan_ProjektDaten'. The server returns the text 'true' or 'false', which
        ' Convert.ToBoolean turns into the result. After an error the function returns False.
        Try
            Using connection As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim sql As String = "IF OBJECT_ID(@TableName, 'U') IS NOT NULL SELECT 'true' ELSE SELECT 'false'"
                Dim command As New SqlClient.SqlCommand(sql, connection)
                command.CommandType = CommandType.Text
                command.Parameters.AddWithValue("@TableName", If(tableNameAndSchema, String.Empty))
                connection.Open()
                Dim _Result As Boolean = Convert.ToBoolean(command.ExecuteScalar())
                connection.Close()
                connection.Dispose()
                Return _Result
            End Using
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ' Prüft, ob die Mitarbeiter, die in Plan_Projektdaten angegeben sind, noch im Unternehmen beschäftigt sind.
    Public Shared Function CheckMitarbeiterbezüge(Optional ByVal pbolDelete As Boolean = False) As String
        ' Finds Nummer and FM_Index values in Plan_ProjektDaten that no longer match any entry in
        ' AppSettings.Mitarbeiter, Fahrzeuge or Maschinen. In check mode it returns one text line
        ' per bad value. With pbolDelete True it deletes every row holding such a value and
        ' reports how many bad values there were. Any exception in the Try ends in an empty
        ' string, the same as a check that found nothing.
        Dim arrPrjNr As New List(Of DataObjects.ProjektAuswahl)

        Dim sql As String = "SELECT Nummer FROM Plan_ProjektDaten GROUP BY Nummer"
        Dim dsPlan_Projektdaten As New DataSet
        Dim returnString As String = ""
        Dim delete_NumberList As New List(Of String)
        Dim delete_FM_Index As New List(Of Integer)

        ' Check Bezug zu Mitarbeitern
        Dim instance As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            Dim sqlCmd As New SqlCommand(sql, instance)
            Dim dataAdapter As New SqlDataAdapter

            instance.Open()
            dataAdapter.SelectCommand = sqlCmd

            dataAdapter.Fill(dsPlan_Projektdaten)


            ' Check Mitarbeiter
            For Each ro As DataRow In dsPlan_Projektdaten.Tables(0).Rows
                Dim strNummer As String = If(IsDBNull(ro("Nummer")), String.Empty, CStr(ro("Nummer")))

                ' Empty numbers and '9999' are never reported or deleted.
                If Not String.IsNullOrEmpty(strNummer) AndAlso strNummer <> "9999" Then
                    Dim bolFound = False
                    For Each ma In AppSettings.Mitarbeiter
                        If ma.Nummer = strNummer Then
                            bolFound = True
                            Exit For
                        End If
                    Next

                    If Not bolFound Then
                        If pbolDelete = True Then
                            delete_NumberList.Add(strNummer)
                        Else
                            returnString &= "ungültige Nummer: " & strNummer & vbCrLf
                        End If
                    End If
                End If
            Next

            sql = "SELECT FM_Index FROM Plan_ProjektDaten GROUP BY FM_Index"
            sqlCmd = New SqlCommand(sql, instance)
            dataAdapter.SelectCommand = sqlCmd
            ' Fill with no table name writes into the same default table as the first query. The
            ' FM_Index rows are therefore appended below the Nummer rows, and the table gains an
            ' FM_Index column. The earlier rows hold DBNull in that column and are skipped by the
            ' IsDBNull test.
            dataAdapter.Fill(dsPlan_Projektdaten)

            ' Check Fahrzeuge und Maschinen
            For Each ro As DataRow In dsPlan_Projektdaten.Tables(0).Rows
                If Not IsDBNull(ro("FM_Index")) Then
                    Dim intFM_Index As Integer = CInt(ro("FM_Index"))

                    ' Zero and negative indexes are not checked.
                    If intFM_Index > 0 Then
                        Dim bolFound = False

                        ' The ranges come from PlanBZPData.GetMinFMIndex and GetMaxFMIndex for
                        ' each ResourceTyp; an index that falls in neither range is neither
                        ' reported nor deleted.
                        Select Case intFM_Index
                            Case PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) To PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug)
                                For Each fahrzeug In AppSettings.Fahrzeuge
                                    If fahrzeug.FM_Index = intFM_Index Then
                                        bolFound = True
                                        Exit For
                                    End If
                                Next
                                If Not bolFound Then
                                    If pbolDelete = True Then
                                        delete_FM_Index.Add(intFM_Index)
                                    Else
                                        returnString &= "ungültiges Fahrzeug mit der ID: " & intFM_Index.ToString & vbCrLf
                                    End If
                                End If

                            Case PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) To PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine)
                                For Each maschine In AppSettings.Maschinen
                                    If maschine.FM_Index = intFM_Index Then
                                        bolFound = True
                                        Exit For
                                    End If
                                Next
                                If Not bolFound Then
                                    If pbolDelete = True Then
                                        delete_FM_Index.Add(intFM_Index)
                                    Else
                                        returnString &= "ungültiges Gerät mit der ID: " & intFM_Index.ToString & vbCrLf
                                    End If
                                End If

                        End Select
                    End If
                End If
            Next

            If pbolDelete = True Then
                ' Bezüge löschen

                Dim delSQL As String = ""

                If delete_NumberList.Count > 0 Then

                    ' Nummern löschen
                    delSQL = "DELETE FROM Plan_Projektdaten WHERE ("
                    ' Adds one condition per number, then cuts the last four characters, which are
                    ' the trailing ' OR '. Two numbers give '(Nummer = @Nummer0 OR Nummer =
                    ' @Nummer1)'.
                    For intParam As Integer = 0 To delete_NumberList.Count - 1
                        delSQL &= "Nummer = @Nummer" & intParam.ToString & " OR "
                    Next
                    delSQL = delSQL.Substring(0, delSQL.Length - 4) & ")"

                    Dim delCmd As New SqlCommand(delSQL, instance)
                    For intParam As Integer = 0 To delete_NumberList.Count - 1
                        delCmd.Parameters.AddWithValue("@Nummer" & intParam.ToString, delete_NumberList(intParam))
                    Next
                    delCmd.ExecuteNonQuery()

                End If

                If delete_FM_Index.Count > 0 Then

                    ' FM_Index löschen
                    delSQL = "DELETE FROM Plan_Projektdaten WHERE ("
                    For Each fmindex In delete_FM_Index
                        ' The Integer indexes are written straight into the text, with the same
                        ' trailing ' OR ' cut as above.
                        delSQL &= "FM_INdex = " & fmindex.ToString & " OR "
                    Next
                    delSQL = delSQL.Substring(0, delSQL.Length - 4) & ")"

                    Dim delCmd As New SqlCommand(delSQL, instance)
                    delCmd.ExecuteNonQuery()

                End If

                ' The count is of distinct bad values, not deleted rows: 2 numbers and 1 index
                ' give '3 ungültige Bezüge gelöscht.' however many rows were removed.
                Return CStr(delete_NumberList.Count + delete_FM_Index.Count).ToString & " ungültige Bezüge gelöscht."
            Else
                ' Nur checken
                Return returnString
            End If

        Catch ex As Exception
            Return ""
        Finally
            ' Close runs on both paths, including after an exception.
            instance.Close()
            instance = Nothing
        End Try

    End Function


    ''' <summary>
    ''' The #-delimited, month-first text is the date literal form of Jet/Access SQL.
    ''' </summary>
    Public Shared Function ConvertDateForSQL(ByVal pdatConvert As Date) As String
        Try
            ' Gives month/day/year with no leading zeros, so day 5 of month 3 becomes "#3/5/"
            ' followed by the year and "#". After an error it returns Nothing.
            Return "#" & DatePart(DateInterval.Month, pdatConvert).ToString & "/" & DatePart(DateInterval.Day, pdatConvert).ToString & "/" & DatePart(DateInterval.Year, pdatConvert).ToString & "#"

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Sets VorgängerBauphase and Verzug to 0 on every Plan_BZP_Bauphasen row of the given PrjNr.
    ''' No return type is declared, so the function returns Object and that value is always Nothing;
    ''' errors are only shown to the user.
    ''' </summary>
    Public Shared Function DeleteAbhängigkeiten(ByVal pstrPrjNr As String)
        Try
            Dim sqlString As String = "UPDATE Plan_BZP_Bauphasen SET VorgängerBauphase = 0, Verzug = 0 WHERE PrjNr = @PrjNr"
            Dim saveConnection As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim sqlcmd As New SqlClient.SqlCommand(sqlString, saveConnection)
            sqlcmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))

            saveConnection.Open()
            sqlcmd.ExecuteNonQuery()
            saveConnection.Close()
            saveConnection = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Deletes a project's rows from Plan_Projektdaten, Plan_BZP_Bauphasen and Nachka_Lohnwerte in
    ''' that order, each as a separate statement with no transaction. A failure partway through
    ''' leaves the earlier tables already cleared for that PrjNr. The return value is Nothing.
    ''' </summary>
    Public Shared Function DeleteTestSzenario(ByVal pstrPrjNr As String)
        Try

            Dim SQLConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLConn.Open()

            Dim sqlCmd As New SqlClient.SqlCommand("DELETE FROM Plan_Projektdaten WHERE PrjNr = @PrjNr", SQLConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            Dim i As Integer = sqlCmd.ExecuteNonQuery()

            sqlCmd = New SqlClient.SqlCommand("DELETE FROM Plan_BZP_Bauphasen WHERE PrjNr = @PrjNr", SQLConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            i = sqlCmd.ExecuteNonQuery()

            sqlCmd = New SqlClient.SqlCommand("DELETE FROM Nachka_Lohnwerte WHERE PrjNr = @PrjNr", SQLConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            i = sqlCmd.ExecuteNonQuery()


            SQLConn.Close()
            SQLConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Deletes every Plan_BZP_ProjekteVorDefiniert row whose Name equals the argument, sending a
    ''' Nothing name as an empty string. The return value is Nothing, and errors are only shown in
    ''' the message box.
    ''' </summary>
    Public Shared Function DeleteBaustein(ByVal pstrName As String)
        Try

            Dim SQLConn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLConn.Open()

            Dim sqlCmd As New SqlClient.SqlCommand("DELETE FROM Plan_BZP_ProjekteVorDefiniert WHERE Name = @Name", SQLConn)
            sqlCmd.Parameters.AddWithValue("@Name", If(pstrName, String.Empty))
            sqlCmd.ExecuteNonQuery()

            SQLConn.Close()
            SQLConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function


End Class
End Namespace
