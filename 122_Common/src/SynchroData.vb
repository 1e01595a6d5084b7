' Shared helpers that move data between this application and a web server, either by direct SQL
' against the database in ConnectionStringWebServer or through EvdaVelServiceClient calls.
' AppSettings.KundeNr scopes most reads and deletions to the current customer. The public service
' methods reset a ByRef error string on entry, return early with a fixed message when no internet
' connection is found, and on exceptions store and log the formatted message. Direct-SQL methods
' open their own connection per call and close it on every path. GetDataArbeitsnotizen reads
' unimported web notes, merges them into the local Plan Zusatz_Info table and then stamps them as
' imported on the server.
Imports System.Data.SqlClient
Imports System.Windows
Imports Calvario.AppLicenseCheck.Contract
Imports Calvario.AbgleichLauncher.Contract
Imports Codex.INetConCheck.Contract
Imports EvdaVel.ServiceClient
Imports Common.VB
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports EvdaVel.Shared.Models
Imports EvdaVel.Shared

Partial Public Class SynchroData

#Region "Properties"
    ''' <summary>
    ''' Every direct-SQL method reads this value when it runs, so it must be assigned before the
    ''' first such call; changing it redirects all later calls.
    ''' </summary>
    Public Shared Property ConnectionStringWebServer As String

#End Region

