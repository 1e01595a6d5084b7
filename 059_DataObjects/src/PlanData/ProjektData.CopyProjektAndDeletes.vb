' Copies one day's planning records for chosen projects to another day, and removes vehicles or
' machines, Kolonne entries and wage types along with their dependent rows. CopyProjekt first
' loads every source row into DataSets: Plan_Projektdaten always, and Nachka_Lohnwerte,
' Plan_ZUSATZ_INFO and Plan_ProjektStart only when their flags are set. It then optionally deletes
' matching target-day rows, reads the target day, and inserts copies, skipping resources that
' already have an entry there. Each method opens its own SqlConnection from
' AppSettings.ConnectionString_SQLClient and reports exceptions through CdMsgBox.ShowErr instead
' of rethrowing. Dates are written into the SQL text as "dd.MM.yyyy" literals, so the database
' must read that format.
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Windows

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Kopiert die Planungsdaten für bestimmte Projekte von einem Tag zum anderen
    ''' </summary>
    ''' <param name="PrjListCopy">Liste der zu kopierenden Projekte</param>
    Public Shared Function CopyProjekt(PrjListCopy As List(Of DataObjectProjektKopieren), pdatCopyFrom As Date, pdatCopyTo As Date, pbolZielLöschen As Boolean, pbolLohnwerteKopieren As Boolean, pbolNotizenKopieren As Boolean, pbolProjektBeginnKopieren As Boolean)
        Dim lngNewRecNr As Long = 0
        Dim strFilter As String = String.Empty
        Dim strTmpSQL As String
        Dim strSQL As String
        ' Caches one BZP GUID per PrjNr for this call, so every copied row of the same project
        ' gets the same GUID and BZPInterface is asked and updated only once per project.
        Dim lstBZPGuids As New List(Of DataObjectProjektBZPGUID)

        ' The connection is opened inside the Try, and the Finally closes it only if it is still
        ' open.
        Dim conn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            conn.Open()

            Dim WPDataSet As New DataSet()
            Dim NotizenDataSet As New DataSet
            Dim ProjektStartDataSet As New DataSet
            Dim ProjektDataSet_Copy As DataSet = New DataSet()
            Dim ProjektDataSet_Target As DataSet = New DataSet()

            ' Builds an OR group over the selected projects. Example: entries A, a standard entry
            ' with StdPrjIndex 2, then B give "(PrjNr = @PrjNr0 OR (PrjNr = '99999999' AND
            ' StdPrjIndex = 2) OR PrjNr = @PrjNr1 )".
            strTmpSQL = "SELECT * FROM Plan_Projektdaten WHERE Datum = '" & pdatCopyFrom.ToString("dd.MM.yyyy") & "' AND ("
            Dim cmd As SqlCommand = New SqlCommand(String.Empty, conn)
            For Each x As DataObjectProjektKopieren In PrjListCopy
                If x.StdPrj = True Then
                    strTmpSQL = strTmpSQL & "(PrjNr = '99999999' AND StdPrjIndex = " & x.StdPrjIndex.ToString & ") OR "
                Else
                    ' The parameter name is taken from Parameters.Count before the Add on the next
                    ' line, so the names in the text and in the collection both run @PrjNr0,
                    ' @PrjNr1, and so on. A Nothing PrjNr is bound as an empty string.
                    strTmpSQL = strTmpSQL & "PrjNr = @PrjNr" & cmd.Parameters.Count.ToString & " OR "
                    cmd.Parameters.AddWithValue("@PrjNr" & cmd.Parameters.Count.ToString, If(x.PrjNr, String.Empty))
                End If
            Next
            ' Cuts the trailing "OR " and closes the group. This assumes PrjListCopy has at least
            ' one entry; with none, the cut removes part of "AND (" instead.
            strTmpSQL = strTmpSQL.Substring(0, strTmpSQL.Length - 3) & ")"
            cmd.CommandText = strTmpSQL

            Dim da As SqlDataAdapter = New SqlDataAdapter(cmd)
            da.SelectCommand = cmd
            da.Fill(ProjektDataSet_Copy)

            ' Wage values are matched only by PrjNr. All standard entries share the single
            ' condition PrjNr = '99999999', which blnStdExists adds at most once.
            If pbolLohnwerteKopieren = True Then
                'Lohnwerte kopieren
                strTmpSQL = "SELECT * FROM Nachka_Lohnwerte WHERE Datum = '" & pdatCopyFrom.ToString("dd.MM.yyyy") & "' AND ("
                cmd = New SqlCommand(String.Empty, conn)
                Dim blnStdExists As Boolean = False
                For Each x As DataObjectProjektKopieren In PrjListCopy
                    If x.StdPrj = False Then
                        strTmpSQL = strTmpSQL & "PrjNr = @PrjNr" & cmd.Parameters.Count.ToString & " OR "
                        cmd.Parameters.AddWithValue("@PrjNr" & cmd.Parameters.Count.ToString, If(x.PrjNr, String.Empty))
                    Else
                        If blnStdExists = False Then
                            blnStdExists = True
                            strTmpSQL = strTmpSQL & "PrjNr = '99999999' OR "
                        End If
                    End If
                Next
                strTmpSQL = strTmpSQL.Substring(0, strTmpSQL.Length - 3) & ")"
                cmd.CommandText = strTmpSQL

                da = New SqlDataAdapter(cmd)
                da.SelectCommand = cmd
                da.Fill(WPDataSet)

                ' Starting record number, raised by one for each wage row inserted further down.
                lngNewRecNr = GetNewRecordNrLohnwerte()
            End If

            If pbolNotizenKopieren = True Then
                ' Notes are selected with the same scheme as the wage values: one parameter per
                ' normal project and one shared '99999999' condition for all standard entries.
                strTmpSQL = "SELECT * FROM  Plan_ZUSATZ_INFO WHERE Datum = '" & pdatCopyFrom.ToString("dd.MM.yyyy") & "' AND ("
                cmd = New SqlCommand(String.Empty, conn)
                Dim blnStdExists As Boolean = False
                For Each x As DataObjectProjektKopieren In PrjListCopy
                    If x.StdPrj = False Then
                        strTmpSQL = strTmpSQL & "PrjNr = @PrjNr" & cmd.Parameters.Count.ToString & " OR "
                        cmd.Parameters.AddWithValue("@PrjNr" & cmd.Parameters.Count.ToString, If(x.PrjNr, String.Empty))
                    Else
                        If blnStdExists = False Then
                            blnStdExists = True
                            strTmpSQL = strTmpSQL & "PrjNr = '99999999' OR "
                        End If
                    End If
                Next
                strTmpSQL = strTmpSQL.Substring(0, strTmpSQL.Length - 3) & ")"
                cmd.CommandText = strTmpSQL

                da = New SqlDataAdapter(cmd)
                da.SelectCommand = cmd
                da.Fill(NotizenDataSet)
            End If

            If pbolProjektBeginnKopieren = True Then
                ' DatumZeit holds a time of day, so the source day is matched as the half-open
                ' range from pdatCopyFrom up to, but not including, the next day. Here every
                ' entry, standard or not, adds a PrjNr parameter.
                strTmpSQL = "SELECT * FROM  Plan_ProjektStart WHERE (DatumZeit >= '" & pdatCopyFrom.ToString("dd.MM.yyyy") & "' AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatCopyFrom).ToString("dd.MM.yyyy") & "') AND ("
                cmd = New SqlCommand(String.Empty, conn)
                For Each x As DataObjectProjektKopieren In PrjListCopy
                    strTmpSQL = strTmpSQL & "PrjNr = @PrjNr" & cmd.Parameters.Count.ToString & " OR "
                    cmd.Parameters.AddWithValue("@PrjNr" & cmd.Parameters.Count.ToString, If(x.PrjNr, String.Empty))
                Next
                strTmpSQL = strTmpSQL.Substring(0, strTmpSQL.Length - 3) & ")"
                cmd.CommandText = strTmpSQL

                da = New SqlDataAdapter(cmd)
                da.SelectCommand = cmd
                da.Fill(ProjektStartDataSet)
            End If

            ' All deleting and inserting happens only when the source day has project rows.
            ' Without them, notes and start times are not copied either, and the function still
            ' returns True.
            If ProjektDataSet_Copy.Tables(0).Rows.Count > 0 Then
                ' For each source row, the target-day row with the same FM_Index and Nummer is
                ' deleted. If Nummer matches an employee's RecordNr, all of that employee's
                ' target-day wage values are deleted too. This runs before the target day is read,
                ' so deleted rows no longer block the inserts below.
                If pbolZielLöschen = True Then
                    For Each rowCopy As DataRow In ProjektDataSet_Copy.Tables(0).Rows
                        'Projektdaten vom Zieltag löschen
                        strTmpSQL = "DELETE FROM Plan_Projektdaten WHERE Datum = '" & pdatCopyTo.ToString("dd.MM.yyyy") & "' AND FM_Index = " & rowCopy("FM_Index").ToString & " AND Nummer = @Nummer"
                        cmd = New SqlCommand(strTmpSQL, conn)
                        cmd.Parameters.AddWithValue("@Nummer", rowCopy("Nummer").ToString)
                        cmd.ExecuteNonQuery()

                        'Lohnwerte vom Zieltag löschen
                        Dim objMA As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(x) x.RecordNr = rowCopy("Nummer"))
                        If IsNothing(objMA) = False Then
                            strTmpSQL = "DELETE FROM Nachka_Lohnwerte WHERE Datum = '" & pdatCopyTo.ToString("dd.MM.yyyy") & "' AND MitarbeiterRecNr = " & objMA.RecordNr.ToString()
                            cmd = New SqlCommand(strTmpSQL, conn)
                            cmd.ExecuteNonQuery()
                        End If
                    Next

                End If
                ' Reads the whole target day after any deletions. The conflict check below uses it
                ' to find resources that are already assigned.
                strTmpSQL = "SELECT * FROM Plan_Projektdaten WHERE Datum = '" & pdatCopyTo.ToString("dd.MM.yyyy") & "'"
                cmd = New SqlCommand(strTmpSQL, conn)
                da = New SqlDataAdapter(cmd)
                da.SelectCommand = cmd
                da.Fill(ProjektDataSet_Target)

                Dim sngCount As Integer = 0
                ' Collects the names of resources that were skipped because of an existing
                ' assignment. It is shown only if at least one such conflict was counted.
                Dim strMessage As String = "Folgende Positionen wurden nicht übertragen da bereits eine Projektzuordnung am: " & pdatCopyTo.ToString("dd.MM.yyyy") & " vorliegt:" & vbNewLine & vbNewLine
                For Each row As DataRow In ProjektDataSet_Copy.Tables(0).Rows
                    Dim blnInsert As Boolean = True
                    'Nur ausfüllen wenn ausgefüllt
                    If row("Nummer") = "9999" Then
                        blnInsert = False
                    Else
                        ' Any target row with the same FM_Index and Nummer blocks the insert. Only
                        ' matches whose PrjNr is not '99999999' are counted and named; other
                        ' matches are skipped silently.
                        Dim rowsTarget() As DataRow = ProjektDataSet_Target.Tables(0).Select("FM_Index = " & row("FM_Index").ToString & " AND Nummer = '" & row("Nummer").ToString & "'")
                        If rowsTarget.Length > 0 Then
                            Dim strPrjNr As String = rowsTarget(0)("PrjNr")
                            If rowsTarget(0)("PrjNr").ToString <> "99999999" Then
                                ' Names are added while the count is 0 through 10, so at most 11
                                ' are listed. At count 11 "und weitere..." is added, and later
                                ' conflicts are only counted. Example: 15 conflicts give 11 name
                                ' slots, the suffix, and sngCount 15. The count rises even when no
                                ' employee, vehicle or machine is found, so fewer names may
                                ' appear.
                                Select Case sngCount
                                    Case Is <= 10
                                        If row("Typ") = ResourceTyp.Mitarbeiter Then
                                            Dim obj As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(x) x.RecordNr = row("Nummer"))
                                            If IsNothing(obj) = False Then
                                                strMessage = strMessage & obj.Name1 & vbNewLine
                                            End If
                                        ElseIf row("Typ") = ResourceTyp.Fahrzeug Then
                                            Dim obj As DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(x) x.FM_Index = row("FM_Index"))
                                            If IsNothing(obj) = False Then
                                                strMessage = strMessage & obj.Bezeichnung & vbNewLine
                                            End If
                                        ElseIf row("Typ") = ResourceTyp.Maschine Then
                                            Dim obj As DataObjectFahrzeugMaschine = AppSettings.Maschinen.Find(Function(x) x.FM_Index = row("FM_Index"))
                                            If IsNothing(obj) = False Then
                                                strMessage = strMessage & obj.Bezeichnung & vbNewLine
                                            End If
                                        End If
                                    Case 11
                                        strMessage = strMessage & "und weitere..."
                                    Case Else

                                End Select

                                sngCount += 1
                            End If
                            blnInsert = False
                        End If
                    End If

                    If blnInsert = True Then
                        Dim strBZPGuid As String = String.Empty
                        ' A GUID is assigned only when the source row has a BZPGUID and a real
                        ' PrjNr other than '99999999'. The source value acts only as this gate and
                        ' is not copied; rows that fail the gate are inserted with an empty
                        ' BZPGUID.
                        If IsDBNull(row("BZPGUID")) = False AndAlso IsDBNull(row("PrjNr")) = False AndAlso row("PrjNr") <> "99999999" Then
                            'BZP-Guid ermitteln bzw. neu erstellen
                            Dim objBZPGuid As DataObjectProjektBZPGUID = lstBZPGuids.Find(Function(x) x.PrjNr = row("PrjNr"))

                            If IsNothing(objBZPGuid) = True Then

                                ' Asks BZPInterface for a GUID already valid for this project on
                                ' the target date and creates a new one only if the result is
                                ' empty. BZPGUID_Add is then called in both cases, and the result
                                ' is cached by PrjNr alone, without Reparatur.
                                Dim strBZPGUIDTmp As String = BZPInterface.BZPGUID_GetPrjStichtag(pdatCopyTo, row("PrjNr").ToString, row("Reparatur"))
                                If String.IsNullOrEmpty(strBZPGUIDTmp) = False Then
                                    strBZPGuid = strBZPGUIDTmp
                                Else
                                    strBZPGuid = Guid.NewGuid.ToString
                                End If
                                lstBZPGuids.Add(New DataObjectProjektBZPGUID With {.PrjNr = row("PrjNr").ToString, .BZPGUID = strBZPGuid})

                                BZPInterface.BZPGUID_Add(strBZPGuid, row("PrjNr").ToString, row("Reparatur"), AppSettings.GetBZPGuidBezeichnung())

                            Else
                                strBZPGuid = objBZPGuid.BZPGUID
                            End If
                        End If

                        ' Each copy gets a fresh GUID and PlanerEdit set to today. StdPrjIndex is
                        ' kept, or NULL when the source has none. FM_Index, Dauer and Typ are
                        ' placed in the text directly, while the string columns go in as
                        ' parameters.
                        strSQL = "INSERT INTO Plan_Projektdaten (PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur, GUID, PlanerEdit, StdPrjIndex) " &
                                 "VALUES (@PrjNr, '" & pdatCopyTo.ToString("dd.MM.yyyy") & "', " & row("FM_Index").ToString & ", @Nummer" &
                                 ", " & row("Dauer").ToString & ", @BL, @TL, @VM" &
                                 ", @NM, " & row("Typ").ToString & ", @BZPGUID, @Bezeichnung, @Reparatur" &
                                 ", '" & Guid.NewGuid.ToString() & "', '" & Date.Today.ToString("dd.MM.yyyy") & "', " & If(IsDBNull(row("StdPrjIndex")) = True, "NULL", row("StdPrjIndex").ToString) & ")"
                        cmd = New SqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@PrjNr", row("PrjNr").ToString)
                        cmd.Parameters.AddWithValue("@Nummer", row("Nummer").ToString)
                        cmd.Parameters.AddWithValue("@BL", row("BL").ToString)
                        cmd.Parameters.AddWithValue("@TL", row("TL").ToString)
                        cmd.Parameters.AddWithValue("@VM", row("VM").ToString)
                        cmd.Parameters.AddWithValue("@NM", row("NM").ToString)
                        cmd.Parameters.AddWithValue("@BZPGUID", strBZPGuid)
                        cmd.Parameters.AddWithValue("@Bezeichnung", row("Bezeichnung").ToString)
                        cmd.Parameters.AddWithValue("@Reparatur", row("Reparatur").ToString)
                        cmd.ExecuteNonQuery()

                        'Lohnwerte kopieren
                        If pbolLohnwerteKopieren = True Then
                            ' Wage values are copied only for rows whose Nummer matches an
                            ' employee RecordNr, and only the first Nachka_Lohnwerte row found for
                            ' that project and employee is used.
                            Dim strMA As String = row("Nummer")
                            Dim new_objMA As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(x) x.RecordNr = strMA)

                            If IsNothing(new_objMA) = False Then

                                Dim lngRecNr As Long = new_objMA.RecordNr
                                ' Single quotes are doubled so that a PrjNr containing an
                                ' apostrophe stays valid inside the DataTable.Select filter.
                                Dim rows() As DataRow = WPDataSet.Tables(0).Select("PrjNr = '" & row("PrjNr").ToString.Replace("'", "''") & "' AND MitarbeiterRecNr = " & lngRecNr.ToString)
                                If rows.Length > 0 Then
                                    lngNewRecNr = lngNewRecNr + 1
                                    ' The hour values are placed as numeric literals. Replacing
                                    ' "," with "." turns a comma decimal separator from the
                                    ' current culture into the dot SQL expects, for example 7,5
                                    ' becomes 7.5.
                                    strSQL = "INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2," &
                                     " LohnartRecNr_3, Stunden_3, LohnartRecNr_4, Stunden_4, LohnartRecNr_5, Stunden_5, LohnartRecNr_6, Stunden_6," &
                                     " LohnartRecNr_7, Stunden_7, LohnartRecNr_8, Stunden_8, LohnartRecNr_9, Stunden_9, LohnartRecNr_10, Stunden_10, Reparatur) " &
                                     "VALUES ('" & pdatCopyTo.ToString("dd.MM.yyyy") & "', @PrjNr, " &
                                     lngRecNr.ToString & ", " & rows(0)("LohnartRecNr_1").ToString & ", " & Replace(rows(0)("Stunden_1").ToString, ",", ".") & ", " & rows(0)("LohnartRecNr_2").ToString & ", " & Replace(rows(0)("Stunden_2").ToString, ",", ".") & ", " &
                                     rows(0)("LohnartRecNr_3").ToString & ", " & Replace(rows(0)("Stunden_3").ToString, ",", ".") & ", " & rows(0)("LohnartRecNr_4").ToString & ", " & Replace(rows(0)("Stunden_4").ToString, ",", ".") & ", " &
                                     rows(0)("LohnartRecNr_5").ToString & ", " & Replace(rows(0)("Stunden_5").ToString, ",", ".") & ", " & rows(0)("LohnartRecNr_6").ToString & ", " & Replace(rows(0)("Stunden_6").ToString, ",", ".") & ", " &
                                     rows(0)("LohnartRecNr_7").ToString & ", " & Replace(rows(0)("Stunden_7").ToString, ",", ".") & ", " & rows(0)("LohnartRecNr_8").ToString & ", " & Replace(rows(0)("Stunden_8").ToString, ",", ".") & ", " &
                                     rows(0)("LohnartRecNr_9").ToString & ", " & Replace(rows(0)("Stunden_9").ToString, ",", ".") & ", " & rows(0)("LohnartRecNr_10").ToString & ", " &
                                     Replace(rows(0)("Stunden_10").ToString, ",", ".") & ", @Reparatur)"
                                    cmd = New SqlCommand(strSQL, conn)
                                    cmd.Parameters.AddWithValue("@PrjNr", row("PrjNr").ToString)
                                    cmd.Parameters.AddWithValue("@Reparatur", row("Reparatur").ToString)
                                    cmd.ExecuteNonQuery()
                                End If
                            End If
                        End If

                        'if Typ = Mitarbeiter. delete Standardprojekt
                        If CInt(row("Typ")) = ResourceTyp.Mitarbeiter Then
                            ' After an employee row is copied, at most one target-day row with the
                            ' same PrjNr and Nummer '9999' is removed. TOP(1) keeps it to one row
                            ' per copied employee row.
                            strSQL = "DELETE TOP(1) FROM Plan_Projektdaten WHERE Datum = '" & pdatCopyTo.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr AND Nummer = '9999'"
                            cmd = New SqlCommand(strSQL, conn)
                            cmd.Parameters.AddWithValue("@PrjNr", row("PrjNr").ToString)
                            cmd.ExecuteNonQuery()
                        End If
                    End If
                Next
                'Kopieren der Notizen
                If pbolNotizenKopieren = True AndAlso NotizenDataSet.Tables(0).Rows.Count > 0 Then
                    ' For each note that is not null, the target day's notes for that project are
                    ' replaced: delete first, then insert with an empty Wetter. Source rows with
                    ' null NOTIZEN leave the target unchanged.
                    For Each Zeile As DataRow In NotizenDataSet.Tables(0).Rows
                        If IsDBNull(Zeile("NOTIZEN")) = False Then
                            Dim strNotizTMP As String = Zeile("NOTIZEN")
                            strSQL = "DELETE FROM Plan_ZUSATZ_INFO WHERE Datum = '" & pdatCopyTo.ToString("dd.MM.yyyy") & "' AND PrjNr = @PrjNr"
                            cmd = New SqlCommand(strSQL, conn)
                            cmd.Parameters.AddWithValue("@PrjNr", Zeile("PrjNr").ToString)
                            cmd.ExecuteNonQuery()
                            strSQL = "INSERT INTO Plan_ZUSATZ_INFO (Datum, Wetter, Notizen, PrjNr) VALUES ('" & pdatCopyTo.ToString("dd.MM.yyyy") & "', '', @Notizen, @PrjNr)"
                            cmd = New SqlCommand(strSQL, conn)
                            cmd.Parameters.AddWithValue("@Notizen", strNotizTMP)
                            cmd.Parameters.AddWithValue("@PrjNr", Zeile("PrjNr").ToString)
                            cmd.ExecuteNonQuery()
                        End If
                    Next
                End If
                'Kopieren des ProjektBeginnOverride
                If pbolProjektBeginnKopieren = True AndAlso ProjektStartDataSet.Tables(0).Rows.Count > 0 Then

                    For Each row As DataRow In ProjektStartDataSet.Tables(0).Rows
                        ' Removes every start entry of this project on the target day, using the
                        ' same half-open day range as the select, before the copy is inserted.
                        strSQL = "DELETE FROM Plan_ProjektStart WHERE (DatumZeit >= '" & pdatCopyTo.ToString("dd.MM.yyyy") & "' AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatCopyTo).ToString("dd.MM.yyyy") & "')  AND (PrjNr = @PrjNr)"
                        cmd = New SqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@PrjNr", row("PrjNr").ToString)
                        cmd.ExecuteNonQuery()

                        ' Combines the target date with the source time of day, so a source start
                        ' at 07:30 becomes 07:30 on pdatCopyTo. This text uses a two-digit year,
                        ' unlike the other date literals.
                        Dim strDateTimeNewOverride As String = pdatCopyTo.ToString("dd.MM.yy") & " " & CDate(row("DatumZeit")).ToString("HH:mm")

                        ' Reparatur is written as the text of the Boolean, "True" or "False".
                        strSQL = "INSERT INTO Plan_ProjektStart (DatumZeit, PrjNr, Reparatur) VALUES ('" & strDateTimeNewOverride & "', @PrjNr, '" & CBool(row("Reparatur")).ToString() & "')"
                        cmd = New SqlCommand(strSQL, conn)
                        cmd.Parameters.AddWithValue("@PrjNr", row("PrjNr").ToString)
                        cmd.ExecuteNonQuery()

                    Next
                End If
                ' The notice appears only when at least one named conflict was counted. Rows
                ' skipped because of a '99999999' match or Nummer "9999" never trigger it.
                If sngCount > 0 Then
                    MessageBox.Show(strMessage, "Tagesplanung kopieren...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If

            End If

            Return True

        Catch ex As Exception
            ' Any exception shows an error and returns False. Statements already executed stay in
            ' effect, because no transaction wraps them.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False

        Finally
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Deletes the vehicle or machine master row, then all of its planning rows on every date.
    ''' Errors are shown, not rethrown, so the caller cannot tell whether the delete succeeded.
    ''' </summary>
    Public Shared Sub DeleteFahrzeugMaschine(ByVal pintFMIndex As Integer)
        Try
            Dim conn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            conn.Open()

            Dim sql As String = "DELETE FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index = " & pintFMIndex.ToString
            Dim cmd As New SqlClient.SqlCommand(sql, conn)
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM Plan_Projektdaten WHERE FM_Index = " & pintFMIndex.ToString
            cmd = New SqlClient.SqlCommand(sql, conn)
            cmd.ExecuteNonQuery()

            conn.Close()
            conn = Nothing

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the Kolonne row, then all of its employee assignments in Plan_Kolonne_Mitarbeiter.
    ''' Errors are only shown.
    ''' </summary>
    Public Shared Sub DeleteKolonne(ByVal pintKOIndex As Integer)
        Try
            Dim conn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            conn.Open()

            Dim sql As String = "DELETE FROM Plan_Kolonne WHERE KO_Index = " & pintKOIndex.ToString
            Dim cmd As New SqlClient.SqlCommand(sql, conn)
            cmd.ExecuteNonQuery()

            sql = "DELETE FROM Plan_Kolonne_Mitarbeiter WHERE KO_Index = " & pintKOIndex.ToString
            cmd = New SqlClient.SqlCommand(sql, conn)
            cmd.ExecuteNonQuery()

            conn.Close()
            conn = Nothing

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the wage type was deleted and False when the user declined. When it is
    ''' still in use, the user must explicitly answer Yes; the default button is No.
    ''' </summary>
    Public Shared Function DeleteLohnart(ByVal pintRecNr As Integer, ByVal pstrLohnartBezeichnung As String) As Boolean
        Dim blnDelete As Boolean = True
        Try
            Dim conn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            conn.Open()

            Dim ProjektDataSet As DataSet = New DataSet()

            ' A wage type can be referenced in any of the ten LohnartRecNr slots of a
            ' Nachka_Lohnwerte row, so all ten are checked. The number of rows found is reported
            ' as the number of bookings.
            Dim strSQL As String = "SELECT * FROM Nachka_Lohnwerte WHERE (LohnartRecNr_1 = " & pintRecNr.ToString & " OR LohnartRecNr_2 = " & pintRecNr.ToString & " OR LohnartRecNr_3 = " & pintRecNr.ToString & " OR LohnartRecNr_4 = " & pintRecNr.ToString & " OR LohnartRecNr_5 = " & pintRecNr.ToString & " OR LohnartRecNr_6 = " & pintRecNr.ToString & " OR LohnartRecNr_7 = " & pintRecNr.ToString & " OR LohnartRecNr_8 = " & pintRecNr.ToString & " OR LohnartRecNr_9 = " & pintRecNr.ToString & " OR LohnartRecNr_10 = " & pintRecNr.ToString & ")"
            Dim cmd As New SqlClient.SqlCommand(strSQL, conn)
            Dim da As New SqlClient.SqlDataAdapter(cmd)
            da.SelectCommand = cmd
            da.Fill(ProjektDataSet)

            If ProjektDataSet.Tables(0).Rows.Count > 0 Then
                ' Only the Nachka_Lohnarten row is deleted afterwards. The Nachka_Lohnwerte rows
                ' keep the number in their slots, which the message describes as losing the
                ' reference while the hours remain.
                If MessageBox.Show("Achtung: auf die Lohnart: " & pstrLohnartBezeichnung & " wurden " & ProjektDataSet.Tables(0).Rows.Count.ToString & " Buchungen erfasst." & vbNewLine &
                               "Wenn Sie die Lohnart: " & pstrLohnartBezeichnung & " löschen gehen die Bezüge auf die Lohnart verloren (nicht die verbuchten Stunden)." & vbNewLine &
                               "Falls Sie mit der Calvario ZeitApp arbeiten dürfen Sie keine Buchungen mehr auf Lohnart: " & pstrLohnartBezeichnung & " durchführen." & vbNewLine &
                               "Sie sollten dann die Lohnarten über das Calvario App Synchro-Tool aktualisieren (siehe Funktionen > Mitarbeiter und Lohnarten an ZeitApp übertragen." & vbNewLine &
                               "Wollen Sie die Lohnart dennoch löschen?", "Lohnart löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) <> MessageBoxResult.Yes Then blnDelete = False
            End If

            If blnDelete = True Then
                strSQL = "DELETE FROM Nachka_Lohnarten WHERE RecordNr = " & pintRecNr.ToString
                cmd = New SqlClient.SqlCommand(strSQL, conn)
                cmd.ExecuteNonQuery()
                conn.Close()
                conn = Nothing
            End If

            Return blnDelete
        Catch ex As Exception
            ' After the error is shown, control leaves the function without a Return, so the
            ' Boolean default False is returned.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

End Class
End Namespace
