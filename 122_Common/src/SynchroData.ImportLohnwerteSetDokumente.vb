' Moves data between the local databases reached through AppSettings.DataAccess, a web-server
' database opened directly with ConnectionStringWebServer, and the EvdaVel web service. Imported
' time values become wage rows, work-progress records are matched to existing rows and then
' inserted or updated, and document rows on the web server are replaced, flagged or registered for
' devices. Several methods report problems through a ByRef error string or a returned error code
' instead of throwing, so callers must check that output after each call. ImportLohnwerte fills
' the shared master-data caches in AppSettings when they are still empty, and later calls reuse
' those cached lists.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports Calvario.AbgleichLauncher
Imports Calvario.AbgleichLauncher.Contract
Imports EvdaVel.Shared.Enums
Imports EvdaVel.Shared.Models
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs
Imports Common.VB.Enums
Imports Common.VB.ExtensionMethods

Partial Public Class SynchroData

    ''' <summary>
    ''' Loads the settings record with key 0. A non-empty error text yields Nothing, while a missing
    ''' record yields a new default object, so callers can tell a failed read from settings that
    ''' were never stored.
    ''' </summary>
    Public Shared Function GeXWinArchivDMSGlobalEinstellungen(ByRef prefstrErrMsg As String) As XWinArchivDMSGlobalEinstellungen
        prefstrErrMsg = String.Empty
        Try
            ' The repository reports failure through prefstrErrMsg rather than by throwing, so the
            ' check below must come directly after this call.
            Dim oRet As XWinArchivDMSGlobalEinstellungen = New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(AppSettings.DataAccess).Get(0, prefstrErrMsg)

            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return Nothing
            End If

            If IsNothing(oRet) Then
                oRet = New XWinArchivDMSGlobalEinstellungen()
            End If

            Return oRet
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends to pstrProtokollEintrag rather than replacing it. Returns True even when employees
    ''' or wage types were missing; it returns False only when an exception is caught, and in that
    ''' case the scope is left without Complete being called.
    ''' </summary>
    Public Shared Function ImportLohnwerte(ByVal plisZeitwerteImport As List(Of Zeitwert),
                                     ByRef pstrProtokollEintrag As String) As Boolean
        Try
            Dim dtStartProjektKalender As DateTime = DateTime.Now
            ' Any value from another table throws, and the outer Catch turns that into False plus
            ' a protocol line. An empty list passes and writes nothing.
            If (plisZeitwerteImport.FirstOrDefault(Function(z) z.ZeitwertTabelle <> EnumZeitwertTabelle.Import) IsNot Nothing) Then
                Throw New ArgumentException("Die übergebenen Zeitwerte müssen aus der Tabelle Nachka_ZeitwertImport stammen.", "plisZeitwerte")
            End If

            ' The caches are loaded only when Nothing, so lists already held in AppSettings are
            ' reused as they are, even if the master data has changed since.
            If IsNothing(AppSettings.MitarbeiterStamm) Then
                AppSettings.MitarbeiterStamm = GetDataMitarbeiterStammdaten()
            End If
            If IsNothing(AppSettings.LohnartenStamm) Then
                AppSettings.LohnartenStamm = GetDataLohnarten(0)
            End If
            If IsNothing(AppSettings.ProjekteStamm) Then
                AppSettings.ProjekteStamm = GetDataProjekte()
            End If

            Dim ZeitwerteByMonthProjekte = New Dictionary(Of String, List(Of ProjektPosition))

            ' Collects each missing wage type number once, so the message after the loop lists it
            ' a single time however many rows used it.
            Dim lissLohnartenNrRejected As New List(Of String)

            ' All inserts share this scope, and Complete is called only after every row has been
            ' written.
            Using oScope As ITransactionScope = TransactionScopeFactory.CreateScope()

                For Each oZeitwertImport As Zeitwert In plisZeitwerteImport
                    ' An unknown wage type does not stop the row: it is still inserted, with
                    ' LohnartRecNr_1 left at 0.
                    Dim objLohnart As DataObjects.Lohnart = AppSettings.LohnartenStamm.Find(Function(l) l.Nummer = oZeitwertImport.LohnartNr)
                    Dim lngLohnartRecNr As Long = 0
                    If IsNothing(objLohnart) Then
                        If lissLohnartenNrRejected.IndexOf(oZeitwertImport.LohnartNr) < 0 Then
                            lissLohnartenNrRejected.Add(oZeitwertImport.LohnartNr)
                        End If
                    Else
                        lngLohnartRecNr = objLohnart.RecordNr
                    End If

                    Dim objMitarbeiter As Mitarbeiter = AppSettings.MitarbeiterStamm.Find(Function(m) m.Nummer = oZeitwertImport.MitarbeiterNr)

                    ' Rows for employees not found in master data are skipped entirely and only
                    ' noted in the protocol text.
                    If (IsNothing(objMitarbeiter) = False) Then
                        Dim olngMitarbeiterRecNr As String = objMitarbeiter.RecordNr.ToString

                        ' The date is rebuilt from its parts to drop seconds and milliseconds: a
                        ' Beginn of 14.03.2024 07:30:45 gives Datum 14.03.2024 00:00 and ZeitKommt
                        ' 14.03.2024 07:30:00.
                        Dim lngYear As Integer = DatePart(DateInterval.Year, oZeitwertImport.Beginn)
                        Dim lngMonth As Integer = DatePart(DateInterval.Month, oZeitwertImport.Beginn)
                        Dim lngDay As Integer = DatePart(DateInterval.Day, oZeitwertImport.Beginn)

                        Dim dtDatum As New Date(lngYear, lngMonth, lngDay)

                        Dim lngVonHour As Integer = DatePart(DateInterval.Hour, oZeitwertImport.Beginn)
                        Dim lngVonMinute As Integer = DatePart(DateInterval.Minute, oZeitwertImport.Beginn)

                        Dim lngBisYear As Integer = DatePart(DateInterval.Year, oZeitwertImport.Ende)
                        Dim lngBisMonth As Integer = DatePart(DateInterval.Month, oZeitwertImport.Ende)
                        Dim lngBisDay As Integer = DatePart(DateInterval.Day, oZeitwertImport.Ende)
                        Dim lngBisHour As Integer = DatePart(DateInterval.Hour, oZeitwertImport.Ende)
                        Dim lngBisMinute As Integer = DatePart(DateInterval.Minute, oZeitwertImport.Ende)

                        Dim dtVon As New Date(lngYear, lngMonth, lngDay, lngVonHour, lngVonMinute, 0)
                        ' dtBis takes its day from Ende and dtVon takes its day from Beginn, so a
                        ' shift ending after midnight keeps the later day for ZeitGeht.
                        Dim dtBis As New Date(lngBisYear, lngBisMonth, lngBisDay, lngBisHour, lngBisMinute, 0)

                        ' Hours are rounded to two decimals, with midpoints rounded away from
                        ' zero: 7.125 becomes 7.13.
                        Dim dblArbeitszeit As Double = Math.Round(oZeitwertImport.Arbeitszeit, 2, MidpointRounding.AwayFromZero)

                        ' Only slot 1 carries a wage type and hours; slots 2 to 10 are always
                        ' written as 0.
                        Dim strSQL As String = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnwerte") & " (Datum, PrjNr, MitarbeiterRecNr, Reparatur, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2, LohnartRecNr_3, Stunden_3, LohnartRecNr_4, Stunden_4, LohnartRecNr_5, Stunden_5, LohnartRecNr_6, Stunden_6, LohnartRecNr_7, Stunden_7, LohnartRecNr_8, Stunden_8, LohnartRecNr_9, Stunden_9, LohnartRecNr_10, Stunden_10, ZeitKommt, ZeitGeht, Taetigkeit2, ImpoZeitApp, PosSchluessel) VALUES (@Datum, @PrjNr, @MitarbeiterRecNr, @Reparatur, @LohnartRecNr_1, @Stunden_1, @LohnartRecNr_2, @Stunden_2, @LohnartRecNr_3, @Stunden_3, @LohnartRecNr_4, @Stunden_4, @LohnartRecNr_5, @Stunden_5, @LohnartRecNr_6, @Stunden_6, @LohnartRecNr_7, @Stunden_7, @LohnartRecNr_8, @Stunden_8, @LohnartRecNr_9, @Stunden_9, @LohnartRecNr_10, @Stunden_10, @ZeitKommt, @ZeitGeht, @Taetigkeit2, @ImpoZeitApp, @PosSchluessel)"

                        Dim dicParams = New Dictionary(Of String, Object)
                        dicParams.Add("Datum", dtDatum)
                        dicParams.Add("PrjNr", oZeitwertImport.PrjNr)
                        dicParams.Add("MitarbeiterRecNr", olngMitarbeiterRecNr)
                        dicParams.Add("Reparatur", oZeitwertImport.Reparatur)
                        dicParams.Add("LohnartRecNr_1", lngLohnartRecNr)
                        dicParams.Add("Stunden_1", dblArbeitszeit)
                        dicParams.Add("LohnartRecNr_2", 0)
                        dicParams.Add("Stunden_2", 0)
                        dicParams.Add("LohnartRecNr_3", 0)
                        dicParams.Add("Stunden_3", 0)
                        dicParams.Add("LohnartRecNr_4", 0)
                        dicParams.Add("Stunden_4", 0)
                        dicParams.Add("LohnartRecNr_5", 0)
                        dicParams.Add("Stunden_5", 0)
                        dicParams.Add("LohnartRecNr_6", 0)
                        dicParams.Add("Stunden_6", 0)
                        dicParams.Add("LohnartRecNr_7", 0)
                        dicParams.Add("Stunden_7", 0)
                        dicParams.Add("LohnartRecNr_8", 0)
                        dicParams.Add("Stunden_8", 0)
                        dicParams.Add("LohnartRecNr_9", 0)
                        dicParams.Add("Stunden_9", 0)
                        dicParams.Add("LohnartRecNr_10", 0)
                        dicParams.Add("Stunden_10", 0)
                        dicParams.Add("ZeitKommt", dtVon)
                        dicParams.Add("ZeitGeht", dtBis)
                        dicParams.Add("Taetigkeit2", oZeitwertImport.Tätigkeit)
                        ' ImpoZeitApp is always True for rows written here.
                        dicParams.Add("ImpoZeitApp", True)
                        dicParams.Add("PosSchluessel", oZeitwertImport.PosSchluessel)

                        AppSettings.DataAccess.DBNonQuery("Nachka", strSQL, dicParams)

                        ' Produces lines such as "Arbeitszeit: Name (42) - 14.03.24 (07:30-16:00)
                        ' - Projekt: 1234".
                        pstrProtokollEintrag += vbNewLine & "Arbeitszeit: " & objMitarbeiter.Name1 & " (" & objMitarbeiter.Nummer & ")" & " - " & oZeitwertImport.Beginn.ToString("dd.MM.yy") & " (" & oZeitwertImport.Beginn.ToString("HH:mm") & "-" & oZeitwertImport.Ende.ToString("HH:mm") & ")" & " - Projekt: " & oZeitwertImport.PrjNr
                    Else
                        pstrProtokollEintrag += vbNewLine & "Mitarbeiter mit der Nummer: " & oZeitwertImport.MitarbeiterNr & " liegt in den Stammdaten nicht (mehr) vor."
                    End If
                Next

                ' Reached only when the loop finished without an exception.
                oScope.Complete()
            End Using

            ' The dialog is shown only after the scope has been disposed, so the rows are already
            ' written while it waits for the user.
            If (lissLohnartenNrRejected.Count > 0) Then
                Dim strMsg As String = "Folgende Lohnarten wurden nicht gefunden:" + vbNewLine
                For Each lohnartNr In lissLohnartenNrRejected
                    strMsg += "Nummer: " + lohnartNr + vbNewLine
                Next
                strMsg += "Bitte überprüfen Sie die Lohnarten und übertragen Sie diese erneut an die ZeitApp (siehe Funktion: Mitarbeiter und Lohnarten an ZeitApp übertragen)"
                MessageBox.Show(strMsg, "fehlende Lohnarten...", MessageBoxButton.OK, MessageBoxImage.Error)
            End If

            Return True
        Catch ex As Exception
            ' Adds the error to the protocol and logs the full message; the caller sees only the
            ' False result.
            pstrProtokollEintrag += vbNewLine & "Fehler in Funktion: " & "ImportLohnwerte" & vbNewLine & "Fehlermeldung: " & ex.Message & ")"
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex))
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a Kolonnen row for the current customer on the web server. Errors are shown to the user
    ''' through CdMsgBox and not returned, so the caller cannot detect a failure. Appending
    ''' String.Empty turns Nothing into empty text rather than a database null.
    ''' </summary>
    Public Shared Sub InsertDataKolonneMitarbeiterWebServer(pstrKolonneNew As String)
        Dim oConn As SqlConnection = Nothing
        Try
            oConn = New SqlConnection(ConnectionStringWebServer)
            oConn.Open()

            Dim strSQL As String = "INSERT INTO Kolonnen (KundeNr, Bezeichnung) " &
                                   "VALUES (@KundeNr, @Bezeichnung)"

            Dim oCmd As New SqlCommand(strSQL, oConn)
            oCmd.Parameters.AddWithValue("@KundeNr", AppSettings.KundeNr & String.Empty)
            oCmd.Parameters.AddWithValue("@Bezeichnung", pstrKolonneNew & String.Empty)
            oCmd.ExecuteNonQuery()

            oConn.Close()
            ' After a normal close the variable is cleared, so the Dispose in Finally runs only
            ' when an exception came before this point.
            oConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            If Not IsNothing(oConn) Then
                oConn.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Inserts only when the BZP_Projekte table exists; otherwise nothing is written and
    ''' prefstrErrMsg stays empty. PrjBezeichnung is always empty and Aktiviert is always True.
    ''' </summary>
    Public Shared Sub InsertDataPlanBZPProjekte(pstrPrjNr As String, pstrSuchbegriff As String, pbolReparatur As Boolean, pstrKundeNr As String, pstrKunde As String, ByRef prefstrErrMsg As String)

        prefstrErrMsg = String.Empty

        Try
            If (AppSettings.DataAccess.GetTableExists("Plan", "BZP_Projekte") = True) Then

                Dim strSQL As String = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Plan", "BZP_Projekte") & "(PrjNr, PrjBezeichnung, Kunde, Suchbegriff, Aktiviert, Reparatur, KundenNr) " &
                                       "VALUES (@PrjNr, @PrjBezeichnung, @Kunde, @Suchbegriff, @Aktiviert, @Reparatur, @KundenNr)"

                Dim dicParams = New Dictionary(Of String, Object)
                dicParams.Add("PrjNr", pstrPrjNr)
                dicParams.Add("PrjBezeichnung", String.Empty)
                dicParams.Add("Kunde", pstrKunde)
                dicParams.Add("Suchbegriff", pstrSuchbegriff)
                dicParams.Add("Aktiviert", True)
                dicParams.Add("Reparatur", pbolReparatur)
                dicParams.Add("KundenNr", pstrKundeNr)

                AppSettings.DataAccess.DBNonQuery("Plan", strSQL, dicParams)
            End If

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logger.WriteEntry(prefstrErrMsg)
        End Try

    End Sub

    ''' <summary>
    ''' The flags limit MapFrom to public instance members declared on the type itself, leaving out
    ''' inherited ones.
    ''' </summary>
    Private Shared Sub MapRegistrierung(pSource As WebRegistrierung, oDest As DataObjects.Registrierung)
        oDest.MapFrom(pSource, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.DeclaredOnly)
    End Sub

    ''' <summary>
    ''' Removes double quotes, single quotes, Chr(180), backticks and percent signs; "50% O'Neil"
    ''' becomes "50 ONeil". A Nothing argument throws on the first Replace.
    ''' </summary>
    Public Shared Function RemoveSonderzeichen(pstrIn As String) As String
        pstrIn = pstrIn.Replace(Chr(34), String.Empty)
        pstrIn = pstrIn.Replace(Chr(39), String.Empty)
        pstrIn = pstrIn.Replace(Chr(180), String.Empty)

        pstrIn = pstrIn.Replace("`", String.Empty)
        pstrIn = pstrIn.Replace("%", String.Empty)

        RemoveSonderzeichen = pstrIn
    End Function


    ''' <summary>
    ''' Runs in two phases. First, each record with RecordNr 0 is looked up by its unique columns,
    ''' and a match adopts the existing RecordNr so it is updated instead of inserted twice. Second,
    ''' every record is inserted or updated inside one scope. A lookup error returns before anything
    ''' is written.
    ''' </summary>
    Public Shared Sub SetDataArbeitsfortschritte(plisArbeitsfortschritte As List(Of Arbeitsfortschritt), ByRef prefstrErrMsg As String)

        prefstrErrMsg = String.Empty

        Try
            Dim oArbeitsfortschrittRepository As New Common.VB.Data.Repositories.ArbeitsfortschrittRepository(AppSettings.DataAccess)

            Dim lissArbeitsfortschritteNeu As List(Of Common.VB.Data.Entities.Arbeitsfortschritt) = plisArbeitsfortschritte.Where(Function(zw) zw.RecordNr = 0).ToList

            If (lissArbeitsfortschritteNeu.Count > 0) Then
                For Each oArbeitsfortschritt As Common.VB.Data.Entities.Arbeitsfortschritt In lissArbeitsfortschritteNeu
                    Dim oNeu As Common.VB.Data.Entities.Arbeitsfortschritt = oArbeitsfortschritt
                    Dim oExist As Common.VB.Data.Entities.Arbeitsfortschritt = oArbeitsfortschrittRepository.GetByUniqueColumns(oNeu.Tagesdatum, oNeu.Reihenfolge, oNeu.PrjNr, oNeu.Variante, oNeu.PosSchluessel, prefstrErrMsg)
                    If (String.IsNullOrEmpty(prefstrErrMsg) = False) Then
                        Return
                    End If

                    If Not IsNothing(oExist) Then
                        ' oNeu and oArbeitsfortschritt point to the same object, so the RecordNr
                        ' set here is what the second loop sees.
                        oArbeitsfortschritt.RecordNr = oExist.RecordNr
                    End If
                    oNeu = Nothing
                Next
            End If

            ' An early Return on an insert or update error leaves the scope without Complete.
            Using oScope As ITransactionScope = TransactionScopeFactory.CreateScope()
                For Each oArbeitsfortschritt As Common.VB.Data.Entities.Arbeitsfortschritt In plisArbeitsfortschritte
                    If (oArbeitsfortschritt.RecordNr = 0) Then
                        oArbeitsfortschrittRepository.Insert(oArbeitsfortschritt, prefstrErrMsg)
                    Else
                        oArbeitsfortschrittRepository.Update(oArbeitsfortschritt, prefstrErrMsg)
                    End If
                    If (String.IsNullOrEmpty(prefstrErrMsg) = False) Then
                        Return
                    End If
                Next
                oScope.Complete()
            End Using
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logger.WriteEntry(prefstrErrMsg)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the listed existing documents by ID and then inserts a new Dokumente row with
    ''' ID_Projekt 0. The result is one of the ErrorCodes values, not a record ID.
    ''' </summary>
    Public Shared Function SetDataDokument(pstrDokuName As String, pDokuListExist As List(Of DataObjects.Dokument)) As Integer
        Dim oConn As SqlConnection = Nothing
        Dim oDataAdapter As New SqlDataAdapter

        Try
            oConn = New SqlConnection(ConnectionStringWebServer)

            oConn.Open()

            If pDokuListExist.Count > 0 Then
                Dim strSqlDeleteList As String = "DELETE FROM Dokumente WHERE"

                For Each oDokuDelete As DataObjects.Dokument In pDokuListExist
                    ' Each ID adds a condition followed by " OR "; the four characters at the end
                    ' are cut off below, so IDs 5 and 7 give "DELETE FROM Dokumente WHERE
                    ' ID_Dokument = 5 OR ID_Dokument = 7".
                    strSqlDeleteList = strSqlDeleteList & " ID_Dokument = " & oDokuDelete.ID_Dokument.ToString & " OR "
                Next

                strSqlDeleteList = strSqlDeleteList.Substring(0, strSqlDeleteList.Length - 4)
                Dim oCmd As New SqlCommand(strSqlDeleteList, oConn)
                oDataAdapter = New SqlDataAdapter(oCmd)
                oCmd.ExecuteNonQuery()
            End If

            Dim qry As String = "INSERT INTO Dokumente (ID_Projekt, DokuName, Bezeichnung, KundeNr) " &
                                "VALUES (" & 0 & ", @DokuName, @Bezeichnung, @KundeNr)"
            Dim cmd As New SqlCommand(qry, oConn)
            cmd.Parameters.AddWithValue("@DokuName", pstrDokuName & String.Empty)
            cmd.Parameters.AddWithValue("@Bezeichnung", AppSettings.Bezeichnung & String.Empty)
            cmd.Parameters.AddWithValue("@KundeNr", AppSettings.KundeNr & String.Empty)
            oDataAdapter = New SqlDataAdapter(cmd)
            cmd.ExecuteNonQuery()

            Return Common.ImportExportKlient.ErrorCodes.FileTransferOK
        Catch ex As SqlException
            Return Common.ImportExportKlient.ErrorCodes.DatabaseError
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex))
            Return Common.ImportExportKlient.ErrorCodes.WebServerError
        Finally
            ' The connection is closed only when it actually reached the Open state.
            If Not IsNothing(oConn) AndAlso (oConn.State = ConnectionState.Open) Then
                oConn.Close()
                oConn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Sets Aktualisierung to TRUE or FALSE for all given IDs in one statement. An empty list does
    ''' nothing. There is no Catch, so errors reach the caller after Finally closes the connection.
    ''' </summary>
    Public Shared Sub SetDataDokumentAktualisierung(plisDokumentIDs As List(Of Long), pbolAktualisierung As Boolean)
        Dim strSql As String
        Dim oConn As SqlConnection
        Dim oCmd As SqlCommand

        If (plisDokumentIDs.Count > 0) Then
            ' Dokumente auf Aktualisierung 'True' oder 'False' setzen
            strSql = "UPDATE Dokumente SET Aktualisierung='" & If(pbolAktualisierung = True, "TRUE", "FALSE") & "' WHERE ("
            For Each lngDokumentID As Long In plisDokumentIDs
                strSql = strSql & "ID_Dokument = " & lngDokumentID.ToString & " OR "
            Next
            ' IDs 3 and 9 give "WHERE (ID_Dokument = 3 OR ID_Dokument = 9)".
            strSql = strSql.Substring(0, strSql.Length - 4) & ")"

            oConn = New SqlConnection(ConnectionStringWebServer)

            Try
                oConn.Open()
                oCmd = New SqlCommand(strSql, oConn)
                oCmd.ExecuteNonQuery()
            Finally
                oConn.Close()
            End Try
            oConn = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Inserts a document row for the cloud project that matches AppSettings.PrjNr and, when a
    ''' device list is set, one registration row per device.
    ''' </summary>
    Public Shared Function SetDataDokumentUploadRegister(pstrDokuName As String) As Integer
        Dim oConn As SqlConnection = Nothing
        Dim oDataAdapter As New SqlDataAdapter

        Try
            oConn = New SqlConnection(ConnectionStringWebServer)
            oConn.Open()

            Dim strSql As String

            Dim strDokuName As String = pstrDokuName
            Dim strPrjNr As String
            Dim blnReparatur As Boolean = False
            ' A leading "R" in either case marks a repair. The first character is always dropped:
            ' "R1234" becomes repair "1234", and "P1234" becomes project "1234".
            If AppSettings.PrjNr.ToUpper.StartsWith("R") = True Then
                blnReparatur = True
            End If
            strPrjNr = AppSettings.PrjNr.Substring(1)

            ' The company number is read from the projects view or the repairs view, depending on
            ' the kind of project.
            Dim firmenNrProjekte = AppSettings.DataAccess.GetFirmenNrFromView("Projek")
            Dim firmenNrReparatur = AppSettings.DataAccess.GetFirmenNrFromView("Repara")
            Dim cloudFirmenNr = If(blnReparatur, firmenNrReparatur, firmenNrProjekte)
            Dim cloudProjektID = (New EvdaVel.ServiceClient.EvdaVelServiceClient).ProjekteGetProjektIDByPrjNr(AppSettings.KundeNr, cloudFirmenNr, strPrjNr, blnReparatur)

            ' An ID of 0 means no matching cloud project, so nothing is inserted and InvalidData
            ' is returned.
            If (cloudProjektID = 0) Then
                Return Common.ImportExportKlient.ErrorCodes.InvalidData
            End If

            ' Export is TRUE, ExportDatum is the current time as dd.MM.yyyy HH:mm and
            ' Aktualisierung is FALSE. Typ comes from DokuTyp when it is positive; otherwise it is
            ' NULL.
            strSql = "INSERT INTO Dokumente (ID_Projekt, DokuName, Bezeichnung, Export, ExportDatum, Aktualisierung, Typ) " &
                                "VALUES (" & cloudProjektID.ToString & ", @DokuName, @Bezeichnung, '" & "TRUE" & "', '" & Date.Now.ToString("dd.MM.yyyy HH:mm") & "', '" & "FALSE" & "', "
            If AppSettings.DokuTyp > 0 Then
                strSql = strSql & AppSettings.DokuTyp.ToString
            Else
                strSql = strSql & "NULL"
            End If
            strSql = strSql & ")"

            Dim oCmd As New SqlCommand(strSql, oConn)
            oCmd.Parameters.AddWithValue("@DokuName", strDokuName & String.Empty)
            oCmd.Parameters.AddWithValue("@Bezeichnung", AppSettings.Bezeichnung & String.Empty)
            oDataAdapter = New SqlDataAdapter(oCmd)
            oCmd.ExecuteNonQuery()


            If String.IsNullOrEmpty(AppSettings.DeviceList) = False Then
                ' The new document's ID is taken as the highest ID for this project, queried right
                ' after the insert.
                strSql = "SELECT MAX(ID_Dokument) as MaxID FROM Dokumente WHERE ID_Projekt = " & cloudProjektID.ToString
                oCmd = New SqlCommand(strSql, oConn)
                Dim oDataAdapterX As New SqlDataAdapter(oCmd)
                Dim oDS As New DataSet
                oDataAdapterX.Fill(oDS)

                Dim lngNewDocID As Long = 0

                If oDS.Tables(0).Rows.Count > 0 Then
                    lngNewDocID = Common.VB.Classes.DataAccess.CLng(oDS.Tables(0).Rows(0).Item("MaxID"))
                End If

                ' DeviceList is pipe-separated: "A|B" gives two registration rows, and an empty
                ' segment such as a trailing "|" gives a row with an empty device ID.
                Dim arrDeviceIDs() As String = AppSettings.DeviceList.Split("|"c)
                Dim i As Integer
                For i = 0 To arrDeviceIDs.Length - 1
                    Dim strDeviceId As String = arrDeviceIDs(i)

                    strSql = "INSERT INTO DokumenteRegistrierung (ID_Dokument, GeräteID) " &
                         "VALUES (" & lngNewDocID.ToString & ", @GeraeteID)"
                    oCmd = New SqlCommand(strSql, oConn)
                    oCmd.Parameters.AddWithValue("@GeraeteID", strDeviceId & String.Empty)
                    oDataAdapter = New SqlDataAdapter(oCmd)
                    oCmd.ExecuteNonQuery()
                Next
            End If


            Return Common.ImportExportKlient.ErrorCodes.FileTransferOK
        Catch ex As SqlException
            Return Common.ImportExportKlient.ErrorCodes.DatabaseError
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex))
            Return Common.ImportExportKlient.ErrorCodes.WebServerError
        Finally
            If Not IsNothing(oConn) AndAlso (oConn.State = ConnectionState.Open) Then
                oConn.Close()
                oConn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Replaces the customer's logo on the web service. A Nothing array throws and is caught, so it
    ''' ends as an error text. Without an internet connection only the message is set and nothing is
    ''' deleted.
    ''' </summary>
    Public Shared Sub SetDataFirmenLogoWebServer(parrFirmenLogo() As Byte, ByRef prefstrErrMsg As String)
        prefstrErrMsg = String.Empty

        Try

            If parrFirmenLogo Is Nothing Then
                Throw New ArgumentNullException(NameOf(parrFirmenLogo))
            End If

            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return
            End If

            Dim oClient As New EvdaVel.ServiceClient.EvdaVelServiceClient

            ' All existing logos are deleted before the new one is inserted; if the insert then
            ' fails, the delete stays in effect and only the error text is set.
            oClient.KundeLogoDeleteAll(AppSettings.KundeNr)

            ' Id 0 is passed for the new logo record.
            Dim oLogo = New EvdaVel.Shared.Models.WebKundeLogo() With {.Id = 0, .KundeNr = AppSettings.KundeNr, .Logo = parrFirmenLogo}
            oClient.KundeLogoInsert(oLogo)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logger.WriteEntry(prefstrErrMsg)
        End Try
    End Sub

End Class
