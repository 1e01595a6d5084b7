' Shared helpers of ProjektData read and write settings, company address and other company
' entities through repositories built on AppSettings.DataAccess. They write and query planning
' rows in Plan_Projektdaten directly with SqlClient, and load work orders, categories and DMS
' documents. The repository methods first clear the ByRef error string, then report failure by
' filling it and returning Nothing. The list loaders throw instead, and the SQL methods set
' pstrError only when an exception occurs. Each SQL method opens its own connection from
' AppSettings.ConnectionString_SQLClient. Dates are passed to SQL as "dd.MM.yyyy" strings, so the
' insert, update and lookup on Plan_Projektdaten match on the same text.
Imports Common.VB.Classes
Imports CDBAccess = SQL_DB_Interface.GlobalData
Imports BK = Common.VB.Globals.BasicFunctions

Namespace BZPData
Partial Public Class ProjektData

    ''' <summary>
    ''' Writes the entity through a freshly built repository, so filter entries never carry over
    ''' from an earlier call. Errors come back in prefstrErrMsg, either set by the repository's
    ''' Update or built from a caught exception by ErrorHelper.
    ''' </summary>
    Public Shared Sub UpdateXBZPEinstellungen(pEinst As Common.VB.Data.Entities.XBZPEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.XBZPEinstellungenRepository(AppSettings.DataAccess)

            ' With no filter list, the repository's PropertiesFilter is left as the repository
            ' created it.
            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(f) rep.PropertiesFilter.Add(f))
            End If

            rep.Update(pEinst, 0, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Nothing only on failure; a successful read that finds no record yields a new default
    ''' entity, so callers tell the two apart by the error string.
    ''' </summary>
    Public Shared Function GetXBZPGlobalEinstellungen(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.XBZPGlobalEinstellungen

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.XBZPGlobalEinstellungenRepository(AppSettings.DataAccess)

            Dim ent As Common.VB.Data.Entities.XBZPGlobalEinstellungen =
                rep.Get(0,
                        prefstrErrMsg)

            ' Checked before the null replacement below so that a failed read is not hidden behind
            ' a default entity.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return Nothing
            End If

            If IsNothing(ent) Then
                ent = New Common.VB.Data.Entities.XBZPGlobalEinstellungen()
            End If

            Return ent

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as UpdateXBZPEinstellungen, applied to the global settings repository.
    ''' </summary>
    Public Shared Sub UpdateXBZPGlobalEinstellungen(pEinst As Common.VB.Data.Entities.XBZPGlobalEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.XBZPGlobalEinstellungenRepository(AppSettings.DataAccess)

            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(f) rep.PropertiesFilter.Add(f))
            End If

            rep.Update(pEinst, 0, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Unlike GetXBZPGlobalEinstellungen, no default is created, so Nothing with an empty error
    ''' string means the repository returned no record.
    ''' </summary>
    Public Shared Function GetFirmenAdresse(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.FirmenAdresse

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.FirmenAdresseRepository(AppSettings.DataAccess)
            Return rep.Get(prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' No property filter is offered here; the repository's Update receives the whole entity.
    ''' </summary>
    Public Shared Sub UpdateFirmenAdresse(pAdr As Common.VB.Data.Entities.FirmenAdresse, ByRef prefstrErrMsg As String)

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.FirmenAdresseRepository(AppSettings.DataAccess)

            rep.Update(pAdr, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Same contract as GetFirmenAdresse: the repository result is returned unchanged, and Nothing
    ''' comes back on an exception.
    ''' </summary>
    Public Shared Function GetFirmenSonstiges(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.FirmenSonstiges

        prefstrErrMsg = ""

        Try

            Dim rep As New Common.VB.Data.Repositories.FirmenSonstigesRepository(AppSettings.DataAccess)
            Return rep.Get(prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Inserts one fixed placeholder row per working day from pdatStart to pdatEnde inclusive,
    ''' skipping Saturdays, Sundays and days IsFeiertag reports. For example, Friday to Monday gives
    ''' two rows, one for Friday and one for Monday. No transaction is used, so rows inserted before
    ''' a failure stay in the table.
    ''' </summary>
    Public Shared Sub InsertResourcen(pBauphase As CommonPlanBZP.DataObjects.Bauphase, pdatStart As DateTime, pdatEnde As DateTime, ByRef pstrError As String)

        Dim gCn As SqlClient.SqlConnection = Nothing

        Try

            Dim strSqlInsert As String
            Dim command As SqlClient.SqlCommand

            gCn = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            gCn.Open()

            Dim datCalcTag As DateTime = pdatStart

            ' The comparison includes the time of day: if pdatStart is later than pdatEnde,
            ' including an end earlier on the same day, no row is inserted.
            Do Until datCalcTag > pdatEnde

                If Weekday(datCalcTag) <> vbSaturday AndAlso Weekday(datCalcTag) <> vbSunday AndAlso Not CommonPlanBZP.Classes.PlanBZPData.IsFeiertag(datCalcTag, "") Then
                    ' Every inserted row gets its own new GUID.
                    Dim strGUID As String = Guid.NewGuid.ToString
                    strSqlInsert = "INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur) VALUES " _
                                            & "(@GUID, @PrjNr, @Datum, 0, '9999', 3, 'FALSE', 'FALSE', 'TRUE', 'TRUE', 0, @BZPGUID, @Bezeichnung, @Reparatur)"

                    command = New SqlClient.SqlCommand(strSqlInsert, gCn)
                    command.Parameters.AddWithValue("@GUID", strGUID)
                    command.Parameters.AddWithValue("@PrjNr", If(pBauphase.PrjNr, ""))
                    ' This text format must stay in step with ConvertToVorplanung and
                    ' GetBZPGUIDFromProjektdaten, which match Datum by equality on the same
                    ' format.
                    command.Parameters.AddWithValue("@Datum", datCalcTag.ToString("dd.MM.yyyy"))
                    command.Parameters.AddWithValue("@BZPGUID", If(pBauphase.BZPGUID, ""))
                    command.Parameters.AddWithValue("@Bezeichnung", If(pBauphase.Bezeichnung, ""))
                    command.Parameters.AddWithValue("@Reparatur", If(pBauphase.Reparatur, "TRUE", "FALSE"))
                    Dim i As Integer = command.ExecuteNonQuery()
                End If

                datCalcTag = DateAdd(DateInterval.Day, 1, datCalcTag)
            Loop

            ' Setting the variable to Nothing keeps Finally from closing again; Finally closes
            ' only when an exception left the connection set.
            gCn.Close()
            gCn = Nothing

        Catch ex As Exception
            pstrError = ex.Message.ToString()
        Finally
            If Not IsNothing(gCn) Then
                gCn.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Loads all phases flagged Gerüst, then selects from Plan_Projektdaten the rows at each
    ''' project's latest date among those phases' BZPGUIDs. It keeps dates from today up to
    ''' GerüstStichtagPrüfung days ahead and returns them newest first. On an exception it sets
    ''' pstrError and returns Nothing.
    ''' </summary>
    Public Shared Function CheckGerüstPlanung(pdatStichtag As DateTime, ByRef pstrError As String) As List(Of CommonPlanBZP.DataObjects.Bauphase)

        Dim sqlCnSource As SqlClient.SqlConnection = Nothing

        Try

            Dim strSQL As String
            Dim command As SqlClient.SqlCommand
            Dim MasterDataSet As DataSet
            Dim DtA As SqlClient.SqlDataAdapter

            strSQL = "SELECT * FROM Plan_BZP_Bauphasen WHERE Gerüst = 'TRUE'"

            MasterDataSet = New DataSet()
            sqlCnSource = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            sqlCnSource.Open()

            command = New SqlClient.SqlCommand(strSQL, sqlCnSource)
            DtA = New SqlClient.SqlDataAdapter()
            DtA.SelectCommand = command
            Dim iCounter As Integer
            iCounter = DtA.Fill(MasterDataSet)

            Dim lisGerüste As New List(Of CommonPlanBZP.DataObjects.Bauphase)

            ' With no flagged phases the second query is skipped, because its OR list would be
            ' empty.
            If iCounter > 0 Then

                Dim strSelect As String = "SELECT * FROM Plan_Projektdaten as p1 WHERE ("

                Dim strTeilSelect As String = String.Empty

                For Each objRow As DataRow In MasterDataSet.Tables(0).Rows
                    ' The GUIDs are written inline with single quotes doubled; the same list is
                    ' built twice, once unqualified for p1 and once prefixed p2. for the subquery.
                    strSelect = strSelect & "BZPGUID = '" & objRow("BZPGUID").ToString.Replace("'", "''") & "' OR "
                    strTeilSelect = strTeilSelect & "p2.BZPGUID = '" & objRow("BZPGUID").ToString.Replace("'", "''") & "' OR "
                Next

                ' Drops the trailing " OR " (four characters), e.g. "BZPGUID = 'a' OR " becomes
                ' "BZPGUID = 'a'" before the closing bracket.
                strSelect = strSelect.Substring(0, strSelect.Length - 4) & ") "

                strTeilSelect = strTeilSelect.Substring(0, strTeilSelect.Length - 4)
                ' The correlated subquery takes, per PrjNr, the highest Datum among rows carrying
                ' any of the listed GUIDs, so each project returns only its rows on that date.
                strSelect = strSelect & " AND Datum = (SELECT MAX(Datum) FROM Plan_Projektdaten AS p2 WHERE p2.PrjNr = p1.PrjNr"
                strSelect = strSelect & " AND (" & strTeilSelect & "))"

                Dim GerüstDataSet As DataSet = New DataSet()
                command = New SqlClient.SqlCommand(strSelect, sqlCnSource)
                DtA = New SqlClient.SqlDataAdapter()
                DtA.SelectCommand = command
                iCounter = DtA.Fill(GerüstDataSet)

                If iCounter > 0 Then

                    For Each objRow As DataRow In GerüstDataSet.Tables(0).Rows

                        Dim datGerüstStichtag As Nullable(Of DateTime) = CDate(objRow("Datum"))

                        ' Past dates are dropped; today itself is kept.
                        If datGerüstStichtag < DateTime.Today Then
                            Continue For
                        End If

                        ' Days from today to the row's date, e.g. a date ten days ahead gives 10
                        ' and is kept under the default limit, while one 30 days ahead is skipped.
                        Dim lngTageDiff As Long = DateDiff(DateInterval.Day, DateTime.Today, datGerüstStichtag.Value)
                        ' A zero setting is replaced by 28 and written back into AppSettings, so
                        ' later reads in the session also see 28.
                        If AppSettings.EinstellungenFirma.GerüstStichtagPrüfung = 0 Then AppSettings.EinstellungenFirma.GerüstStichtagPrüfung = 28
                        If lngTageDiff > AppSettings.EinstellungenFirma.GerüstStichtagPrüfung Then
                            Continue For
                        End If

                        Dim strPrjNr As String = objRow("PrjNr").ToString
                        Dim bolReparatur As Boolean = CBool(objRow("Reparatur"))
                        Dim strURL As String = String.Empty
                        ' The URL is the Suchbegriff of the ProjektAuswahl entry with the same
                        ' PrjNr and Reparatur, or empty when none matches.
                        Dim objProjekt As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(f) f.PrjNr = strPrjNr AndAlso f.Reparatur = bolReparatur)

                        If Not IsNothing(objProjekt) Then
                            strURL = objProjekt.Suchbegriff
                        End If

                        lisGerüste.Add(New CommonPlanBZP.DataObjects.Bauphase With {.PrjNr = strPrjNr, .Reparatur = bolReparatur, .URL = strURL,
                                       .Bezeichnung = CStr(objRow("Bezeichnung")), .Gerüst = True, .GerüstStichtag = datGerüstStichtag, .BZPGUID = CStr(objRow("BZPGUID")).Trim})

                    Next

                End If

            End If

            If lisGerüste.Count > 0 Then
                ' Sorts by GerüstStichtag so the latest date comes first.
                lisGerüste = lisGerüste.OrderByDescending(Function(f) f.GerüstStichtag).ToList
            End If

            Return lisGerüste

        Catch ex As Exception
            pstrError = ex.Message.ToString()
        Finally
            If Not IsNothing(sqlCnSource) Then
                sqlCnSource.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' For each entry, changes Nummer to '9999' on the rows matching its PrjNr, Reparatur, Datum
    ''' and old Nummer, all over one open connection. There is no transaction, so updates made
    ''' before a failure remain.
    ''' </summary>
    Public Shared Sub ConvertToVorplanung(pConvertList As List(Of MitarbeiterZuordnung.RegisterFehlzeitenMitarbeiter), ByRef pstrError As String)
        Dim sqlCnSource As SqlClient.SqlConnection = Nothing
        Try
            sqlCnSource = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)

            sqlCnSource.Open()

            For Each objRow As MitarbeiterZuordnung.RegisterFehlzeitenMitarbeiter In pConvertList

                Dim strSQL As String = "UPDATE Plan_Projektdaten SET Nummer = '9999' WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur AND Datum = @Datum AND Nummer = @Nummer"

                Dim command = New SqlClient.SqlCommand(strSQL, sqlCnSource)
                command.Parameters.AddWithValue("@PrjNr", If(objRow.PrjNr, ""))
                ' Boolean.ToString gives "True" or "False", and the row must match this text.
                command.Parameters.AddWithValue("@Reparatur", objRow.Reparatur.ToString)
                command.Parameters.AddWithValue("@Datum", objRow.Datum.ToString("dd.MM.yyyy"))
                command.Parameters.AddWithValue("@Nummer", If(objRow.Nummer, ""))
                Dim intReturn As Integer = command.ExecuteNonQuery()

            Next

            sqlCnSource.Close()
            sqlCnSource = Nothing

        Catch ex As Exception
            pstrError = ex.Message.ToString()
        Finally
            If Not IsNothing(sqlCnSource) Then
                sqlCnSource.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Errors are raised as an exception carrying the repository message as inner exception, not
    ''' returned through a ByRef string.
    ''' </summary>
    Public Shared Function GetDataArbeitsauftraege() As List(Of Common.VB.Data.Entities.Arbeitsauftrag)
        Dim rep As New Common.VB.Data.Repositories.ArbeitsauftragRepository(AppSettings.DataAccess)
        Dim strErrMsg As String = ""
        Dim liSret As List(Of Common.VB.Data.Entities.Arbeitsauftrag) = rep.GetList(strErrMsg)

        If Not String.IsNullOrEmpty(strErrMsg) Then
            Throw New Exception("Fehler beim Laden der Arbeitsaufträge", New Exception(strErrMsg))
        End If

        Return liSret
    End Function

    ''' <summary>
    ''' Loads the categories and, like GetDataArbeitsauftraege, throws on a repository error.
    ''' </summary>
    Public Shared Function GetDataArbAufRubriken() As List(Of Common.VB.Data.Entities.ArbAufRubrik)
        Dim rep As New Common.VB.Data.Repositories.ArbAufRubrikRepository(AppSettings.DataAccess)
        Dim strErrMsg As String = ""
        Dim liSret As List(Of Common.VB.Data.Entities.ArbAufRubrik) = rep.GetList(strErrMsg)

        If Not String.IsNullOrEmpty(strErrMsg) Then
            Throw New Exception("Fehler beim Laden der Rubriken", New Exception(strErrMsg))
        End If

        ' The colour default is applied only to the returned objects and is not saved back here.
        For Each ent As Common.VB.Data.Entities.ArbAufRubrik In liSret
            If String.IsNullOrEmpty(ent.Farbe) Then
                ent.Farbe = "#FF0000" 'Default rot
            End If
        Next

        Return liSret
    End Function

    ''' <summary>
    ''' Dokumente laden
    ''' </summary>
    ''' <param name="plisDokumentGUIDs">GUIDs der Dokumente, die geladen werden sollen</param>
    ''' <returns>Liste mit Dokumenten</returns>
    Public Shared Function GetDataDmsDokumenteByDokumentGUIDs(plisDokumentGUIDs As List(Of String)) As List(Of Dokumentenmanagement.API.Dokument)

        ' Both guards run before the empty-list shortcut, so a missing DMS interface fails even
        ' for an empty request.
        If plisDokumentGUIDs Is Nothing Then Throw New ArgumentNullException(NameOf(plisDokumentGUIDs))
        If IsNothing(AppSettings.DokuMan) Then Throw New InvalidOperationException("Die Schnittstelle zu WinArchivDMS wurde noch nicht initialisiert.")

        ' An empty request returns an empty list without calling the DMS.
        If plisDokumentGUIDs.Count = 0 Then
            Return New List(Of Dokumentenmanagement.API.Dokument)
        End If

        ' For GUIDs "a" and "b" with FirmenNr 5 this gives FirmenNr=5 AND (d.DokumentGUID='a' OR
        ' d.DokumentGUID='b'). Nothing entries become empty strings, and quotes are doubled.
        Dim strSQL As String = $"FirmenNr={AppSettings.FirmenNr} AND (d.DokumentGUID='{String.Join("' OR d.DokumentGUID='", plisDokumentGUIDs.Select(Function(g) If(g, "").Replace("'", "''")))}')"

        Dim liSret As List(Of Dokumentenmanagement.API.Dokument) = AppSettings.DokuMan.GetDokumenteBySQL(strSQL, False, False)

        ' The DMS interface reports failure through LastError rather than an exception, so it is
        ' checked right after the call.
        If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
            Throw New Exception("Fehler beim Laden der Dokumente", New Exception(AppSettings.DokuMan.LastError))
        End If

        Return liSret

    End Function

    ''' <summary>
    ''' Returns True and sets pstrBZPGuid only when the first Typ 0 row for the project, repair flag
    ''' and date has a non-null BZPGUID. Otherwise it returns False and leaves pstrBZPGuid
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetBZPGUIDFromProjektdaten(pstrPrjNr As String, pbolReparatur As Boolean, pdatStichtag As DateTime, ByRef pstrErrror As String, ByRef pstrBZPGuid As String) As Boolean

        Dim sqlCnSource As SqlClient.SqlConnection = Nothing

        Try

            GetBZPGUIDFromProjektdaten = False
            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur AND Datum = @Datum AND Typ = 0"
            Dim objDataSet As New DataSet()
            sqlCnSource = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objcommand As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, sqlCnSource)
            objcommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            ' Here the repair flag is sent as "True"/"False", whereas InsertResourcen writes
            ' "TRUE"/"FALSE".
            objcommand.Parameters.AddWithValue("@Reparatur", If(pbolReparatur, "True", "False"))
            objcommand.Parameters.AddWithValue("@Datum", pdatStichtag.ToString("dd.MM.yyyy"))
            Dim objAdapter As New SqlClient.SqlDataAdapter()

            objAdapter.SelectCommand = objcommand
            ' SqlDataAdapter.Fill opens a closed connection itself and closes it again after
            ' reading.
            objAdapter.Fill(objDataSet)

            sqlCnSource.Open()
            If objDataSet.Tables(0).Rows.Count > 0 Then
                If Not IsDBNull(objDataSet.Tables(0).Rows(0)("BZPGUID")) Then
                    pstrBZPGuid = objDataSet.Tables(0).Rows(0)("BZPGUID").ToString
                    GetBZPGUIDFromProjektdaten = True
                End If
            End If

        Catch ex As Exception
            pstrErrror = ex.Message.ToString()
        Finally
            ' The connection is closed here only when it is still open at this point.
            If sqlCnSource.State = ConnectionState.Open Then
                sqlCnSource.Close()
                sqlCnSource = Nothing
            End If
        End Try

    End Function


End Class
End Namespace
