' Copies master data from the local application to a remote store and records imported photo and
' document info in local repositories. Remote writes go one of two ways: through the
' EvdaVelServiceClient delete and insert calls, or through SqlCommands on a SqlConnection opened
' with ConnectionStringWebServer. Most list methods replace data rather than merge it: they first
' remove the customer's or firm's rows, then insert the current list. If an insert throws, the
' deleted rows stay deleted and only the earlier inserts remain. AppSettings is the shared state:
' KundeNr scopes every remote row, DataAccess supplies firm numbers and table names, and
' BetaZeitAppMdf chooses between firm-scoped and customer-wide deletes. Failures come back as a
' ByRef message string, a Returncode value or a CdMsgBox dialog, depending on the method.
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports System.IO
Imports System.Reflection
Imports System.Transactions
Imports System.Xml.Linq
Imports EvdaVel.ServiceClient
Imports EvdaVel.Synchro
Imports Common.VB.Classes.SqlServerHelper
Imports System.Data.SqlClient
Imports EvdaVel.Shared.Models
Imports System.Diagnostics

Partial Public Class SynchroData

   ''' <summary>
   ''' Replaces the customer's remote device-to-employee assignments with the given pairs. The firm
   ''' number read from the "SMitarb" view drives both the scoped delete and the FirmenNr of each
   ''' inserted row.
   ''' </summary>
   Public Shared Sub SetDataGeräteMitarbeiterWebServer(plisGeraeteMitarbeiter As List(Of (GeraeteName As String, MitarbeiterNr As String)), ByRef prefstrErrMsg As String)

      prefstrErrMsg = ""

      Try

         ' The connection check comes before any delete, so when offline the remote assignments
         ' are left untouched and only the message is set.
         If Not INetConHelper.IsInternetConnectionAvailable() Then
            prefstrErrMsg = "Keine Internetverbindung"
            Return
         End If

         Dim lngFirmenNr As Integer = AppSettings.DataAccess.GetFirmenNrFromView("SMitarb")

         Dim EvdaVelService As New EvdaVel.ServiceClient.EvdaVelServiceClient
         ' With BetaZeitAppMdf set, only rows for this firm number are removed. Otherwise every
         ' assignment for KundeNr is removed, whatever its firm.
         If AppSettings.BetaZeitAppMdf Then
            EvdaVelService.GeraetMitarbeiterDeleteByFirmenNr(AppSettings.KundeNr, lngFirmenNr)
         Else
            EvdaVelService.GeraetMitarbeiterDeleteAll(AppSettings.KundeNr)
         End If

         Dim sqlConnWebServer As New SqlConnection(ConnectionStringWebServer)

         For Each tupel In plisGeraeteMitarbeiter
            ' Pairs with an empty or Nothing device name or employee number are skipped without a
            ' message. For example, ("Tablet1", "") inserts nothing. IsNullOrEmpty accepts
            ' Nothing, so evaluating both operands is harmless here.
            If Not String.IsNullOrEmpty(tupel.GeraeteName) And
               Not String.IsNullOrEmpty(tupel.MitarbeiterNr) Then

               Dim GeraeteMitarbeiter As New WebGeraetMitarbeiter With {
                   .FirmenNr = lngFirmenNr,
                   .GeräteID = tupel.GeraeteName,
                   .KundeNr = AppSettings.KundeNr,
                   .MitarbeiterNr = tupel.MitarbeiterNr
               }

               ' This is one service call per pair. An exception ends the loop, is turned into
               ' prefstrErrMsg by the Catch and is logged, so the pairs before it stay inserted.
               EvdaVelService.GeraetMitarbeiterInsert(GeraeteMitarbeiter)
            End If
         Next

      Catch ex As Exception
         ' plainn --> do not show messages
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
         Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
      End Try

   End Sub

   ''' <summary>
   ''' Writes each imported photo's metadata to the local repository, then purges records older than
   ''' six months. Repository errors are rethrown as exceptions that this method does not catch: the
   ''' first failure stops the loop, and the purge does not run.
   ''' </summary>
   Public Shared Sub SetDataImportInfoBilder(pImportInfoBilder As List(Of DataObjects.ImportInfoBild))

      Dim strErrMessage As String = ""
      Dim rep As New VelvelorImportPhotoAppRepository(AppSettings.DataAccess)
      For Each lngImportInfoBild In pImportInfoBilder
         ' A Nothing file name becomes "" so that StartsWith can be called without failing.
         Dim strFileName As String = If(lngImportInfoBild.FileName, "")
         ' Paths under DokuPath are stored relative to it. For example, DokuPath "D:\Doku\" with
         ' FileName "D:\Doku\P1\a.jpg" stores "P1\a.jpg". Paths outside DokuPath, or differing in
         ' letter case, are stored whole.
         If strFileName.StartsWith(AppSettings.DokuPath) Then
            strFileName = strFileName.Substring(AppSettings.DokuPath.Length)
         End If
         Dim dataInfoBild = New VelvelorImportPhotoApp With {
                     .PrjNr = lngImportInfoBild.PrjNr,
                     .PrjSuchbegriff = lngImportInfoBild.PrjSuchbegriff,
                     .Reparatur = lngImportInfoBild.Reparatur,
                     .KundeNr = lngImportInfoBild.KundeNr,
                     .KundeName = lngImportInfoBild.KundeName,
                     .ZusatzInfo = lngImportInfoBild.ZusatzInfo,
                     .FileName = strFileName,
                     .GeraeteName = lngImportInfoBild.GeraeteName,
                     .Latitude = lngImportInfoBild.Latitude,
                     .Longitude = lngImportInfoBild.Longitude,
                     .ImportDatum = lngImportInfoBild.ImportDatum,
                     .AufnahmeDatum = lngImportInfoBild.AufnahmeDatum
                     }

         rep.Insert(dataInfoBild, strErrMessage)
         If (Not String.IsNullOrEmpty(strErrMessage)) Then
            Throw New Exception(strErrMessage)
         End If
      Next

      Const intKeepVorZeitraum As Integer = -6
      ' The cutoff is today minus six calendar months. DateAdd clamps a day-of-month that does not
      ' exist in the target month to that month's last day.
      Dim dtKeepDate As Date = DateAdd(DateInterval.Month, intKeepVorZeitraum, Date.Today)

      ' Runs after every insert has succeeded, so newly added rows are written before the
      ' import-period delete uses dtKeepDate as its cutoff.
      rep.DeleteByImportZeitraum(Nothing, dtKeepDate, strErrMessage)
      If (Not String.IsNullOrEmpty(strErrMessage)) Then
         Throw New Exception(strErrMessage)
      End If

   End Sub

   ''' <summary>
   ''' Same pattern as SetDataImportInfoBilder, but for documents. Entries without
   ''' FullDokuNameArchiv are skipped, and each stored ImportDatum is the time of this call rather
   ''' than a value from the input.
   ''' </summary>
   Public Shared Sub SetDataImportInfoDokus(pImportInfoDokus As List(Of DataObjects.Dokument))

      Dim strErrMessage As String = ""
      Dim rep As New VelvelorImportDokuAppRepository(AppSettings.DataAccess)
      For Each lngImportInfoDoku In pImportInfoDokus
         If Not String.IsNullOrEmpty(lngImportInfoDoku.FullDokuNameArchiv) Then
            Dim strName = lngImportInfoDoku.FullDokuNameArchiv
            ' Strips the DokuPath prefix in the same way as the photo import, so stored names are
            ' relative when they lie under that folder.
            If strName.StartsWith(AppSettings.DokuPath) Then
               strName = strName.Substring(AppSettings.DokuPath.Length)
            End If
            Dim dataInfoDoku = New VelvelorImportDokuApp With {
                        .PrjNr = lngImportInfoDoku.PrjNr,
                        .PrjSuchbegriff = lngImportInfoDoku.Suchbegriff,
                        .Reparatur = lngImportInfoDoku.Reparatur,
                        .FileName = strName,
                        .ImportDatum = DateTime.Now,
                        .DokuBezeichnung = lngImportInfoDoku.Bezeichnung
                        }

            rep.Insert(dataInfoDoku, strErrMessage)
            If (Not String.IsNullOrEmpty(strErrMessage)) Then
               Throw New Exception(strErrMessage)
            End If
         End If
      Next

      Const intKeepVorZeitraum As Integer = -6
      Dim dtKeepDate As Date = DateAdd(DateInterval.Month, intKeepVorZeitraum, Date.Today)

      rep.DeleteByImportZeitraum(Nothing, dtKeepDate, strErrMessage)
      If (Not String.IsNullOrEmpty(strErrMessage)) Then
         Throw New Exception(strErrMessage)
      End If

   End Sub

   ''' <summary>
   ''' eingelesene und geprüfte Aktivitätenliste in Tabelle ActivityList speichern
   ''' </summary>
   ''' <returns>Returncode</returns>
   Public Shared Function SetDataKatalogUpload() As Integer

      ' Declared outside the Try so the Finally block can close the connection whatever the exit
      ' path.
      Dim conn As SqlConnection = Nothing

      Try
         Dim strOwner As String = AppSettings.KundeNr
         Dim eReturncode As Returncode
         ' A missing file returns a code before any connection is opened.
         If Not File.Exists(AppSettings.XML) Then
            eReturncode = Returncode.KatalogXmlDateiNichtGefunden
            Return eReturncode
         End If

         Dim xDoc As XDocument
         Dim strActivityHead As String
         Try
            ' Any parse or I/O failure maps to KatalogXmlNichtLesbar rather than reaching the
            ' outer Catch.
            xDoc = XDocument.Load(AppSettings.XML)
         Catch ex As Exception
            eReturncode = Returncode.KatalogXmlNichtLesbar
            Return eReturncode
         End Try

         If IsNothing(xDoc) Then
            eReturncode = Returncode.KatalogXmlNichtLesbar
            Return eReturncode
         End If

         ' XDocument.ToString produces the indented element tree without the XML declaration. That
         ' text is what gets stored in the XML column.
         strActivityHead = xDoc.ToString

         conn = New SqlConnection(ConnectionStringWebServer)
         conn.Open()

         ' The next ID is taken from MAX(ID) over the whole table, across all owners, not just
         ' this owner's rows.
         Dim comm As New SqlCommand("SELECT MAX(ID) as MaxID FROM ActivityList", conn)
         Dim da As New SqlDataAdapter(comm)
         Dim ds As New DataSet

         da.Fill(ds)

         Dim lngNewID As Long = 0

         ' MAX returns one row even on an empty table, with a NULL value, so the NULL is left to
         ' DataAccess.CLng. For example, a current maximum of 41 gives a new ID of 42.
         If ds.Tables(0).Rows.Count > 0 Then
            lngNewID = DataAccess.CLng(ds.Tables(0).Rows(0)("MaxID"))
         End If

         lngNewID = lngNewID + 1

         comm = New SqlCommand
         comm.Connection = conn
         comm.CommandText = "INSERT INTO ActivityList (ID, Owner, XML, LastChanged) VALUES (" & "@ID, @Owner, @XML, @LastChanged" & ")"
         With comm
            .Parameters.Add("@ID", SqlDbType.Int).Value = lngNewID
            .Parameters.Add("@Owner", SqlDbType.NVarChar).Value = strOwner
            .Parameters.Add("@XML", SqlDbType.NVarChar).Value = strActivityHead
            .Parameters.Add("@LastChanged", SqlDbType.DateTime).Value = Date.Now
            Try
               ' Azure DB Failure:
               ' Azure SQL DB is scaling - replication can cause temporary failures.
               ' 10928 error number - The limit for the resource utilization 
               ' has been exceeded. The resource consumption in the elastic pool 
               ' is temporary too high, causing degradation in the performance 
               ' of other databases within the same elastic pool.
               ' Reduce the load on the elastic pool. Consider scaling the 
               ' elastic pool to a higher tier
               .ExecuteNonQuery()
            Catch ex As Exception
               ' If the insert fails, the method returns here. The delete below never runs, so
               ' this owner's previous catalog rows are kept.
               eReturncode = Returncode.KatalogImportFailed
               Return eReturncode
            End Try
         End With

         comm = New SqlCommand
         comm.Connection = conn
         ' Runs only after the new row exists. It removes this owner's older rows so only the
         ' newest catalog stays; other owners' rows with smaller IDs are untouched.
         comm.CommandText = "DELETE FROM ActivityList WHERE Owner = @Owner AND ID < @ID"
         comm.Parameters.Add("@Owner", SqlDbType.NVarChar).Value = strOwner
         comm.Parameters.Add("@ID", SqlDbType.Int).Value = lngNewID
         comm.ExecuteNonQuery()

         eReturncode = Returncode.KatalogImportErfolgreich
         Return eReturncode
      Catch ex As Exception
         ' web service not available
         Dim eReturncode As Returncode
         ' Any other exception, such as failing to open the connection, the MAX query or the
         ' delete, is reported as KatalogImportDbNichtGefunden.
         eReturncode = Returncode.KatalogImportDbNichtGefunden
         Return eReturncode
      Finally
         ' Finally also runs after each Return inside the Try, so an opened connection is closed
         ' on every path.
         If Not IsNothing(conn) AndAlso conn.State = ConnectionState.Open Then
            conn.Close()
            conn = Nothing
         End If
      End Try

   End Function

   ''' <summary>
   ''' Rebuilds a crew's membership: it deletes all rows for the crew ID, then inserts one row per
   ''' employee. Errors show a message box and the method returns nothing. A failure between the
   ''' delete and the last insert leaves a partial membership.
   ''' </summary>
   Public Shared Sub SetDataKolonneMitarbeiterWebServer(plngIDKolonne As Long, KolonneMitarbeiter As List(Of DataObjects.Mitarbeiter))

      Dim conn As SqlConnection = Nothing
      Try
         conn = New SqlConnection(ConnectionStringWebServer)

         conn.Open()

         Dim sqlDelete As String
         Dim cmdDelete As SqlCommand
         ' The ID is a Long formatted into the SQL text rather than passed as a parameter.
         sqlDelete = "DELETE FROM KolonneMitarbeiter WHERE ID_Kolonne = " & plngIDKolonne.ToString
         cmdDelete = New SqlCommand(sqlDelete, conn)
         cmdDelete.ExecuteNonQuery()

         For Each item As DataObjects.Mitarbeiter In KolonneMitarbeiter
            Dim sql As String
            Dim cmd As SqlCommand

            ' Both IDs are concatenated as plain numbers. For example, crew 7 and employee 12 give
            ' VALUES (7, 12).
            sql = "INSERT INTO KolonneMitarbeiter (ID_Kolonne, ID_Mitarbeiter) VALUES (" & plngIDKolonne.ToString & ", " & item.ID_Mitarbeiter.ToString & ")"
            cmd = New SqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
         Next

         conn.Close()
         conn = Nothing

      Catch ex As Exception
         If conn IsNot Nothing Then conn.Close()
         CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try

   End Sub

   ''' <summary>
   ''' Updates only an existing Konfiguration row for KundeNr. If no such row exists, the UPDATE
   ''' affects nothing and no row is created.
   ''' </summary>
   Public Shared Sub SetDataKonfigurationWebServer(pKonfig As TeltaLiaCloudArbeitszeitKonfig)

      Dim strUpdate As String = String.Empty
      Dim conn As SqlConnection = Nothing

      Try
         conn = New SqlConnection(ConnectionStringWebServer)
         conn.Open()

         ' GPSTrackingInterval is written into the SQL as its numeric text, and ProjektDelete as
         ' the literal 'TRUE' or 'FALSE'. The other values are parameters.
         strUpdate = "UPDATE Konfiguration " &
                         "SET " &
                             "ZeitLock = @ZeitLock, " &
                             "GPSTrackingInterval = " & pKonfig.GPSTrackingInterval.ToString & ", " &
                             "AdresseGPS = @AdresseGPS, " &
                             "ProjektDelete = " & If(pKonfig.ProjektDelete = True, "'TRUE'", "'FALSE'") & " " &
                         "WHERE KundeNr = @KundeNr"

         Dim cmd As New SqlCommand(strUpdate, conn)
         ' ZeitLock is sent as the text from its ToString, not in its native type.
         cmd.Parameters.AddWithValue("@ZeitLock", pKonfig.ZeitLock.ToString)
         cmd.Parameters.AddWithValue("@AdresseGPS", If(pKonfig.AdresseGPS, ""))
         cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
         cmd.ExecuteNonQuery()

         conn.Close()
         conn = Nothing

      Catch ex As Exception
         If conn IsNot Nothing Then conn.Close()
         CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try

   End Sub

   ''' <summary>
   ''' Inserts or updates the working-time configuration for a given firm through the repository,
   ''' using a separate DataAccess instance.
   ''' </summary>
   Public Shared Sub UpdateOrInsertArbZeitKonfig(pKonfig As TeltaLiaCloudArbeitszeitKonfig, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing, Optional pintFirmenNr As Integer = Nothing)

      prefstrErrMsg = ""

      Try

         ' A separate DataAccess is built so FirmenNr can be set without assigning to
         ' AppSettings.DataAccess. MapFrom copies only public instance members declared on
         ' DataAccess itself.
         Dim dataAccessSpecificMdf = New DataAccess
         dataAccessSpecificMdf.MapFrom(AppSettings.DataAccess, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
         ' An omitted Integer argument is 0, and comparing it with Nothing tests for 0. So both
         ' omitting the argument and passing 0 fall back to the application's firm number.
         dataAccessSpecificMdf.FirmenNr = If(pintFirmenNr = Nothing, AppSettings.DataAccess.FirmenNr, pintFirmenNr)

         Dim repKonfig = New TeltaLiaCloudArbeitszeitKonfigRepository(dataAccessSpecificMdf)

         ' An error while reading ends the method before anything is written, with the message
         ' left in prefstrErrMsg.
         Dim dbKonfig = repKonfig.Get(prefstrErrMsg)
         If Not String.IsNullOrEmpty(prefstrErrMsg) Then
            Return
         End If

         If Not IsNothing(plisPropFilter) Then
            ' Filter names are added to repKonfig.PropertiesFilter before Insert or Update runs,
            ' so they apply to both branches.
            plisPropFilter.ForEach(Sub(x) repKonfig.PropertiesFilter.Add(x))
         End If

         If IsNothing(dbKonfig) Then
            '' Insert
            repKonfig.Insert(pKonfig, prefstrErrMsg)
         Else
            '' Update
            pKonfig.RecordNr = dbKonfig.RecordNr
            ' The caller's pKonfig receives the stored RecordNr before the update, so the change
            ' targets the existing record and stays visible to the caller.
            repKonfig.Update(pKonfig, prefstrErrMsg)
         End If

      Catch ex As Exception
         ' plainn --> do not show messages
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

   End Sub

   ''' <summary>
   ''' Creates a wage type locally and then mirrors it remotely. It returns True only if both sides
   ''' succeed. On any exception it returns False, and local changes already made are not undone.
   ''' </summary>
   Public Shared Function SetDataLohnartenVelveLorWebserverNeu(pstrNummer As String, pstrBezeichnung As String, pbolStundenNichtRechnen As Boolean, pintLohnartTyp As Integer, pbolIsDefault As Boolean) As Boolean

      Dim dict As New Dictionary(Of String, Object)
      Dim conn As SqlConnection = Nothing
      Try

         Dim strsql As String
         ' Keeps at most one default: a new default clears IsDefault on every local row, since
         ' this UPDATE has no WHERE. A typed entry instead clears LohnartTyp on rows holding the
         ' same type.
         If pbolIsDefault Then
            strsql = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " set IsDefault=@IsDefault"
            dict.Add("IsDefault", False)
         Else
            strsql = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " set LohnartTyp=@LohnartTyp WHERE LohnartTyp=@LohnartTyp2"
            ' For example, with pintLohnartTyp 3, rows whose LohnartTyp is 3 get their type set
            ' from the Nothing parameter value, leaving the new row as the only one of type 3.
            dict.Add("LohnartTyp", Nothing)
            dict.Add("LohnartTyp2", pintLohnartTyp)
         End If
         AppSettings.DataAccess.DBNonQuery("Nachka", strsql, dict)

         ' Neue Lohnart einfügen
         strsql = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " (Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn, StundenNichtRechnen, Reihenfolge, LohnartTyp, IsDefault) VALUES " &
                  "(@Nummer, @Bezeichnung, @Faktor, @Festbetrag, @ExportLohn, @StundenNichtRechnen, @Reihenfolge, @LohnartTyp, @IsDefault)"

         dict = New Dictionary(Of String, Object)
         dict.Add("Nummer", pstrNummer)
         dict.Add("Bezeichnung", pstrBezeichnung)
         ' Faktor 100, Festbetrag 0, ExportLohn False and Reihenfolge 999 are fixed for every new
         ' wage type. Only the number, name, hour flag, type and default flag come from the
         ' caller.
         dict.Add("Faktor", 100)
         dict.Add("Festbetrag", 0)
         dict.Add("ExportLohn", False)
         dict.Add("StundenNichtRechnen", pbolStundenNichtRechnen)
         dict.Add("Reihenfolge", 999)
         ' Locally a default wage type is stored with LohnartTyp 0, while the remote insert below
         ' writes NULL for it.
         dict.Add("LohnartTyp", If(pbolIsDefault, 0, pintLohnartTyp))
         dict.Add("IsDefault", pbolIsDefault)

         ' IsDefault Field added in actual version
         Try
            AppSettings.DataAccess.DBNonQuery("Nachka", strsql, dict)
         Catch ex As Exception
            ' The insert is retried without IsDefault only when Err.Number is 5; any other error
            ' is rethrown, so the method returns False and the cloud step is skipped.
            If Err.Number = 5 Then

               ' Fallback insert without the IsDefault column, with the same values as the first
               ' attempt otherwise.
               strsql = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " (Nummer, Bezeichnung, Faktor, Festbetrag, ExportLohn, StundenNichtRechnen, Reihenfolge, LohnartTyp) VALUES " &
                        "(@Nummer, @Bezeichnung, @Faktor, @Festbetrag, @ExportLohn, @StundenNichtRechnen, @Reihenfolge, @LohnartTyp)"

               dict = New Dictionary(Of String, Object)
               dict.Add("Nummer", pstrNummer)
               dict.Add("Bezeichnung", pstrBezeichnung)
               dict.Add("Faktor", 100)
               dict.Add("Festbetrag", 0)
               dict.Add("ExportLohn", False)
               dict.Add("StundenNichtRechnen", pbolStundenNichtRechnen)
               dict.Add("Reihenfolge", 999)
               dict.Add("LohnartTyp", If(pbolIsDefault, 0, pintLohnartTyp))

               AppSettings.DataAccess.DBNonQuery("Nachka", strsql, dict)
            Else
               Throw
            End If
         End Try

         ' The remote step runs only after the local insert has succeeded, and it repeats the same
         ' clear-then-insert rule scoped to KundeNr.
         conn = New SqlConnection(ConnectionStringWebServer)
         conn.Open()
         If pbolIsDefault Then
            strsql = "UPDATE Lohnarten SET IsDefault = 'FALSE' WHERE (KundeNr = @KundeNr)"
         Else
            strsql = "UPDATE Lohnarten SET LohnartTyp = NULL WHERE (LohnartTyp = " & pintLohnartTyp.ToString & " AND KundeNr = @KundeNr)"
         End If
         Dim cmd = New SqlCommand(strsql, conn)
         cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
         cmd.ExecuteNonQuery()

         strsql = "INSERT INTO Lohnarten (KundeNr, Nummer, Bezeichnung, IsDefault, LohnartTyp) VALUES ("
         ' For example, pbolIsDefault False with type 3 yields VALUES (@KundeNr, @Nummer,
         ' @Bezeichnung, 'FALSE', 3). A default entry yields 'TRUE' and NULL.
         strsql = strsql & "@KundeNr, @Nummer, @Bezeichnung, " & If(pbolIsDefault, "'TRUE'", "'FALSE'")
         strsql = strsql & ", " & If(pbolIsDefault, "NULL", pintLohnartTyp.ToString) & ")"

         cmd = New SqlCommand(strsql, conn)
         cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
         cmd.Parameters.AddWithValue("@Nummer", If(pstrNummer, ""))
         cmd.Parameters.AddWithValue("@Bezeichnung", If(pstrBezeichnung, ""))
         cmd.ExecuteNonQuery()
         conn.Close()
         conn = Nothing

         Return True

      Catch ex As Exception
         If conn IsNot Nothing Then conn.Close()
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Spiegelung der Positionsarten in der Cloud-DB
   ''' </summary>
   Public Shared Sub SetDataPositionsartenWebServer(Positionsarten As List(Of DataObjects.Positionsart))

      ' Writes each position type's flags to the remote table, one command per item, keyed by
      ' KundeNr and AppCode.
      Dim strUpdate As String = String.Empty
      Dim conn As SqlConnection = Nothing

      Try
         conn = New SqlConnection(ConnectionStringWebServer)
         conn.Open()

         For Each objPositionsart In Positionsarten
            ' Runs UPDATE then INSERT in one batch. When @@ROWCOUNT is 0, so no row exists for
            ' this KundeNr and AppCode, a row is inserted with every flag 'TRUE' regardless of the
            ' object's values. Those values only take effect on the next run, when the UPDATE
            ' finds the row.
            strUpdate = "UPDATE Positionsart " &
                                "SET " &
                                   "Titel = '" & If(objPositionsart.Titel = True, "TRUE", "FALSE") & "', " &
                                   "Hauptposition = '" & If(objPositionsart.Hauptposition = True, "TRUE", "FALSE") & "', " &
                                   "Artikel = '" & If(objPositionsart.Artikel = True, "TRUE", "FALSE") & "', " &
                                   "Leistung = '" & If(objPositionsart.Leistung = True, "TRUE", "FALSE") & "', " &
                                   "LVBaustein = '" & If(objPositionsart.LVBaustein = True, "TRUE", "FALSE") & "', " &
                                   "ManuellePosition = '" & If(objPositionsart.ManuellePosition = True, "TRUE", "FALSE") & "', " &
                                   "Kurztext = '" & If(objPositionsart.Kurztext = True, "TRUE", "FALSE") & "', " &
                                   "InterneNotizen = '" & If(objPositionsart.InterneNotizen = True, "TRUE", "FALSE") & "', " &
                                   "ZuAbschlaege = '" & If(objPositionsart.ZuAbschlaege = True, "TRUE", "FALSE") & "', " &
                                   "Nachtrag = '" & If(objPositionsart.Nachtrag = True, "TRUE", "FALSE") & "', " &
                                   "Gewerk = '" & If(objPositionsart.Gewerk = True, "TRUE", "FALSE") & "', " &
                                   "Los = '" & If(objPositionsart.Los = True, "TRUE", "FALSE") & "', " &
                                   "Datum = '" & If(objPositionsart.Datum = True, "TRUE", "FALSE") & "' " &
                               "WHERE KundeNr = @KundeNr AND " &
                                   "AppCode = @AppCode " &
                               "IF @@ROWCOUNT=0 " &
                                "INSERT INTO Positionsart(KundeNr, AppCode, Titel, Hauptposition, Artikel, Leistung, LVBaustein, ManuellePosition, Kurztext, InterneNotizen, ZuAbschlaege, Nachtrag, Gewerk, Los, Datum) " &
                                "values(@KundeNr, @AppCode, '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "', '" & "TRUE" & "')"

            Dim cmd As New SqlCommand(strUpdate, conn)
            cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
            cmd.Parameters.AddWithValue("@AppCode", If(objPositionsart.AppCode, ""))
            ' An exception ends the loop and shows a message box. Items already processed keep
            ' their changes.
            cmd.ExecuteNonQuery()
         Next

         conn.Close()
         conn = Nothing

      Catch ex As Exception
         If conn IsNot Nothing Then conn.Close()
         CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try
   End Sub

   ''' <summary>
   ''' Sends each registration to the service as an update limited by plisPropertiesFilter. Nothing
   ''' is deleted or inserted here, and the first failure stops the loop and shows a message box.
   ''' </summary>
   Public Shared Sub SetDataRegistrierungenWebServer(plisRegistrierungen As List(Of DataObjects.Registrierung), plisPropertiesFilter As List(Of String))

      Try
         Dim EvdaVelService As New EvdaVel.ServiceClient.EvdaVelServiceClient
         For Each objRegistrierung As DataObjects.Registrierung In plisRegistrierungen
            Dim WebRegistrierung As New WebRegistrierung

            ' Public instance members declared directly on the registration are mapped onto a new
            ' WebRegistrierung before sending.
            WebRegistrierung.MapFrom(objRegistrierung, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public)
            EvdaVelService.RegistrierungUpdate(WebRegistrierung, plisPropertiesFilter)
         Next

      Catch ex As Exception
         CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
      End Try

   End Sub

   Public Shared Sub SetDataSichtenWebServer(pintFirmenNr As Integer, ByRef prefstrErrMsg As String)

      ' The message is cleared first, so a non-empty value afterwards comes from SichtenUploaden
      ' or from the Catch.
      prefstrErrMsg = ""

      Try
         Dim SynchroService As New EvdaVel.Synchro.SynchroService
         SynchroService.SichtenUploaden(pintFirmenNr, prefstrErrMsg)

      Catch ex As Exception
         ' plainn --> do not show messages
         prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
      End Try

   End Sub

   ''' <summary>
   ''' Replaces the customer's remote wage types with the given list and appends one protocol line
   ''' per insert to the caller's text. When offline it returns GpsKeinNetz before anything is
   ''' deleted.
   ''' </summary>
   Public Shared Function SetDataSynchronisierungLohnarten(plisLohnarten As List(Of DataObjects.Lohnart), ByRef prefstrProtokollEintrag As String) As Integer
      ' Die zu synchronisierenden Daten sind im Format DataObjects.xx angehängt (Repositories mögen nicht wirklich).
      ' Entsprechend muss auch die Kommunikation mit der Cloud-DB auf DataObjects ausgerichtet werden.
      Try

         If Not INetConHelper.IsInternetConnectionAvailable() Then
            Return Returncode.GpsKeinNetz
         End If

         Dim lngFirmenNr As Integer = AppSettings.DataAccess.GetFirmenNrFromView("SNachka")

         Dim EvdaVelService As New EvdaVel.ServiceClient.EvdaVelServiceClient
         ' Löschen aller bisher vorhandenen Datensätze zur KundenNummer
         ' (darunter sind auch die Datensätze zur lngFirmenNr.
         If AppSettings.BetaZeitAppMdf Then
            ' In the BetaZeitAppMdf case, rows under firm 0 are removed as well as rows for the
            ' firm from the "SNachka" view.
            EvdaVelService.LohnartenDeleteByFirmenNr(AppSettings.KundeNr, 0)
            EvdaVelService.LohnartenDeleteByFirmenNr(AppSettings.KundeNr, lngFirmenNr)
         Else
            EvdaVelService.LohnartenDeleteAll(AppSettings.KundeNr)
         End If

         For Each lngLohnart In plisLohnarten

            Dim Lohnart As New WebLohnart With {
               .Beschreibung = lngLohnart.Beschreibung,
               .Bezeichnung = lngLohnart.Bezeichnung,
               .FirmenNr = lngFirmenNr,
               .IsDefault = lngLohnart.IsDefault,
               .KundeNr = AppSettings.KundeNr,
               .LohnartTyp = lngLohnart.LohnartTyp,
               .Nummer = lngLohnart.Nummer
               }

            EvdaVelService.LohnartenInsert(Lohnart)
            ' The protocol text is appended to, never reset. For example, Bezeichnung "Urlaub" and
            ' Nummer "20" add a new line "Lohnart: Urlaub (20) wurde angelegt."
            prefstrProtokollEintrag = prefstrProtokollEintrag & vbCrLf & "Lohnart: " & lngLohnart.Bezeichnung & " (" & lngLohnart.Nummer & ") wurde angelegt."

         Next

         Return Returncode.SynchronisierungErfolgreich

      Catch ex As Exception
         ' plain --> do not show messages
         Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
         ' Any exception is only logged. Deleted rows stay deleted, and the rows inserted before
         ' the failure remain.
         Return Returncode.SynchronisierungFailed
      End Try
   End Function

   ''' <summary>
   ''' Replaces the customer's remote employees with those from the list that are still employed and
   ''' marked active for the time app. Every employee gets a protocol line, whether inserted or
   ''' skipped, with the reason.
   ''' </summary>
   Public Shared Function SetDataSynchronisierungMitarbeiter(plisMitarbeiterStamm As List(Of Mitarbeiter), ByRef prefstrProtokollEintrag As String) As Integer
      Try
         If Not INetConHelper.IsInternetConnectionAvailable() Then
            Return Returncode.GpsKeinNetz
         End If

         ' Die zu synchronisierenden Daten sind im Format DataObjects.xx angelegt (Repositories mögen nicht wirklich).
         ' Entsprechend muss auch die Kommunikation mit der Cloud-DB auf DataObjects ausgerichtet werden.

         Dim lngFirmenNr As Integer = AppSettings.DataAccess.GetFirmenNrFromView("SMitarb")

         Dim EvdaVelService As New EvdaVel.ServiceClient.EvdaVelServiceClient
         ' Löschen aller bisher vorhandenen Datensätze zur KundenNummer
         ' (darunter sind auch die Datensätze zur lngFirmenNr.
         If AppSettings.BetaZeitAppMdf Then
            ' Like the wage types, the BetaZeitAppMdf case clears both firm 0 and the "SMitarb"
            ' firm number for this customer.
            EvdaVelService.MitarbeiterDeleteByFirmenNr(AppSettings.KundeNr, 0)
            EvdaVelService.MitarbeiterDeleteByFirmenNr(AppSettings.KundeNr, lngFirmenNr)
         Else
            EvdaVelService.MitarbeiterDeleteAll(AppSettings.KundeNr)
         End If

         For Each lngMitarbeiter In plisMitarbeiterStamm

            If Not IsNothing(lngMitarbeiter.DatumAustritt) Then
               ' Only an exit date before today excludes the employee. Someone leaving today is
               ' still processed, and a missing exit date passes this check.
               If lngMitarbeiter.DatumAustritt < Date.Today Then
                  prefstrProtokollEintrag = prefstrProtokollEintrag &
                     vbCrLf & "Mitarbeiter: " & lngMitarbeiter.Name1 & " (" & lngMitarbeiter.Nummer & ") wurde nicht angelegt. Grund: " & "Mitarbeiter ausgetreten."
                  Continue For
               End If
            End If

            ' Employees who are still employed but not flagged AktivInZeitApp are skipped with
            ' their own protocol reason.
            If lngMitarbeiter.AktivInZeitApp Then
               Dim Mitarbeiter As New WebMitarbeiter With {
                  .FirmenNr = lngFirmenNr,
                  .KundeNr = AppSettings.KundeNr,
                  .Name = lngMitarbeiter.Name1,
                  .Nummer = lngMitarbeiter.Nummer
                  }

               EvdaVelService.MitarbeiterInsert(Mitarbeiter)
               prefstrProtokollEintrag = prefstrProtokollEintrag & vbCrLf & "Mitarbeiter: " & lngMitarbeiter.Name1 & " (" & lngMitarbeiter.Nummer & ") wurde angelegt."
            Else
               prefstrProtokollEintrag = prefstrProtokollEintrag &
                  vbCrLf & "Mitarbeiter: " & lngMitarbeiter.Name1 & " (" & lngMitarbeiter.Nummer & ") wurde nicht angelegt. Grund: " & "Haken 'Aktiv für ZeitApp' nicht gesetzt."
            End If
         Next

         Return Returncode.SynchronisierungErfolgreich

      Catch ex As Exception
         ' plain --> do not show messages
         Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
         ' Failure is only logged. The protocol text keeps the lines already added, and the rows
         ' inserted before the failure stay.
         Return Returncode.SynchronisierungFailed
      End Try

   End Function

End Class