#Region "Methods"
    ''' <summary>
    ''' Deletes the web-service Arbeitsfortschritte for the current KundeNr and the FirmenNr taken
    ''' from the "Projek" view. An empty prefstrErrMsg means the call went through. A missing
    ''' connection sets a fixed message and logs nothing.
    ''' </summary>
    Public Shared Sub DeleteArbeitsfortschritteWebServer(ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return
            End If

            Dim serviceCli As New EvdaVelServiceClient()

            ' The FirmenNr comes from the local database, so the deletion covers only this
            ' customer and company pair.
            Dim pintFirmenNr = AppSettings.DataAccess.GetFirmenNrFromView("Projek")
            serviceCli.ArbeitsfortschritteDeleteByFirmenNr(AppSettings.KundeNr, pintFirmenNr)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes each listed BildID on one shared connection, always paired with the current KundeNr,
    ''' so IDs of other customers are left alone. There is no transaction: rows deleted before a
    ''' failing command stay deleted, the error dialog is shown and False is returned. An empty list
    ''' just opens and closes the connection and returns True.
    ''' </summary>
    Public Shared Function DeleteBilder(pBilder As List(Of String)) As Boolean
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(ConnectionStringWebServer)
            conn.Open()

            For Each bildID As String In pBilder
                Dim strSQL As String =
                        "DELETE FROM Bilder " &
                        "WHERE BildID = @BildID AND KundeNr = @KundeNr"
                Dim command As New SqlCommand(strSQL, conn)
                ' A Nothing ID is replaced by an empty string so the parameter is always bound to
                ' a value.
                command.Parameters.AddWithValue("@BildID", If(bildID, String.Empty))
                command.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
                command.ExecuteNonQuery()
            Next

            conn.Close()
            conn = Nothing

            Return True
        Catch ex As Exception
            ' The null-conditional close covers a failure in the constructor or in Open, where
            ' conn may still be Nothing.
            conn?.Close()
            CdMsgBox.ShowErr(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the Kolonnen row first and then its KolonneMitarbeiter rows, as two separate
    ''' statements on one connection. If the second statement fails, the first deletion remains.
    ''' Errors are only shown in a dialog and are never returned to the caller.
    ''' </summary>
    Public Shared Sub DeleteDataKolonneMitarbeiterWebServer(plngIDKolonne As Long)
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(ConnectionStringWebServer)
            conn.Open()

            Dim strSQL As String =
                        "DELETE FROM Kolonnen " &
                        "WHERE ID_Kolonne = " & plngIDKolonne.ToString()

            Dim command As New SqlCommand(strSQL, conn)
            command.ExecuteNonQuery()

            strSQL =
                "DELETE FROM KolonneMitarbeiter " &
                "WHERE ID_Kolonne = " & plngIDKolonne.ToString()
            ' A new SqlCommand on the same open connection replaces the first one.
            command = New SqlCommand(strSQL, conn)
            command.ExecuteNonQuery()

            conn.Close()
            conn = Nothing
        Catch ex As Exception
            conn?.Close()
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Löscht die zugehörigen Datensätze der Projekte in der Tabelle TeltaLiaCloudGlobalSynchro und die Projekte auf dem WebServer.
    ''' </summary>
    ''' <param name="plisProjekteDeleteList">Liste der zu löschenden Projekte.</param>
    ''' <param name="pProgress">Steuerelement zum Anzeigen von Fortschritt und Bezeichnung.</param>
    Private Shared Sub DeleteProjekteWebServer(plisProjekteDeleteList As List(Of WebProjekt),
                                             pProgress As ProgressViewModel,
                                             ByRef prefstrErrMsg As String)
        ' Each project is cleaned locally first. The first repository error returns at once with
        ' prefstrErrMsg set, so earlier projects are already cleaned and no web deletion has run.
        ' Exceptions are not caught here and reach the caller, and Finally still clears the
        ' progress display.
        Try
            pProgress.ProgressMsg1 = "Bitte etwas Geduld." & vbNewLine &
                                   "Die ausgewählten Projekte werden gelöscht..."
            pProgress.CurrentStep = 0
            ' One step per project. CurrentStep advances only after a project's local cleanup is
            ' complete.
            pProgress.StepsCount = plisProjekteDeleteList.Count

            Dim serviceCli As New EvdaVelServiceClient()

            Dim repGlobalSynchro As New TeltaLiaCloudGlobalSynchroRepository(AppSettings.DataAccess)
            For Each prj In plisProjekteDeleteList
                ' EnumBezug.ToString yields the member name, so repair 4711 gives the key
                ' "Reparatur 4711" and project 4711 gives "Projekt 4711".
                Dim bezug As EnumBezug = If(prj.Reparatur, EnumBezug.Reparatur, EnumBezug.Projekt)
                repGlobalSynchro.DeleteByBezugAufFirmenNr(bezug.ToString & " " & prj.PrjNr, prj.FirmenNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Return
                End If

                ' The Prüfung table is optional. Its existence is checked before each use, so
                ' databases without it skip this part.
                If AppSettings.DataAccess.GetTableExists(TeltaLiaCloudProjektSynchroPrüfungRepository.DBName, TeltaLiaCloudProjektSynchroPrüfungRepository.TableName) Then
                    Dim repPrüfung As New TeltaLiaCloudProjektSynchroPrüfungRepository(AppSettings.DataAccess)
                    Dim entPrüfung = repPrüfung.GetByPrjNrReparatur(prj.PrjNr, prj.Reparatur, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Return
                    End If
                    ' A project with no Prüfung record is not treated as an error.
                    If Not IsNothing(entPrüfung) Then
                        repPrüfung.Delete(entPrüfung.RecordNr, prefstrErrMsg)
                        If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                            Return
                        End If
                    End If
                End If

                pProgress.CurrentStep += 1
            Next

            'delete online synchro
            Dim intCount = plisProjekteDeleteList.Where(Function(p) p.ID_Projekt <> 0).Distinct.Select(Function(p) p.ID_Projekt).ToList().Count
            ' Only projects with a nonzero ID_Projekt are deleted on the web service. When there
            ' are none, the internet check is skipped, so purely local deletions succeed offline.
            If intCount > 0 Then
                ' The connectivity check comes after all local deletions, so an offline failure
                ' returns with the local records already removed.
                If Not INetConHelper.IsInternetConnectionAvailable() Then
                    prefstrErrMsg = "Keine Internetverbindung"
                    Return
                End If

                For Each prj In plisProjekteDeleteList.Where(Function(p) p.ID_Projekt <> 0).Distinct.Select(Function(p) p.ID_Projekt).ToList()
                    ' One service call per ID. An exception stops the remaining calls and
                    ' propagates after Finally.
                    serviceCli.ProjekteDelete(prj)
                Next
            End If
        Finally
            ' Runs on every exit, including the early Returns inside the loop.
            pProgress.Clear()
        End Try
    End Sub



    ''' <summary>
    ''' Deletes every Sicht stored for the current KundeNr in a single service call.
    ''' </summary>
    Public Shared Sub DeleteSichtenWebServer(ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return
            End If

            Dim serviceCli As New EvdaVelServiceClient()
            serviceCli.SichtenDeleteAll(AppSettings.KundeNr)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the whole ID list to the service in one call, without local filtering.
    ''' </summary>
    Public Shared Sub DeleteZeitwerteWebServer(ByVal plisZeitwertIDs As List(Of Integer),
                                           ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""
        Try
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return
            End If

            Dim serviceCli As New EvdaVelServiceClient()
            serviceCli.ZeitwerteDeleteByZeitwertIDs(plisZeitwertIDs)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg)
        End Try
    End Sub

    ''' <summary>
    ''' Searches backward by recursion for the nearest title position (PosArt "T") at or before the
    ''' index. Example: for positions [T, A, A] and index 2, it checks 2, then 1, then 0 and returns
    ''' element 0. It returns Nothing for an out-of-range index, when it passes index 0 without
    ''' finding a title, or when it meets a Nothing entry. Recursion depth equals the distance to
    ''' the title.
    ''' </summary>
    Public Shared Function FindTitelPos(plisPrjPos As List(Of ProjektPosition), pintPrjPosIndex As Integer) As ProjektPosition
        If pintPrjPosIndex >= 0 And pintPrjPosIndex < plisPrjPos.Count Then
            Dim prjPos = plisPrjPos(pintPrjPosIndex)
            ' A Nothing entry ends the search instead of being skipped.
            If Not IsNothing(prjPos) Then
                If prjPos.PosArt = "T" Then
                    Return prjPos
                Else
                    Return FindTitelPos(plisPrjPos, pintPrjPosIndex - 1)
                End If
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Always returns a list, which is empty when there is no connection or an error occurs.
    ''' Callers must check prefstrErrMsg to tell "no data" from failure. The protocol line is
    ''' appended only when the fetch succeeds.
    ''' </summary>
    Public Shared Function GetDataArbeitsfortschritteWebServer(ByRef prefstrProtokollEintrag As String,
                                                            ByRef prefstrErrMsg As String) As List(Of Arbeitsfortschritt)
        prefstrErrMsg = ""
        Try

            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return New List(Of Arbeitsfortschritt)
            End If

            Dim serviceCli As New EvdaVelServiceClient()

            Dim pintFirmenNr = AppSettings.DataAccess.GetFirmenNrFromView("Projek")
            Dim webapfs As List(Of WebArbeitsfortschritt) = serviceCli.ArbeitsfortschritteGetListByFirmenNr(AppSettings.KundeNr, pintFirmenNr)

            If webapfs.Count = 0 Then
                prefstrProtokollEintrag &= vbNewLine & "Es liegen keine (neuen) Arbeitsfortschritte vor."
            Else
                prefstrProtokollEintrag &= vbNewLine & "Es liegen " & webapfs.Count.ToString() & " neue Arbeitsfortschritte vor."
            End If

            Dim listAPFS As New List(Of Arbeitsfortschritt)
            For Each webapf In webapfs
                Dim apf As New Arbeitsfortschritt
                ' MapFrom copies each web item into a new local Arbeitsfortschritt, keeping the
                ' service order.
                apf.MapFrom(webapf)
                listAPFS.Add(apf)
            Next

            Return listAPFS

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg)
            Return New List(Of Arbeitsfortschritt)
        End Try
    End Function

    ''' <summary>
    ''' Reads web notes whose ImportAm is NULL for the customer's projects. It combines them per
    ''' project and day into one text, then inserts or updates the matching local Plan Zusatz_Info
    ''' row. Finally it stamps ImportAm on every fetched row, so the next run skips them. Local
    ''' writes come before the stamp, so if stamping fails the same notes are imported again and
    ''' overwrite the row through the update path.
    ''' </summary>
    Public Shared Sub GetDataArbeitsnotizen(ByRef prefstrProtokollEintrag As String, ByRef prefstrErrMsg As String)
        prefstrErrMsg = ""

        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(ConnectionStringWebServer)
            conn.Open()

            Dim strSql As String = "SELECT "
            strSql &= "a.ID_Arbeitsnotizen, a.NotizTag, a.NotizText, a.ImportAm, "
            strSql &= "p.PrjNr, p.Suchbegriff "
            strSql &= "FROM Arbeitsnotiz a "
            strSql &= "INNER JOIN Projekte p ON a.ID_Projekt = p.ID_Projekt "
            strSql &= "WHERE "
            strSql &= "p.KundeNr = @KundeNr "
            strSql &= "AND a.ImportAm IS NULL "
            strSql &= "ORDER BY p.PrjNr"

            Dim command As New SqlCommand(strSql, conn)
            command.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            Dim adapter As New SqlDataAdapter(command)

            Dim ds As New DataSet
            ' Fill returns the number of rows loaded, which decides whether there is anything to
            ' import.
            Dim recCount = adapter.Fill(ds)
            ' Kontrolle ob neue (n) Datensätze vorliegen
            If recCount = 0 Then
                prefstrProtokollEintrag &= vbNewLine & "Es liegen keine (neuen) Arbeitsnotizen vor."
                ' Returning here still runs Finally, which closes the connection.
                Return
            Else
                prefstrProtokollEintrag &= vbNewLine & "Es liegen " & recCount.ToString() & " neue Arbeitsnotizen vor."
            End If

            ' Liste der Arbeitsnotizen öffnen:
            ' Format: PrjNr | NotizTag
            Dim lisArbeitsnotizenKeys As New List(Of String)
            For Each row As DataRow In ds.Tables(0).Rows
                ' The key drops the time of day and uses a two-digit year, so all notes of one
                ' project on one day share a key. Duplicates are skipped, so each pair is
                ' processed once.
                Dim Prj_Notiz_Key As String = DataAccess.CStr(row("PrjNr")) & "|" & CDate(row("NotizTag")).ToString("dd.MM.yy")
                If lisArbeitsnotizenKeys.IndexOf(Prj_Notiz_Key) < 0 Then
                    lisArbeitsnotizenKeys.Add(Prj_Notiz_Key)
                End If
            Next

            ' Datensätze einzeln (Projekt, Tag) in Zusatz_Info (Plan) einfügen bzw. aktualisieren
            Dim ds_Plan_Zusatz_Info = SynchroData.GetDataPlanZusatzInfo()
            For Each key As String In lisArbeitsnotizenKeys
                Dim PrjNr As String = key.Split("|"c)(0)
                ' Convert.ToDateTime parses the dd.MM.yy part using the current thread culture.
                Dim Notiz_Tag As Date = Convert.ToDateTime(key.Split("|"c)(1))

                ' Selects all fetched rows belonging to this project and day.
                Dim rows As DataRow() = ds.Tables(0).Select("PrjNr = '" & PrjNr & "' AND NotizTag = '" & Notiz_Tag.ToString("dd.MM.yyyy") & "'")
                If rows.Count > 0 Then
                    ' Alle Arbeitsnotizen zu einem Projekt-Datums-Paar zusammenfassen und als einzelnen Eintrag in den Arbeitsnotizen speichern
                    Dim Notizen As String = String.Empty
                    For Each dr As DataRow In rows
                        If Not IsDBNull(dr("NotizText")) Then
                            ' Texts are joined in row order, each followed by a line break. DBNull
                            ' texts are skipped, so a pair with only empty notes stores an empty
                            ' string.
                            Notizen &= DataAccess.CStr(dr("NotizText")) & vbNewLine
                        End If
                    Next

                    ' The local rows are loaded once before the loop. Because each key is unique,
                    ' no pair is inserted twice even though rows inserted here are not added to
                    ' that data.
                    Dim Plan_Zusatz_Info_rows As DataRow() = ds_Plan_Zusatz_Info.Tables(0).Select("PrjNr = '" & PrjNr & "' AND Datum = '" & Notiz_Tag.ToString("dd.MM.yyyy") & "'")
                    strSQL = String.Empty
                    Dim Parameters As New Dictionary(Of String, Object)
                    If Plan_Zusatz_Info_rows.Count = 0 Then
                        ' GetTableName resolves the physical name of Zusatz_Info in the "Plan"
                        ' database. A new row is created when that day has none.
                        strSQL = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") & " (Datum, PrjNr, Arbeitsnotizen) VALUES (@Datum, @PrjNr, @Arbeitsnotizen)"
                        Parameters.Add("Datum", Notiz_Tag)
                        Parameters.Add("PrjNr", PrjNr)
                        Parameters.Add("Arbeitsnotizen", Notizen)
                        AppSettings.DataAccess.DBNonQuery("Plan", strSQL, Parameters)
                        prefstrProtokollEintrag &= vbNewLine & "neue Arbeitsnotiz für Projekt: " & PrjNr & " (Datum: " & Notiz_Tag.ToString("dd.MM.yy").ToString() & ") importiert."
                    Else
                        ' Overwrites the day's Arbeitsnotizen with the combined text instead of
                        ' appending to it.
                        strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") & " SET Arbeitsnotizen=@Arbeitsnotizen WHERE (PrjNr=@PrjNr AND Datum=@Datum)"
                        Parameters.Add("Arbeitsnotizen", Notizen)
                        Parameters.Add("PrjNr", PrjNr)
                        Parameters.Add("Datum", Notiz_Tag)
                        AppSettings.DataAccess.DBNonQuery("Plan", strSQL, Parameters)
                        prefstrProtokollEintrag &= vbNewLine & "Arbeitsnotiz für Projekt: " & PrjNr & " (Datum: " & Notiz_Tag.ToString("dd.MM.yy").ToString() & ") wurde aktualisiert."
                    End If
                End If
            Next

            'Flag ImportAm setzen für importierte Arbeitsnotizen auf Webserver:
            strSql = "UPDATE Arbeitsnotiz SET ImportAm = @ImportAm WHERE ("
            ' Builds an OR list of all fetched IDs. For example, IDs 7 and 9 give "WHERE
            ' (ID_Arbeitsnotizen = 7 OR ID_Arbeitsnotizen = 9)".
            For Each row As DataRow In ds.Tables(0).Rows
                strSql &= "ID_Arbeitsnotizen = " & DataAccess.CStr(row("ID_Arbeitsnotizen")) & " OR "
            Next
            ' Cuts off the trailing " OR " (4 characters). This point is reached only when
            ' recCount > 0, so the list is never empty.
            strSql = strSql.Substring(0, strSql.Length - 4) & ")"
            command = New SqlCommand(strSql, conn)
            ' The stamp uses the client's local time.
            command.Parameters.AddWithValue("@ImportAm", Date.Now)
            recCount = command.ExecuteNonQuery()

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logging.Logger.WriteEntry(prefstrErrMsg)
        Finally
            ' Closes the connection only if it is still open.
            If Not IsNothing(conn) AndAlso conn.State = ConnectionState.Open Then
                conn.Close()
                conn = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Reads the setting ArbeitszeitApp_StandardProjekt. A repository error becomes an exception
    ''' with a truncated message, and a missing setting or a Nothing value falls back to "Zeit9999".
    ''' </summary>
    Public Shared Function GetDataArbeitszeitAppStandardProjekt() As String
        Dim repEinstellung As New EinstellungRepository(AppSettings.DataAccess, "XVelvelor")
        Dim errMsg As String = ""
        Dim einst = repEinstellung.EinstellungLaden(Nothing, "ArbeitszeitApp_StandardProjekt", 0, errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Throw New Exception(ErrorHelper.TruncateErrMsg(errMsg))
        Else
            Return If(einst?.Wert, "Zeit9999")
        End If
    End Function

    Public Shared Function GetDataArbeitszeitGruppen() As List(Of ArbeitszeitGruppe)
        Dim repArbeitszeitGruppe As New ArbeitszeitGruppeRepository(AppSettings.DataAccess)
        Dim errMsg As String = ""

        Dim lis = repArbeitszeitGruppe.GetList(errMsg)
        If Not String.IsNullOrEmpty(errMsg) Then
            Throw New Exception(ErrorHelper.TruncateErrMsg(errMsg))
        Else
            ' The groups are returned sorted by Bezeichnung. Errors are thrown instead of
            ' returned.
            Return lis.OrderBy(Function(m) m.Bezeichnung).ToList()
        End If
    End Function

    Public Shared Function GetDataBenutzer(ByVal pintBenutzerNr As Integer, ByRef prefstrErrMsg As String) As VelvelorPasswd
        prefstrErrMsg = ""
        Try
            ' User number 999 yields a supervisor object without any database access.
            If pintBenutzerNr = 999 Then
                Return VelvelorPasswd.CreateSupervisor()
            End If

            Dim rep As New VelvelorPasswdRepository(AppSettings.DataAccess)
            ' The repository may set prefstrErrMsg and return Nothing. Exceptions are caught
            ' without logging.
            Dim entity = rep.GetByNummer(pintBenutzerNr, prefstrErrMsg)

            Return entity
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns picture metadata without the Image column, for the current customer only. Rows must
    ''' come from devices whose registration is active and must have an image, with optional project
    ''' and source filters. On error it returns Nothing, with the raw message in prefstrErrMsg and
    ''' the formatted message logged.
    ''' </summary>
    Public Shared Function GetDataBilder(ByVal pstrRegKeyCode As String, ByRef prefstrErrMsg As String, Optional pstrPrjNr As String = Nothing, Optional pstrPhotoSource As String = Nothing) As DataSet
        Dim ds As New DataSet

        prefstrErrMsg = ""
        Dim conn As SqlConnection = Nothing
        Try
            Dim stpDB As New Stopwatch

            'alle Bilder, zu denen die MA-Registrierung vorliegt:
            conn = New SqlConnection(ConnectionStringWebServer)
            conn.Open()

            Dim strSql As String = "SELECT Bilder_1.PrjNr, Bilder_1.KundeNr, Bilder_1.Zusatzinfo, Bilder_1.Aufnahme, Bilder_1.BildID, Bilder_1.GeräteID, Bilder_1.Sprachnotiz, "
            strSql &= "Bilder_1.Reparatur, Bilder_1.GPS, Bilder_1.PhotoSource, Projekte.KundeNr2, Registrierung.Aktiv, Registrierung.DeviceName "
            strSql &= "FROM Bilder AS Bilder_1 INNER JOIN Registrierung ON Bilder_1.GeräteID = Registrierung.GeräteID LEFT OUTER JOIN "
            strSql &= "Projekte ON Bilder_1.KundeNr = Projekte.KundeNr AND Bilder_1.PrjNr = Projekte.PrjNr "
            ' The join treats NULL and 0 in Reparatur as equal, so unflagged pictures still find
            ' their project. The LEFT JOIN keeps pictures without a matching project, with
            ' KundeNr2 left NULL.
            strSql &= "AND (Bilder_1.Reparatur=Projekte.Reparatur OR Bilder_1.Reparatur IS NULL AND Projekte.Reparatur IS NULL OR Bilder_1.Reparatur IS NULL AND Projekte.Reparatur=0 OR Bilder_1.Reparatur=0 AND Projekte.Reparatur IS NULL) "
            strSql &= "WHERE (Bilder_1.KundeNr = @KundeNr) AND (Registrierung.Aktiv = 'TRUE') AND (Bilder_1.Image IS NOT NULL)"

            If Not IsNothing(pstrPrjNr) Then
                Dim bolReparatur As Boolean = False
                ' The prefix check ignores case. "R4711" means repair 4711 and filters on
                ' Reparatur = 'TRUE'. "P4711" or plain "4711" means project 4711 and also accepts
                ' Reparatur NULL.
                If pstrPrjNr.ToUpper.StartsWith("R") Then
                    bolReparatur = True
                    pstrPrjNr = pstrPrjNr.Substring(1)
                ElseIf pstrPrjNr.ToUpper.StartsWith("P") Then
                    pstrPrjNr = pstrPrjNr.Substring(1)
                End If
                strSql &= " AND (Bilder_1.PrjNr = @PrjNr AND (Bilder_1.Reparatur = " & "'" & If(bolReparatur, "TRUE", "FALSE") & "'" & If(bolReparatur, "", " OR Bilder_1.Reparatur IS NULL") & "))"
            End If

            If Not IsNothing(pstrPhotoSource) Then
                strSql &= " AND (Bilder_1.PhotoSource = @PhotoSource)"
            End If

            ' Parameters are attached to the adapter's SelectCommand and added only for the
            ' filters that are present, matching the placeholders appended above.
            Dim command As New SqlDataAdapter(strSql, conn)
            command.SelectCommand.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            If Not IsNothing(pstrPrjNr) Then
                command.SelectCommand.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
            End If
            If Not IsNothing(pstrPhotoSource) Then
                command.SelectCommand.Parameters.AddWithValue("@PhotoSource", pstrPhotoSource)
            End If

            stpDB.Start()
            command.Fill(ds)
            stpDB.Stop()

            ' Integer division gives whole seconds; for example, 2500 ms gives 2.
            Dim durationSecs = stpDB.ElapsedMilliseconds \ 1000

            conn.Close()
            conn = Nothing

            Return ds
        Catch ex As Exception
            conn?.Close()
            prefstrErrMsg = ex.Message
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex))
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads one picture's binary Image through a separate DataAccess bound to the web server
    ''' connection string. With pbolSprachnotiz True the flag must match exactly, and with False
    ''' rows with a NULL flag also match. Both a missing row and an error return an empty array, so
    ''' only prefstrErrMsg distinguishes them.
    ''' </summary>
    Public Shared Function GetDataBilderImage(pstrBildID As String, pbolSprachnotiz As Boolean, ByRef prefstrErrMsg As String) As Byte()
        prefstrErrMsg = ""
        Try
            Dim daEigeneWindDB As New DataAccess()
            daEigeneWindDB.ConnectionString = ConnectionStringWebServer
            daEigeneWindDB.DBType = DataAccess.EnumDBType.SQL

            Dim strSql As String = "select Image from Bilder where BildID=@BildID and (Sprachnotiz=@Sprachnotiz" & If(pbolSprachnotiz, ")", " or Sprachnotiz is null)")
            Dim parameters As New Dictionary(Of String, Object)
            parameters.Add("BildID", pstrBildID)
            parameters.Add("Sprachnotiz", pbolSprachnotiz)
            Dim data = daEigeneWindDB.DBScalar("", strSql, parameters)
            ' No matching row gives Nothing, which is returned as an empty array.
            If IsNothing(data) Then
                Return New Byte() {}
            Else
                Return DirectCast(data, Byte())
            End If
        Catch ex As Exception
            prefstrErrMsg = ex.Message
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex))
            Return New Byte() {}
        End Try
    End Function

#End Region

End Class
