' Pushes settings, projects and payroll-type choices to a web server database, and copies printed
' documents into a local document archive. Break and working-hour settings are written as a single
' UPDATE of the customer's configuration row. Projects are read from an XML file and inserted or
' updated row by row, and device registrations can optionally be rewritten for them. Documents are
' copied into address-group folders and, for work orders and offers, logged as activity rows. Time
' values are saved through a repository inside one transaction scope. Default and standard payroll
' types are written first to the web server and, for the default, also to the local data source.
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports Common.VB.Data.DataMapping
Imports Common.VB.Classes.Transactions
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class SynchroData
    ''' <summary>
    ''' Builds one UPDATE on Konfiguration for the row whose KundeNr is the configured customer
    ''' number, and returns True once the statement has run. Only the customer number is bound as a
    ''' parameter; the other values are embedded in the SQL text. Any exception is shown in an error
    ''' dialog and the function returns False.
    ''' </summary>
    Public Shared Function SetDataSynchronisierungPausenzeitenWebServer(ByVal pdatPausenZeitenVon As List(Of Date),
                                                                        ByVal pdatPausenZeitenBis As List(Of Date),
                                                                        ByVal pbolPausenAuto As Boolean,
                                                                        ByVal pdblArbeitszeitSommerMo As Double,
                                                                        ByVal pdblArbeitszeitSommerDi As Double,
                                                                        ByVal pdblArbeitszeitSommerMi As Double,
                                                                        ByVal pdblArbeitszeitSommerDo As Double,
                                                                        ByVal pdblArbeitszeitSommerFr As Double,
                                                                        ByVal pdblArbeitszeitSommerSa As Double,
                                                                        ByVal pdblArbeitszeitWinterMo As Double,
                                                                        ByVal pdblArbeitszeitWinterDi As Double,
                                                                        ByVal pdblArbeitszeitWinterMi As Double,
                                                                        ByVal pdblArbeitszeitWinterDo As Double,
                                                                        ByVal pdblArbeitszeitWinterFr As Double,
                                                                        ByVal pdblArbeitszeitWinterSa As Double,
                                                                        ByVal pdatSommerStart As Date,
                                                                        ByVal pdatSommerEnde As Date) As Boolean
        Dim strSQL As String
        Dim lngMinuten As Long
        Dim dbConn As SqlConnection = Nothing

        Try
            strSQL = "UPDATE Konfiguration SET "
            ' Exactly four break slots are written. Slot n takes the n-th entry of the Von list,
            ' and slots past the list's count are set to NULL. Entries beyond the fourth are
            ' ignored. For example, two breaks give values for Pause_1 and Pause_2 and NULL for
            ' Pause_3 and Pause_4.
            For intNr As Integer = 1 To 4
                lngMinuten = 0
                If intNr > pdatPausenZeitenVon.Count Then
                    'Pausenzeiten in DB auf NULL setzen
                    strSQL = strSQL & "Pause_" & intNr.ToString & " = NULL, Pause_" & intNr.ToString & "_Dauer = NULL, "
                Else
                    ' The start is stored as HH:mm text and the length as whole minutes. The Bis
                    ' list is read at the same index, so it needs at least as many entries as Von
                    ' for the slots in use. Example: 12:00 to 12:30 gives Pause_1 = '12:00' and
                    ' Pause_1_Dauer = 30.
                    strSQL = strSQL & "Pause_" & intNr.ToString & " = '" & pdatPausenZeitenVon.Item(intNr - 1).ToString("HH:mm") & "', "
                    lngMinuten = DateAndTime.DateDiff(DateInterval.Minute, pdatPausenZeitenVon.Item(intNr - 1), pdatPausenZeitenBis.Item(intNr - 1))
                    strSQL = strSQL & "Pause_" & intNr.ToString & "_Dauer = " & lngMinuten.ToString & ", "
                End If
            Next
            ' The flag is stored as the text literal 'TRUE' or 'FALSE', not as a bound parameter.
            strSQL = strSQL & "PauseAuto = " & If(pbolPausenAuto = True, "'TRUE'", "'FALSE'") & ", "
            'Arbeitszeiten
            strSQL = strSQL & "ArbeitszeitSommerMo = " & pdblArbeitszeitSommerMo.ToString().Replace(",", ".") &
                         ", ArbeitszeitSommerDi = " & pdblArbeitszeitSommerDi.ToString().Replace(",", ".") &
                         ", ArbeitszeitSommerMi = " & pdblArbeitszeitSommerMi.ToString().Replace(",", ".") &
                         ", ArbeitszeitSommerDo = " & pdblArbeitszeitSommerDo.ToString().Replace(",", ".") &
                         ", ArbeitszeitSommerFr = " & pdblArbeitszeitSommerFr.ToString().Replace(",", ".") &
                         ", ArbeitszeitSommerSa = " & pdblArbeitszeitSommerSa.ToString().Replace(",", ".") & ", "

            ' Winter hours follow the same pattern as summer hours. After them come SommerStart
            ' and SommerEnde, written as dd.MM.yy text with a two-digit year.
            strSQL = strSQL & "ArbeitszeitWinterMo = " & pdblArbeitszeitWinterMo.ToString().Replace(",", ".") &
                         ", ArbeitszeitWinterDi = " & pdblArbeitszeitWinterDi.ToString().Replace(",", ".") &
                         ", ArbeitszeitWinterMi = " & pdblArbeitszeitWinterMi.ToString().Replace(",", ".") &
                         ", ArbeitszeitWinterDo = " & pdblArbeitszeitWinterDo.ToString().Replace(",", ".") &
                         ", ArbeitszeitWinterFr = " & pdblArbeitszeitWinterFr.ToString().Replace(",", ".") &
                         ", ArbeitszeitWinterSa = " & pdblArbeitszeitWinterSa.ToString().Replace(",", ".") & ", "

            'Sommerzeit
            strSQL = strSQL & "SommerStart = '" & pdatSommerStart.ToString("dd.MM.yy") & "', SommerEnde = '" & pdatSommerEnde.ToString("dd.MM.yy") & "'"
            ' The WHERE clause limits the update to the configured customer's row, bound through
            ' @KundeNr.
            strSQL = strSQL & " WHERE KundeNr = @KundeNr"

            ' The connection is opened only after the whole statement text is built. Errors while
            ' building therefore never leave an open connection behind.
            dbConn = New SqlConnection(ConnectionStringWebServer)
            dbConn.Open()
            Dim dbCmd As New SqlCommand(strSQL, dbConn)
            dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
            Dim intAnzahl As Integer

            intAnzahl = dbCmd.ExecuteNonQuery

            dbConn.Close()
            dbConn = Nothing

            ' True means the statement ran without an exception. It is returned even if no row
            ' matched the customer number.
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return False
        Finally
            ' On success dbConn is already Nothing, so this cleanup only acts when an exception
            ' left the connection assigned.
            If Not IsNothing(dbConn) Then
                dbConn.Close()
                dbConn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads projects from pstrXMLFile and inserts or updates each one in the web server's Projekte
    ''' table for the configured customer, appending one protocol line per project to
    ''' pstrProtokollEintrag. The return value is a ReturnValues code. It is the XML reader's result
    ''' when no exception occurs, and otherwise a registration, connection or unexpected-error code.
    ''' </summary>
    Public Shared Function SetDataSynchronisierungProjekte(ByVal pstrXMLFile As String, ByRef pstrProtokollEintrag As String) As Integer
        Dim intAnzahlNeu As Integer = 0
        Dim dbConn As SqlConnection = Nothing

        Try
            ' A missing file is reported in the protocol and returns early, before any connection
            ' is opened.
            If Not File.Exists(pstrXMLFile) Then
                pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "XML-Datei: " & pstrXMLFile & " existiert nicht."
                Return AppSettings.ReturnValues.ParameterXMLFileNotExist
            End If

            Dim dbCmd As SqlCommand
            Dim bolDachApp As Boolean = False
            Dim strXMLContent As String = ""

            ' When the DachApp XML file is configured and present, its whole text is read and
            ' later stored in XMLContent for every synchronised project. bolDachApp is set only
            ' after a successful read, so a read failure is swallowed and the run goes on as if no
            ' DachApp file existed.
            If Not IsNothing(AppSettings.DachAppXML) AndAlso File.Exists(AppSettings.DachAppXML) Then
                Try
                    Dim sr As New StreamReader(AppSettings.DachAppXML)
                    strXMLContent = sr.ReadToEnd()
                    sr.Close()
                    bolDachApp = True
                Catch ex As Exception
                End Try
            End If

            Dim bolIsMaster As Boolean = False
            ' The master flag counts only in DachApp mode; otherwise every project is written with
            ' IsMaster NULL.
            If bolDachApp Then
                bolIsMaster = AppSettings.IsMasterPrj
            End If

            Dim lisProjekte As New List(Of DataObjects.Projekt)
            Dim intResult As Integer = XML.ReadXMLProjekte(pstrXMLFile, lisProjekte, False)
            ' Any result other than XMLSuccess skips all database work and is returned unchanged.
            If intResult = AppSettings.ReturnValues.XMLSuccess Then
                dbConn = New SqlConnection(ConnectionStringWebServer)
                dbConn.Open()

                dbCmd = New SqlCommand("SELECT * FROM Registrierung WHERE RegKeyCode = @RegKeyCode", dbConn)
                dbCmd.Parameters.AddWithValue("@RegKeyCode", Convert.ToString(AppSettings.RegKeyCode))
                Dim daRegistrierung As New SqlDataAdapter(dbCmd)
                Dim dsRegistrierung As New DataSet
                ' The registration key must exist in Registrierung; otherwise the run stops with
                ' RegKeyCodeNotExist. The Finally block still closes the connection.
                If daRegistrierung.Fill(dsRegistrierung) = 0 Then
                    Return AppSettings.ReturnValues.RegKeyCodeNotExist
                End If

                ' All of the customer's projects are loaded once, and existence is then checked in
                ' memory. This snapshot is not refilled inside the loop, so a project number that
                ' appears twice in the XML with the same Reparatur flag takes the insert path both
                ' times.
                dbCmd = New SqlCommand("SELECT * FROM Projekte WHERE KundeNr = @KundeNr", dbConn)
                dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                Dim daProjekte As New SqlDataAdapter(dbCmd)
                Dim dsProjekte As New DataSet
                daProjekte.Fill(dsProjekte)

                For Each objProjekt As DataObjects.Projekt In lisProjekte
                    Dim strSQL As String
                    ' A project is matched by project number plus the repair flag, so the same
                    ' number can exist once as a project and once as a repair.
                    Dim arrRows As DataRow() = dsProjekte.Tables(0).Select("PrjNr = '" & objProjekt.PrjNr.ToString & "' AND Reparatur = " & If(objProjekt.Reparatur, "'TRUE'", "'FALSE'"))

                    ' The text fields are cut to 50, 30 and 30 characters before both INSERT and
                    ' UPDATE. For example, a 45-character Ort is stored as its first 30
                    ' characters. The change is made on the list's objects, so the protocol lines
                    ' show the shortened Suchbegriff.
                    If objProjekt.Suchbegriff.Length > 50 Then
                        objProjekt.Suchbegriff = objProjekt.Suchbegriff.Substring(0, 50)
                    End If
                    If objProjekt.Strasse.Length > 30 Then
                        objProjekt.Strasse = objProjekt.Strasse.Substring(0, 30)
                    End If
                    If objProjekt.Ort.Length > 30 Then
                        objProjekt.Ort = objProjekt.Ort.Substring(0, 30)
                    End If

                    Dim strDachAppStatus As String = String.Empty
                    ' In DachApp mode a non-master project is inserted with status 'W', and every
                    ' other case inserts an empty string. The UPDATE branch never touches
                    ' DachAppStatus.
                    If bolDachApp AndAlso Not bolIsMaster Then
                        strDachAppStatus = "W"
                    End If

                    If arrRows.Count = 0 Then
                        intAnzahlNeu += 1
                        ' Reparatur is written as the Boolean's ToString text, and ImportDatum as
                        ' today's date in dd.MM.yyyy text, directly in the SQL. The remaining
                        ' values are bound as parameters.
                        strSQL = "INSERT INTO Projekte (PrjNr, KundeNr, Suchbegriff, KundeNr2, Reparatur, ImportDatum, PLZ, Strasse, Ort, DachAppStatus, XMLContent, IsMaster) VALUES (@PrjNr, @KundeNr, @Suchbegriff, @KundeNr2, '" &
                            objProjekt.Reparatur.ToString & "', '" & DateTime.Today.ToString("dd.MM.yyyy") & "', @PLZ, @Strasse, @Ort, '" & strDachAppStatus & "', "
                        If bolDachApp Then
                            strSQL = strSQL & "@XMLContent, "
                        Else
                            strSQL = strSQL & "NULL, "
                        End If
                        If bolIsMaster Then
                            strSQL = strSQL & "'TRUE')"
                        Else
                            strSQL = strSQL & "NULL)"
                        End If
                        dbCmd = New SqlCommand(strSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@PrjNr", Convert.ToString(objProjekt.PrjNr))
                        dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                        dbCmd.Parameters.AddWithValue("@Suchbegriff", objProjekt.Suchbegriff)
                        ' KundeNr2 is stored as the project type concatenated directly with its
                        ' KundeNr2.
                        dbCmd.Parameters.AddWithValue("@KundeNr2", objProjekt.Typ & objProjekt.KundeNr2)
                        dbCmd.Parameters.AddWithValue("@PLZ", Convert.ToString(objProjekt.PLZ))
                        dbCmd.Parameters.AddWithValue("@Strasse", objProjekt.Strasse)
                        dbCmd.Parameters.AddWithValue("@Ort", objProjekt.Ort)
                        If bolDachApp Then
                            dbCmd.Parameters.AddWithValue("@XMLContent", strXMLContent)
                        End If
                        dbCmd.ExecuteNonQuery()
                        pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "Projekt: " & objProjekt.PrjNr & " (" & objProjekt.Suchbegriff & ") wurde erfolgreich synchronisiert."
                    Else
                        ' An existing row gets its address fields and the XML content refreshed.
                        ' Outside DachApp mode, XMLContent is cleared to NULL, and IsMaster is
                        ' NULL unless this run is master.
                        strSQL = "UPDATE Projekte SET KundeNr2 = @KundeNr2, Suchbegriff = @Suchbegriff, PLZ = @PLZ, Strasse = @Strasse, Ort = @Ort, XMLContent = "
                        If bolDachApp Then
                            strSQL = strSQL & "@XMLContent, "
                        Else
                            strSQL = strSQL & "NULL, "
                        End If
                        If bolIsMaster Then
                            strSQL = strSQL & "IsMaster = 'TRUE'"
                        Else
                            strSQL = strSQL & "IsMaster = NULL"
                        End If
                        ' The WHERE clause repeats the in-memory match (project number, repair
                        ' flag and customer number) so only the matched row is changed.
                        strSQL = strSQL & " WHERE PrjNr = @PrjNr AND Reparatur = " & If(objProjekt.Reparatur, "'TRUE'", "'FALSE'") & " AND KundeNr = @KundeNr"
                        dbCmd = New SqlCommand(strSQL, dbConn)
                        dbCmd.Parameters.AddWithValue("@KundeNr2", objProjekt.Typ & objProjekt.KundeNr2)
                        dbCmd.Parameters.AddWithValue("@Suchbegriff", objProjekt.Suchbegriff)
                        dbCmd.Parameters.AddWithValue("@PLZ", Convert.ToString(objProjekt.PLZ))
                        dbCmd.Parameters.AddWithValue("@Strasse", objProjekt.Strasse)
                        dbCmd.Parameters.AddWithValue("@Ort", objProjekt.Ort)
                        If bolDachApp Then
                            dbCmd.Parameters.AddWithValue("@XMLContent", strXMLContent)
                        End If
                        dbCmd.Parameters.AddWithValue("@PrjNr", Convert.ToString(objProjekt.PrjNr))
                        dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                        dbCmd.ExecuteNonQuery()
                        pstrProtokollEintrag = pstrProtokollEintrag & vbNewLine & "Projekt: " & objProjekt.PrjNr & " (" & objProjekt.Suchbegriff & ") war bereits vorhanden und wurde aktualisert."
                    End If

                    ' With a device list configured, the project's ID is read back from the
                    ' database. This is the only way to obtain it after an INSERT. The project's
                    ' registrations are then replaced, not merged.
                    If Not String.IsNullOrEmpty(AppSettings.DeviceList) Then
                        Dim strSQLProjekt As String = "SELECT ID_Projekt FROM Projekte WHERE PrjNr = @PrjNr AND Reparatur = " & If(objProjekt.Reparatur, "'TRUE'", "'FALSE'") & " AND KundeNr = @KundeNr"
                        dbCmd = New SqlCommand(strSQLProjekt, dbConn)
                        dbCmd.Parameters.AddWithValue("@PrjNr", Convert.ToString(objProjekt.PrjNr))
                        dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                        Dim daProjekt As New SqlDataAdapter(dbCmd)
                        Dim dsProjekt As New DataSet
                        daProjekt.Fill(dsProjekt)
                        Dim lngIDProjekt As Long = 0
                        If dsProjekt.Tables(0).Rows.Count > 0 Then
                            lngIDProjekt = Common.VB.Classes.DataAccess.CLng(dsProjekt.Tables(0).Rows(0)("ID_Projekt"))
                            ' All existing device links of the project are deleted before the
                            ' current list is inserted. A device removed from DeviceList therefore
                            ' loses its link on the next run.
                            Dim strSQLDelete As String = "DELETE FROM ProjekteRegistrierung WHERE ID_Projekt = " & lngIDProjekt.ToString
                            dbCmd = New SqlCommand(strSQLDelete, dbConn)
                            dbCmd.ExecuteNonQuery()
                            ' One registration row is inserted per pipe-separated entry; for
                            ' example, "A|B" gives two rows. An empty entry such as the middle one
                            ' in "A||B" is inserted as an empty device ID.
                            Dim arrGeraete As String() = AppSettings.DeviceList.Split("|"c)
                            For intIndex As Integer = 0 To arrGeraete.Length - 1
                                Dim strGeraeteID As String = arrGeraete(intIndex)
                                strSQL = "INSERT INTO ProjekteRegistrierung (ID_Projekt, GeräteID) VALUES (" & lngIDProjekt.ToString & ", @GeraeteID)"
                                dbCmd = New SqlCommand(strSQL, dbConn)
                                dbCmd.Parameters.AddWithValue("@GeraeteID", strGeraeteID)
                                dbCmd.ExecuteNonQuery()
                            Next
                        End If
                    End If
                Next
            End If

            Return intResult
        Catch ex As SqlException
            ' A database error returns ConnectError without logging, while any other exception is
            ' logged and returns UnexpectedError.
            Return AppSettings.ReturnValues.ConnectError
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error, "")
            Return AppSettings.ReturnValues.UnexpectedError
        Finally
            ' The connection is closed only if it is still open, which covers the early RegKeyCode
            ' return and both exception paths.
            If Not IsNothing(dbConn) AndAlso dbConn.State = ConnectionState.Open Then
                dbConn.Close()
                dbConn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Erzeugt einen Datensatz in der Tabelle Tat_Tätigkeiten.
    ''' </summary>
    ''' <param name="pDokumente">Enthält alle einzufügenden Werte</param>
    ''' <param name="prefstrErrorMessage">Enthält alle aufgetretene Eintragsfehler</param>
    Public Shared Sub SetDataTätigkeiten(ByVal pDokumente As List(Of DataObjects.Dokument),
                                  ByRef prefstrErrorMessage As String,
                                  ByRef prefstrProtokoll As String,
                                  ByRef preflisIDDokumenteImported As List(Of Long))
        ' For each document, the project is located, the file is copied into the project folder
        ' and an archive folder, and work orders and offers get an activity row. Problems are
        ' gathered in prefstrErrorMessage. A problem with one document skips only the affected
        ' step or that document, and the loop goes on with the next.
        Dim strSQL As String
        Dim strProtokoll As String

        Dim dicParameter As New Dictionary(Of String, Object)
        Dim strDokuArchivName As String

        Try
            Dim strDokuPath As String = AppSettings.DokuPath
            Dim strDokuPathCopy As String = String.Empty

            For Each obj As DataObjects.Dokument In pDokumente
                strSQL = String.Empty

                ' From local data version 164 on, the activity table has a DokuQuelle column, so
                ' both the column list here and the parameter set further down depend on the same
                ' check.
                If AppSettings.mdbVersion >= 164 Then
                    strSQL = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") &
                    " (KundenNr, KundenArt, KundenAdr, Datum, Uhrzeit, Titel, Tätigkeit, ProjektNr, Mitarbeiter, Dateiname, DokuQuelle)" &
                    " VALUES (@KundenNr, @KundenArt, @KundenAdr, @Datum, @Uhrzeit, @Titel, @Tätigkeit, @ProjektNr, @Mitarbeiter, @Dateiname, @DokuQuelle)"
                Else
                    strSQL = "INSERT INTO " & AppSettings.DataAccess.GetTableName("Tat", "Tätigkeiten") &
                    " (KundenNr, KundenArt, KundenAdr, Datum, Uhrzeit, Titel, Tätigkeit, ProjektNr, Mitarbeiter, Dateiname)" &
                    " VALUES (@KundenNr, @KundenArt, @KundenAdr, @Datum, @Uhrzeit, @Titel, @Tätigkeit, @ProjektNr, @Mitarbeiter, @Dateiname)"
                End If

                strProtokoll = String.Empty
                ' Only work orders and offers get a title. Other types keep an empty one, which is
                ' harmless because only these two types reach the INSERT.
                Select Case obj.Typ
                    Case enumDokumentTyp.Arbeitsauftrag
                        strProtokoll = "Projekt-Arbeitsauftrag gedruckt"
                    Case enumDokumentTyp.Angebot
                        strProtokoll = "Projekt-Angebot gedruckt"
                End Select

                Dim objVormaske As IVormaske = Nothing
                Dim strError As String = ""
                ' The project record comes from the repair or the project repository, depending on
                ' the document's flag. A load error or a missing record adds a message and skips
                ' the document entirely: nothing is copied, and it is not added to the imported
                ' list.
                If obj.Reparatur = True Then
                    Dim repo = New RepVormaskeRepository(AppSettings.DataAccess)
                    objVormaske = repo.GetByRepNr(obj.PrjNr, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        prefstrErrorMessage &= "Fehler beim Laden des Reparatur-Projekts " & obj.PrjNr & " aus der Datenbank: " & vbNewLine &
                            ErrorHelper.TruncateErrMsg(strError) & vbNewLine
                        Continue For
                    End If
                Else
                    Dim repo = New PrjVormaskeRepository(AppSettings.DataAccess)
                    objVormaske = repo.GetByPrjNr(obj.PrjNr, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        prefstrErrorMessage &= "Fehler beim Laden des Projekts " & obj.PrjNr & " aus der Datenbank: " & vbNewLine &
                            ErrorHelper.TruncateErrMsg(strError) & vbNewLine
                        Continue For
                    End If
                End If

                If IsNothing(objVormaske) Then
                    prefstrErrorMessage &= "Das " & If(obj.Reparatur = True, "Reparatur-", "") & "Projekt " & obj.PrjNr & " wurde nicht in der Datenbank gefunden." & vbNewLine
                    Continue For
                End If

                ' HNr is split into its first character, the address group letter, and the rest,
                ' the address number. For example, "K1234" gives "K" and "1234".
                Dim strAdress As String = Left(objVormaske.HNr, 1)
                Dim strAdressNum As String = Mid(objVormaske.HNr, 2)

                ' The group letter picks the subfolder under DokuPath. An unknown letter falls
                ' back to the customer folder and forces the letter to "K", so the activity row is
                ' also stored as a customer entry.
                Select Case Adresse.GetAdressgruppe(strAdress)
                    Case EnumAdressgruppe.Kunde
                        strDokuPathCopy = strDokuPath & "Kunden\"
                    Case EnumAdressgruppe.Lieferant
                        strDokuPathCopy = strDokuPath & "Lieferanten\"
                    Case EnumAdressgruppe.Architekt
                        strDokuPathCopy = strDokuPath & "Architekten\"
                    Case EnumAdressgruppe.Interessent
                        strDokuPathCopy = strDokuPath & "Interessenten\"
                    Case EnumAdressgruppe.Sonstige
                        strDokuPathCopy = strDokuPath & "Sonstige\"
                    Case Else
                        strDokuPathCopy = strDokuPath & "Kunden\"
                        strAdress = "K"
                End Select
                'DokuArchiv
                strDokuPathCopy = strDokuPathCopy & strAdressNum &
                    If(obj.Reparatur = True, "\Reparatur\", "\Projekt\") &
                    obj.PrjNr & "\"
                ' The archive folder sits beside the type folders inside the project folder, for
                ' example DokuPath\Kunden\1234\Projekt\<PrjNr>\DokuApp\.
                strDokuArchivName = strDokuPathCopy & "DokuApp\"

                ' Type 0, work orders and offers go to Preview, and construction diaries go to a
                ' folder named after today's date in dd.MM.yy form. Any other type is copied
                ' straight into the project folder.
                Select Case obj.Typ
                    Case 0, enumDokumentTyp.Arbeitsauftrag, enumDokumentTyp.Angebot
                        strDokuPathCopy = strDokuPathCopy & "Preview\"
                    Case enumDokumentTyp.Bautagebuch
                        strDokuPathCopy = strDokuPathCopy & "Bautagebücher\" & DateTime.Today.ToString("dd.MM.yy") & "\"
                End Select

                Try
                    If Not Directory.Exists(strDokuPathCopy) Then
                        Directory.CreateDirectory(strDokuPathCopy)
                    End If
                    If Not Directory.Exists(strDokuArchivName) Then
                        Directory.CreateDirectory(strDokuArchivName)
                    End If

                    ' After this line strDokuPathCopy holds the full target file name, which is
                    ' also the Dateiname stored in the activity row later on. An existing file is
                    ' deleted first because File.Copy without overwrite throws when the target
                    ' exists.
                    If Directory.Exists(strDokuPathCopy) Then
                        'DokuName
                        strDokuPathCopy = strDokuPathCopy & obj.DokuName
                        If File.Exists(strDokuPathCopy) Then
                            File.Delete(strDokuPathCopy)
                        End If

                        Try
                            File.Copy(obj.FullDokuName, strDokuPathCopy)

                            ' A document counts as imported only when the copy into the project
                            ' folder succeeds; the archive copy below does not affect this list.
                            preflisIDDokumenteImported.Add(obj.ID_Dokument)
                            prefstrProtokoll &= vbNewLine & "Datei: " & obj.Bezeichnung & " erfolgreich kopiert nach: " & strDokuPathCopy
                        Catch ex As Exception
                            prefstrProtokoll &= vbNewLine & "Fehler beim Kopieren der Datei (" & obj.Bezeichnung & ") nach: " & strDokuPathCopy
                        End Try
                    End If

                    If Directory.Exists(strDokuArchivName) Then
                        'DokuArchiv
                        Dim cstrFilePrefix As String = String.Empty
                        ' The archive file name comes from the document's export timestamp, for
                        ' example Angebot_ followed by yyMMdd_HHmmss and .PDF. Two exports of the
                        ' same type within one second share a name, and the later one replaces the
                        ' earlier.
                        Dim strNowDateTime As String = obj.ExportDatum.ToString("yyMMdd") & "_" & obj.ExportDatum.ToString("HHmmss")
                        Select Case obj.Typ
                            Case enumDokumentTyp.Arbeitsauftrag
                                cstrFilePrefix = "Arbeitsauftrag_"
                            Case enumDokumentTyp.Angebot
                                cstrFilePrefix = "Angebot_"
                            Case enumDokumentTyp.Bautagebuch
                                cstrFilePrefix = "Bautagebuch_"
                            Case Else
                                cstrFilePrefix = "Dokument_"
                        End Select
                        cstrFilePrefix = cstrFilePrefix & strNowDateTime

                        strDokuArchivName = strDokuArchivName & cstrFilePrefix & ".PDF"
                        If File.Exists(strDokuArchivName) Then
                            File.Delete(strDokuArchivName)
                        End If

                        Try
                            File.Copy(obj.FullDokuName, strDokuArchivName)

                            ' The archive path is written back onto the caller's document object
                            ' only after a successful copy.
                            obj.FullDokuNameArchiv = strDokuArchivName
                            prefstrProtokoll &= vbNewLine & "Datei: " & obj.Bezeichnung & " erfolgreich kopiert nach: " & strDokuArchivName
                        Catch ex As Exception
                            prefstrProtokoll &= vbNewLine & "Fehler beim Kopieren der Datei (" & obj.Bezeichnung & ") nach: " & strDokuArchivName
                        End Try
                    End If
                Catch ex As Exception
                    ' This catch covers folder creation and deletion of an existing file. A
                    ' failure here skips the remaining copies for this document, but the activity
                    ' row below is still attempted.
                    prefstrErrorMessage = prefstrErrorMessage & "Kopieren der Datei: " & obj.FullDokuName & " ist fehlgeschlagen." & vbNewLine
                End Try

                Try
                    ' Only work orders and offers are logged. Datum and Uhrzeit both receive the
                    ' current timestamp, and the row is attributed to the general employee.
                    If obj.Typ = enumDokumentTyp.Arbeitsauftrag Or obj.Typ = enumDokumentTyp.Angebot Then
                        dicParameter = New Dictionary(Of String, Object)()
                        dicParameter.Add("KundenNr", strAdressNum)
                        dicParameter.Add("KundenArt", strAdress)
                        dicParameter.Add("KundenAdr", String.Empty)
                        dicParameter.Add("Datum", Date.Now)
                        dicParameter.Add("Uhrzeit", Date.Now)
                        dicParameter.Add("Titel", strProtokoll)
                        dicParameter.Add("Tätigkeit", "Formular: Standard")
                        dicParameter.Add("ProjektNr", obj.PrjNr)
                        dicParameter.Add("Mitarbeiter", "Allgemein")
                        dicParameter.Add("Dateiname", strDokuPathCopy)
                        If AppSettings.mdbVersion >= 164 Then dicParameter.Add("DokuQuelle", "K")

                        ' The SQL chosen at the top of the loop and the parameter set must agree
                        ' on DokuQuelle; both depend on the same version check.
                        AppSettings.DataAccess.DBNonQuery("Tat", strSQL, dicParameter)
                    End If

                Catch ex As Exception
                    prefstrErrorMessage = prefstrErrorMessage & "Eintrag in Tabelle: Tat_Tätigkeiten ist fehlgeschlagen. (" & ex.Message & ")" & vbNewLine
                End Try
            Next
        Catch ex As Exception
            ' An exception outside the per-document handlers ends the whole loop, and the
            ' documents still remaining are not processed.
            prefstrErrorMessage = prefstrErrorMessage & ErrorHelper.GetErrMsg(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Setzt einen Zeitwert in der Datenbank
    ''' </summary>
    ''' <param name="plisZeitwerte">Liste an Zeitwerten</param>
    ''' <param name="penuZeitwertTabelle">Zeitwert Tabelle</param>
    ''' <param name="prefstrErrMsg">Fehlernachricht</param>
    Public Shared Sub SetDataZeitwerte(ByVal penuZeitwertTabelle As EnumZeitwertTabelle,
                                       ByVal plisZeitwerte As List(Of Zeitwert),
                                       ByRef prefstrErrMsg As String)
        ' The error text is cleared first, because each later step decides whether to continue by
        ' checking whether it is still empty.
        prefstrErrMsg = ""

        Try
            Dim repo As New ZeitwertRepository(AppSettings.DataAccess, penuZeitwertTabelle)

            ' RecordNr 0 marks an entry as new. Before inserting, such entries are matched by ID_Zeitwert
            ' against the stored entries, so a re-sent entry gets the stored RecordNr and is
            ' updated rather than inserted again. This changes the objects in the caller's list.
            Dim lisNewZeitwerte As List(Of Zeitwert) = (From zw As Zeitwert In plisZeitwerte Where zw.RecordNr = 0).ToList
            If lisNewZeitwerte.Count > 0 Then
                ' The stored entries are loaded only when new entries exist. If loading fails, the
                ' method returns before anything is written.
                Dim lisZeitwerte As List(Of Zeitwert) = GetDataZeitwerteAktuell(penuZeitwertTabelle, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                    Exit Sub
                End If
                For Each objNewZeitwert As Zeitwert In lisNewZeitwerte
                    Dim objItem As Zeitwert = lisZeitwerte.FirstOrDefault(Function(zw)
                                                                              Return zw.ID_Zeitwert = objNewZeitwert.ID_Zeitwert
                                                                          End Function)
                    If Not IsNothing(objItem) Then
                        objNewZeitwert.RecordNr = objItem.RecordNr
                    End If
                Next
            End If

            ' All inserts and updates run in one transaction scope. The first non-empty error
            ' message exits the Using block before Complete is called, so the scope is disposed
            ' without being marked complete.
            Using trans As ITransactionScope = TransactionScopeFactory.CreateScope()
                For Each objZw As Zeitwert In plisZeitwerte
                    If objZw.RecordNr = 0 Then
                        repo.Insert(objZw, prefstrErrMsg)
                    Else
                        repo.Update(objZw, prefstrErrMsg)
                    End If
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        Exit Sub
                    End If
                Next
                ' Complete is reached only after every entry was written with no error reported.
                trans.Complete()
            End Using
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Marks one payroll type as the default. The web server is updated first, restricted to the
    ''' configured customer, and then the local "Nachka" table. The default type also has its
    ''' LohnartTyp cleared there, which keeps it apart from the typed standard types that
    ''' SetLohnartStandard assigns. If the web server step throws, the error dialog is shown and the
    ''' local updates never run.
    ''' </summary>
    Public Shared Sub SetLohnartDefault(ByVal pstrLohnartNummerDefault As String)
        Dim dbConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            dbConn = New SqlConnection(ConnectionStringWebServer)
            dbConn.Open()

            ' With a number given, every other row of the customer is cleared. With an empty
            ' number, all of the customer's rows lose the default flag and the second update is
            ' skipped.
            strSQL = "UPDATE Lohnarten SET IsDefault = 'FALSE' WHERE KundeNr = @KundeNr"
            If Not String.IsNullOrEmpty(pstrLohnartNummerDefault) Then
                strSQL = strSQL & " AND Nummer <> @Nummer"
            End If
            Dim dbCmd As New SqlCommand(strSQL, dbConn)
            dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
            If Not String.IsNullOrEmpty(pstrLohnartNummerDefault) Then
                dbCmd.Parameters.AddWithValue("@Nummer", pstrLohnartNummerDefault)
            End If
            Dim intAnzahl As Integer = dbCmd.ExecuteNonQuery

            If Not String.IsNullOrEmpty(pstrLohnartNummerDefault) Then
                strSQL = "UPDATE Lohnarten SET IsDefault = 'TRUE', LohnartTyp = NULL WHERE KundeNr = @KundeNr AND Nummer = @Nummer"
                dbCmd = New SqlCommand(strSQL, dbConn)
                dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                dbCmd.Parameters.AddWithValue("@Nummer", pstrLohnartNummerDefault)
                intAnzahl = dbCmd.ExecuteNonQuery
            End If

            ' The web server connection is closed before the local updates, so the Finally block
            ' only has work to do when the web server step failed.
            dbConn.Close()
            dbConn = Nothing

            Dim dicParameter As New Dictionary(Of String, Object)()
            ' The local table is updated without a check for an empty number: every row whose
            ' Nummer differs from the given value is cleared, and then the row that matches it is
            ' set.
            strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " SET IsDefault=@IsDefault WHERE Nummer<>@Nummer"

            'alle Lohnarten auf default=false setzen
            dicParameter.Add("IsDefault", False)
            dicParameter.Add("Nummer", pstrLohnartNummerDefault)

            AppSettings.DataAccess.DBNonQuery("Nachka", strSQL, dicParameter)

            'gesuchte Lohnart auf default setzen
            dicParameter = New Dictionary(Of String, Object)()
            strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " SET IsDefault=@IsDefault, LohnartTyp = NULL WHERE Nummer=@Nummer"
            dicParameter.Add("IsDefault", True)
            dicParameter.Add("Nummer", pstrLohnartNummerDefault)

            AppSettings.DataAccess.DBNonQuery("Nachka", strSQL, dicParameter)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            If Not IsNothing(dbConn) Then
                dbConn.Close()
                dbConn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Assigns payroll type pintTyp to one payroll type, on the web server for the configured
    ''' customer or locally, depending on pbolWebServer. In both stores the type is first removed
    ''' from whichever row held it, so at most one row per store keeps it after a successful run.
    ''' The chosen row also loses its default flag.
    ''' </summary>
    Public Shared Sub SetLohnartStandard(ByVal pstrLohnartNummer As String, ByVal pintTyp As Integer, ByVal pbolWebServer As Boolean)
        Dim dbConn As SqlConnection = Nothing
        Try
            Dim strSQL As String
            If pbolWebServer Then
                dbConn = New SqlConnection(ConnectionStringWebServer)
                dbConn.Open()

                ' The integer type is embedded in the SQL text, while the customer number is bound
                ' as a parameter.
                strSQL = "UPDATE Lohnarten SET LohnartTyp = NULL WHERE KundeNr = @KundeNr AND LohnartTyp = " & pintTyp.ToString
                Dim dbCmd As New SqlCommand(strSQL, dbConn)
                dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                Dim intAnzahl As Integer = dbCmd.ExecuteNonQuery

                strSQL = "UPDATE Lohnarten SET IsDefault='FALSE', LohnartTyp = " & pintTyp.ToString & " WHERE KundeNr = @KundeNr AND Nummer = @Nummer"
                dbCmd = New SqlCommand(strSQL, dbConn)
                dbCmd.Parameters.AddWithValue("@KundeNr", Convert.ToString(AppSettings.KundeNr))
                ' A Nothing number is bound as an empty string, so only a row with an empty Nummer
                ' could receive the type.
                dbCmd.Parameters.AddWithValue("@Nummer", If(pstrLohnartNummer, String.Empty))
                intAnzahl = dbCmd.ExecuteNonQuery

                dbConn.Close()
                dbConn = Nothing
            Else
                Dim dicParameter As New Dictionary(Of String, Object)()
                ' The local path repeats the same two steps through the data access layer: clear
                ' the type everywhere, then assign it to the given number.
                strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " SET LohnartTyp = NULL WHERE LohnartTyp = @LohnartTyp"
                dicParameter.Clear()
                dicParameter.Add("LohnartTyp", pintTyp)
                AppSettings.DataAccess.DBNonQuery("Nachka", strSQL, dicParameter)

                strSQL = "UPDATE " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " set IsDefault=@IsDefault, LohnartTyp=@LohnartTyp WHERE Nummer=@Nummer"
                dicParameter.Clear()
                dicParameter.Add("IsDefault", False)
                dicParameter.Add("LohnartTyp", pintTyp.ToString)
                dicParameter.Add("Nummer", pstrLohnartNummer)
                AppSettings.DataAccess.DBNonQuery("Nachka", strSQL, dicParameter)
            End If
        Catch ex As Exception
            ' Any exception is shown in an error dialog. Steps already run are not undone, so a
            ' failure after the first update can leave the type assigned to no row.
            CdMsgBox.ShowErr(ex)
        Finally
            If Not IsNothing(dbConn) Then
                dbConn.Close()
                dbConn = Nothing
            End If
        End Try
    End Sub

End Class
