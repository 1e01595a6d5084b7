' Pushes data collected by the app into two databases: the web server database, reached through
' direct SqlClient connections, and the local planning and import tables, reached through
' AppSettings.DataAccess. Imported time entries are turned into day notes in Plan.Zusatz_Info and
' placeholder rows in Plan.Projektdaten. Each of these methods first checks that its table exists
' and then compares against the rows already stored, so they can be run again over the same
' import. Other methods update photo-export counters, the DachApp status of a project, photo
' import records and global settings. The Async functions run existing synchronous methods through
' Task.Run so callers can await them.
Imports System.Data.SqlClient
Imports DataObjects
Imports EvdaVel.Shared.Web
Imports EvdaVel.Shared.Classes
Imports EvdaVel.Shared.Models
Imports EvdaVel.Shared.Enums
Imports EvdaVel.Synchro.SyncAction
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.Data.Repositories
Imports Common.VB.Enums
Imports Common.VB.Constants
Imports PhotoAppSynchro.EvdaVel.Synchro
Imports Telerik.Windows.Controls.Charting

Partial Public Class SynchroData

#Region "Statistik"

    ''' <summary>
    ''' Statistik-Records hochladen
    ''' </summary>
    ''' <param name="pStatistik"></param>
    Public Shared Function SetStatistik(pStatistik As List(Of DataObjects.PhotoStatistik)) As Boolean
        ' Opens one connection and reuses it for every record. There is no transaction, so each
        ' UPDATE commits on its own and records processed before an exception stay applied.
        Dim SQLConnection As SqlConnection = Nothing
        Try
            SQLConnection = New SqlConnection(ConnectionStringWebServer)
            SQLConnection.Open()
            For Each objPhotoStatistik As PhotoStatistik In pStatistik
                ' Adds the record's download count to the stored counter. For example,
                ' PhotosDownload 5 raises PhotoExport by 5 on the row whose GeräteID matches.
                Dim strSQLUpdate As String = "UPDATE Registrierung SET PhotoExport = PhotoExport + " & objPhotoStatistik.PhotosDownload.ToString &
                    " WHERE GeräteID = @GeraeteID"
                Dim sqlCommand As SqlCommand = New SqlCommand(strSQLUpdate, SQLConnection)
                ' A missing device ID is sent as an empty string instead of Nothing, so the
                ' parameter always has a value.
                sqlCommand.Parameters.AddWithValue("@GeraeteID", If(objPhotoStatistik.GeräteID, String.Empty))
                sqlCommand.ExecuteNonQuery()
            Next
            SQLConnection.Close()
            SQLConnection = Nothing
            Return True
        Catch ex As Exception
            ' On failure the connection is disposed, the error is shown in a dialog and False is
            ' returned; no exception reaches the caller.
            If SQLConnection IsNot Nothing Then SQLConnection.Dispose()
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        End Try
    End Function

#End Region ' Statistik

#Region "Zeitwerte & Co"

    ''' <summary>
    ''' Collects the distinct days and the remarks of the imported entries, grouped by project and
    ''' day, then inserts or extends one note row per project and day.
    ''' </summary>
    Public Shared Sub SynchroNotizenWinPlaner(plisZeitwerteImport As List(Of Zeitwert))

        ' Returns without doing anything when the planning database has no Zusatz_Info table.
        If AppSettings.DataAccess.GetTableExists("Plan", "Zusatz_Info") = False Then
            Return
        End If

        Dim listNotizenDatum As New List(Of String)
        Dim listNotizenText As New List(Of String)


        For Each objZeitwert As Zeitwert In plisZeitwerteImport

            ' Every imported entry contributes its day, even one without a remark, so the lookup
            ' below covers all imported days.
            If listNotizenDatum.IndexOf(objZeitwert.Beginn.ToString("dd.MM.yyyy")) < 0 Then
                listNotizenDatum.Add(objZeitwert.Beginn.ToString("dd.MM.yyyy"))
            End If

            If Not String.IsNullOrEmpty(objZeitwert.Bemerkung) Then

                ' Builds a key string of the form "PrjNr|dd.MM.yyyy|remark". The two fields before
                ' the remark identify the group, and the Split calls further down read them back
                ' by position.
                Dim strNeueBemerkung = objZeitwert.PrjNr & "|" & objZeitwert.Beginn.ToString("dd.MM.yyyy") & "|" & objZeitwert.Bemerkung

                If listNotizenText.Count = 0 Then
                    listNotizenText.Add(strNeueBemerkung)
                Else

                    Dim blnExists = False
                    Dim intIndex As Integer = 0
                    For Each strExistingText In listNotizenText      ' Notizen 
                        ' Looks for a collected entry with the same project and day. For example,
                        ' entries for project 100 on one day with remarks "A" and "B" end up as
                        ' one string "100|day|A" followed by a line break and "B".
                        If strExistingText.StartsWith(objZeitwert.PrjNr & "|" & objZeitwert.Beginn.ToString("dd.MM.yyyy")) Then
                            blnExists = True

                            ' A remark already contained in the collected text is not appended
                            ' again, so duplicate entries produce it only once.
                            If strExistingText.Contains(objZeitwert.Bemerkung) Then
                                Exit For
                            End If

                            ' A For Each variable cannot write back into the list, so the extended
                            ' text is stored through the tracked index.
                            strExistingText &= vbCrLf & objZeitwert.Bemerkung
                            listNotizenText(intIndex) = strExistingText
                            Exit For
                        End If
                        intIndex += 1
                    Next
                    If Not blnExists Then
                        listNotizenText.Add(strNeueBemerkung)
                    End If
                End If
            End If

        Next

        ' Notes are written only when at least one entry had a remark; with no remarks both the
        ' lookup and the writes are skipped.
        If listNotizenDatum.Count > 0 And listNotizenText.Count > 0 Then
            ' The data set for the collected days is loaded once and then filtered in memory for
            ' each note, instead of being queried once per note.
            Dim dsNotizen = GetDataPlanZusatzInfo(listNotizenDatum)
            Dim strPrjNr = String.Empty
            Dim strDatum = String.Empty
            Dim strNotizen = String.Empty

            For Each strNotizenText In listNotizenText

                strPrjNr = strNotizenText.Split("|"c)(0)
                strDatum = strNotizenText.Split("|"c)(1)
                ' Each note gets an import timestamp. The Contains check below compares only the
                ' remark text, so the same remark imported at another minute still matches.
                strNotizen = strNotizenText.Split("|"c)(2) & " (" & Date.Now.ToString("dd.MM.yy HH:mm") & ", Import aus Codex ZeitApp)"

                ' Datum is compared as text in "dd.MM.yyyy" form, which is the same format used to
                ' build the key.
                Dim drNotizeExisting = dsNotizen.Tables(0).Select("PrjNr = '" & strPrjNr & "' AND Datum = '" & strDatum & "'")

                If drNotizeExisting.Length = 0 Then

                    Dim parameterValues = New Dictionary(Of String, Object)
                    Dim strSQL = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") & " (Datum, Notizen, PrjNr) VALUES (@Datum, @Notizen, @PrjNr)"

                    Dim datum As Date
                    ' The day string is parsed with the current culture; if parsing fails, the
                    ' note is skipped without an error.
                    If Date.TryParse(strDatum, datum) Then
                        parameterValues.Add("Datum", datum)
                        parameterValues.Add("Notizen", strNotizen)
                        parameterValues.Add("PrjNr", strPrjNr)

                        AppSettings.DataAccess.DBNonQuery("Plan", strSQL, parameterValues)
                    End If
                Else
                    ' Only the first matching row is read and extended; the UPDATE below targets
                    ' every row with that project and day.
                    Dim strExisting = drNotizeExisting(0)("Notizen").ToString()
                    ' The remark text is already stored, so it is not appended a second time.
                    If strExisting.Contains(strNotizenText.Split("|"c)(2)) Then

                    Else

                        ' The new remark, with its import timestamp, goes on a new line below the
                        ' note text that is already stored.
                        strExisting &= vbCrLf & strNotizen
                        Dim parameterValues = New Dictionary(Of String, Object)
                        Dim strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") & " SET Notizen=@Notizen WHERE (PrjNr=@PrjNr AND Datum=@Datum)"

                        Dim datum As Date
                        If Date.TryParse(strDatum, datum) Then
                            parameterValues.Add("Notizen", strExisting)
                            parameterValues.Add("PrjNr", strPrjNr)
                            parameterValues.Add("Datum", datum)

                            AppSettings.DataAccess.DBNonQuery("Plan", strSQL, parameterValues)
                        End If
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Creates one Plan.Projektdaten row for each employee, project and day of the import that has
    ''' no Typ 0 row yet.
    ''' </summary>
    Public Shared Sub SynchroProjekteWinPlaner(plisZeitwerteImport As List(Of Zeitwert))
        If AppSettings.DataAccess.GetTableExists("Plan", "Projektdaten") = False Then
            Return
        End If

        Dim listZeitNummerPrjNr As New List(Of String)
        Dim listZeitDatumDistinct As New List(Of String)

        For Each objZeitwert As Zeitwert In plisZeitwerteImport
            If listZeitDatumDistinct.IndexOf(objZeitwert.Beginn.ToString("dd.MM.yyyy")) < 0 Then
                listZeitDatumDistinct.Add(objZeitwert.Beginn.ToString("dd.MM.yyyy"))
            End If
        Next

        ' The lookup runs only when there are imported entries. No rows are inserted when it
        ' reports failure through blnResult.
        If listZeitDatumDistinct.Count > 0 Then
            Dim blnResult = True
            Dim dsProjektdaten = GetDataPlanProjektDaten(listZeitDatumDistinct, blnResult)
            If blnResult Then
                For Each objZeitwert As Zeitwert In plisZeitwerteImport
                    Dim strDatum As String = objZeitwert.Beginn.ToString("dd.MM.yyyy")
                    ' The existing-row filter includes Reparatur and Typ 0, but the in-run key
                    ' below does not include Reparatur. So for two entries that differ only in
                    ' Reparatur, only the first one causes an insert in a single run.
                    Dim drExisting = dsProjektdaten.Tables(0).Select("PrjNr = '" & objZeitwert.PrjNr & "' AND Reparatur = '" & objZeitwert.Reparatur.ToString() & "' AND Typ = 0" &
                                                " AND Nummer = '" & objZeitwert.MitarbeiterNr & "' AND Datum = '" & strDatum & "'")
                    If drExisting.Length = 0 Then         ' Datensatz in Tabelle Plan.Projektdaten fehlt, anlegen

                        ' The key holds employee, project and day. Once such a combination has been
                        ' inserted in this run, it is not inserted again for later entries.
                        If listZeitNummerPrjNr.IndexOf(objZeitwert.MitarbeiterNr & "|" & objZeitwert.PrjNr & "|" & strDatum) < 0 Then
                            listZeitNummerPrjNr.Add(objZeitwert.MitarbeiterNr & "|" & objZeitwert.PrjNr & "|" & strDatum)
                            ' The new GUID fills the GUID column, while BZPGUID is written as an
                            ' empty string.
                            Dim strBZPGUID As String = Guid.NewGuid.ToString()

                            Dim parameterValues = New Dictionary(Of String, Object)
                            Dim strSQL As String = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Plan", "Projektdaten") & " " &
                                                "(GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur) VALUES " &
                                                "(@GUID, @PrjNr, @Datum, @FM_Index, @Nummer, @Dauer, @BL, @TL, @VM, @NM, @Typ, @BZPGUID, @Bezeichnung, @Reparatur)"
                            parameterValues.Add("GUID", strBZPGUID)
                            parameterValues.Add("PrjNr", objZeitwert.PrjNr)
                            ' The formatted day is converted back to a Date, which drops the time
                            ' of day of Beginn.
                            parameterValues.Add("Datum", CDate(strDatum))
                            parameterValues.Add("FM_Index", 0)
                            parameterValues.Add("Nummer", objZeitwert.MitarbeiterNr)
                            ' Fixed defaults are written for the new row: Dauer 3, both VM and NM
                            ' set, BL and TL cleared. Typ 0 matches the lookup filter, so a later
                            ' run finds this row and does not insert it again.
                            parameterValues.Add("Dauer", 3)
                            parameterValues.Add("BL", False)
                            parameterValues.Add("TL", False)
                            parameterValues.Add("VM", True)
                            parameterValues.Add("NM", True)
                            parameterValues.Add("Typ", 0)
                            parameterValues.Add("BZPGUID", "")
                            parameterValues.Add("Bezeichnung", "Import aus ZeitApp")
                            parameterValues.Add("Reparatur", objZeitwert.Reparatur)

                            AppSettings.DataAccess.DBNonQuery("Plan", strSQL, parameterValues)
                        End If

                    End If

                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Status DachApp eintragen
    ''' </summary>
    ''' <param name="pstrProtokollEintrag"></param>
    ''' <returns></returns>
    Public Shared Function UpdateDachAppStatus(ByRef pstrProtokollEintrag As String) As AppSettings.ReturnValues

        ' Derives the project number from AppSettings.PrjNr and sets or clears DachAppStatus on
        ' the matching web server project. The outcome is appended as a line to the protocol text
        ' passed by reference.
        Dim objSQLConnection As SqlConnection = Nothing
        Try
            Dim blnReparatur As Boolean = False
            Dim strPrjNr As String = String.Empty
            ' A leading "R" marks a repair project, so "R123" becomes "123" with Reparatur 'TRUE',
            ' and "P123" becomes "123" with 'FALSE'. Any other prefix leaves strPrjNr empty.
            If AppSettings.PrjNr.ToUpper.StartsWith("R") Then
                blnReparatur = True
                strPrjNr = AppSettings.PrjNr.Substring(1)
            Else
                If AppSettings.PrjNr.ToUpper.StartsWith("P") Then
                    strPrjNr = AppSettings.PrjNr.Substring(1)
                End If
            End If
            Dim strSQL As String = "UPDATE Projekte SET DachAppStatus = "
            ' The value "LEER", in any letter case, clears the status to NULL; in that case the
            ' @DachAppStatus parameter is added but not used in the statement.
            If String.Equals(AppSettings.DachAppStatus, "LEER", StringComparison.InvariantCultureIgnoreCase) Then
                strSQL &= "NULL"
            Else
                strSQL &= "@DachAppStatus"
            End If
            strSQL &= " WHERE (KundeNr = @KundeNr) AND (PrjNr = @PrjNr) AND (Reparatur = " & If(blnReparatur, "'TRUE'", "'FALSE'") & ")"

            objSQLConnection = New SqlConnection(ConnectionStringWebServer)
            objSQLConnection.Open()
            Dim sqlCommand As SqlCommand = New SqlCommand(strSQL, objSQLConnection)
            sqlCommand.Parameters.AddWithValue("@DachAppStatus", If(AppSettings.DachAppStatus, String.Empty))
            sqlCommand.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            sqlCommand.Parameters.AddWithValue("@PrjNr", strPrjNr)
            Dim intCount As Integer = sqlCommand.ExecuteNonQuery()
            ' Zero affected rows means no project matched customer, number and repair flag; this
            ' is reported as a missing project, not as an error.
            If intCount = 0 Then
                pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "Projekt: " & strPrjNr & " ist nicht vorhanden."
                Return AppSettings.ReturnValues.DachAppStatusPrjNrNotExist
            End If
            pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "DachApp-Status von Projekt: " & strPrjNr & " wurde erfolgreich aktualisiert."
            Return AppSettings.ReturnValues.DachAppStatusSuccess
        Catch ex As Exception
            ' A SQL or connection exception is recorded in the protocol and mapped to its own
            ' return value instead of being rethrown.
            pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "DachApp-Status SQL-Error: " & ex.Message
            Return AppSettings.ReturnValues.DachAppStatusSQLError
        Finally
            ' The Finally block closes the connection on every path, including the early return
            ' for a missing project.
            If Not IsNothing(objSQLConnection) Then
                If objSQLConnection.State = ConnectionState.Open Then
                    objSQLConnection.Close()
                    objSQLConnection = Nothing
                End If
            End If
        End Try
    End Function

#End Region ' Zeitwerte & Co

    ''' <summary>
    ''' Updates the photo import record whose file name matches pstrFileName when the first
    ''' character of each is ignored.
    ''' </summary>
    Public Shared Sub UpdateDataImportInfoBild(pstrFileName As String, pImportInfoBild As ImportInfoBild)

        Dim strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Velvelor", "ImportPhotoApp")
        strSQL &= " SET PrjNr=@PrjNr, PrjSuchbegriff=@PrjSuchbegriff, Reparatur=@Reparatur, KundeNr=@KundeNr, KundeName=@KundeName, ZusatzInfo=@ZusatzInfo, FileName=@FileName" &
            ", GeraeteName=@GeraeteName, Latitude=@Latitude, Longitude=@Longitude, ImportDatum=@ImportDatum, AufnahmeDatum=@AufnahmeDatum"
        strSQL &= " WHERE ("
        ' JET uses MID and other databases use SUBSTRING, which reads at most 1000 characters from
        ' position 2. For example, a search for "X1234.jpg" matches a stored "Y1234.jpg".
        If AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.JET Then
            strSQL &= "MID([FileName], 2) = @FileNameSearch"
        Else
            strSQL &= "SUBSTRING([FileName], 2, 1000) = @FileNameSearch"
        End If
        ' With an empty file name, rows whose FileName is NULL are updated as well.
        If String.IsNullOrEmpty(pstrFileName) Then
            strSQL &= " OR [FileName] IS NULL"
        End If
        strSQL &= ")"

        Dim parameterValues = New Dictionary(Of String, Object)
        parameterValues("PrjNr") = pImportInfoBild.PrjNr
        parameterValues("PrjSuchbegriff") = pImportInfoBild.PrjSuchbegriff
        parameterValues("Reparatur") = pImportInfoBild.Reparatur
        parameterValues("KundeNr") = pImportInfoBild.KundeNr
        parameterValues("KundeName") = pImportInfoBild.KundeName
        parameterValues("ZusatzInfo") = pImportInfoBild.ZusatzInfo
        parameterValues("FileName") = pImportInfoBild.FileName
        parameterValues("GeraeteName") = pImportInfoBild.GeraeteName
        parameterValues("Latitude") = pImportInfoBild.Latitude
        parameterValues("Longitude") = pImportInfoBild.Longitude
        parameterValues("ImportDatum") = pImportInfoBild.ImportDatum
        parameterValues("AufnahmeDatum") = pImportInfoBild.AufnahmeDatum
        ' The search value drops the first character in the same way as the column expression
        ' does, so both sides are compared from position 2.
        parameterValues("FileNameSearch") = Mid(pstrFileName, 2)

        AppSettings.DataAccess.DBNonQuery("Velvelor", strSQL, parameterValues)
    End Sub

#Region "XpertPlan-Allgemein"

    ''' <summary>
    ''' The error message is cleared first, so an empty prefstrErrMsg after the call means neither
    ''' the repository nor this method reported an error.
    ''' </summary>
    Public Shared Sub UpdateXPASGlobalEinstellungen(pEinst As XPASGlobalEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)

        prefstrErrMsg = ""
        Try
            Dim objRepXPASGlobalEinstellungen As New XPASGlobalEinstellungenRepository(AppSettings.DataAccess)
            ' When a property filter is given, its names are added to the repository's
            ' PropertiesFilter before Update runs with key 0.
            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(strProp As String)
                                           objRepXPASGlobalEinstellungen.PropertiesFilter.Add(strProp)
                                       End Sub)
            End If
            objRepXPASGlobalEinstellungen.Update(pEinst, 0, prefstrErrMsg)
        Catch ex As Exception
            ' Exceptions are turned into a message through ErrorHelper and are not rethrown.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Async methods cannot take ByRef parameters in Visual Basic, so the error message is passed
    ''' in a Ref wrapper. Its Value is handed to the synchronous method, which runs on the thread
    ''' pool.
    ''' </summary>
    Public Shared Async Function DeleteProjekteWebServerAsync(plisProjekteDeleteList As List(Of WebProjekt), pProgress As ProgressViewModel, pRefErrMsg As Ref(Of String)) As Task

        Await Task.Run(Sub() DeleteProjekteWebServer(plisProjekteDeleteList, pProgress, pRefErrMsg.Value))

    End Function

    ''' <summary>
    ''' Loads the project list on the thread pool; pbolIncludeKeinProjekt is passed through
    ''' unchanged.
    ''' </summary>
    Public Shared Async Function GetDataProjekteWebServerAsync(pbolIncludeKeinProjekt As Boolean, pRefErrMsg As Ref(Of String)) As Task(Of List(Of WebProjekt))

        Return Await Task.Run(Function() GetDataProjekteWebServer(pbolIncludeKeinProjekt, pRefErrMsg.Value))

    End Function

    ''' <summary>
    ''' The logo bytes are handed unchanged to the synchronous upload method on a thread-pool
    ''' thread.
    ''' </summary>
    Public Shared Async Function SetDataFirmenLogoWebServerAsync(parrFirmenLogo As Byte(), pRefErrMsg As Ref(Of String)) As Task

        Await Task.Run(Sub() SetDataFirmenLogoWebServer(parrFirmenLogo, pRefErrMsg.Value))

    End Function

#End Region ' XpertPlan-Allgemein

End Class
