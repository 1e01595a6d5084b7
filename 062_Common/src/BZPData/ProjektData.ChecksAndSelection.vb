' Shared query helpers of ProjektData that read planning, wage, invoice and settings tables over
' SqlClient and turn the rows into counts, dates, strings, index lists and data objects. Each
' function opens its own connection, fills a DataSet and closes the connection in a Finally block
' or right after the fill. On failure a function either shows the error through CdMsgBox or hands
' the message back in a ByRef error text, then falls back to 0, "", Nothing or an empty list.
' CheckNachkalkulationMitarbeiterAusPlaner chains two queries: staff numbers from
' Plan_Projektdaten are matched to Mitarbeiter records, and their RecordNr values filter
' Nachka_Lohnwerte. CheckProjektdatenBZP only prepares INSERT statements, stored in checkbox tags,
' for BZP GUIDs that have no build phase. The two setting readers share one private helper that
' picks the company or global table.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports System.Linq
Imports CommonPlanBZP.DataObjects
Imports SD = System.Data

Namespace BZPData
Partial Public Class ProjektData

#Region "Funktionen Nachkalkulation"
    ''' <summary>Prüft, ob es im Planer Lohnwerte von Mitarbeitern gibt, die gemäß BZP schon abgeschlossen sind (Nummer ungleich "9999")</summary>
    ''' <param name="pstrPrjNr">Auftragsnummer</param>
    ''' <param name="pbolReparatur">Reparatur ja/nein</param>
    ''' <param name="pdatStart">Startdatum</param>
    ''' <param name="pdatEnde">Enddatum</param>
    ''' <param name="pdatLastBuchungLohnwert">Letzte Buchung im Lohnwert</param>
    ''' <param name="pintBezügePlanProjektdaten">Anzahl der Bezüge, die der Mitarbeiter im Zeitraum im Planer hat</param>
    ''' <returns>Anzahl</returns>
    Public Shared Function CheckNachkalkulationMitarbeiterAusPlaner(ByRef pstrPrjNr As String, pbolReparatur As Boolean, pdatStart As Date, pdatEnde As Date, ByRef pdatLastBuchungLohnwert As Date, ByRef pintBezügePlanProjektdaten As Integer) As Integer
        ' One connection serves both queries below; it is opened once before the first fill and
        ' closed in Finally only if it is still open.
        Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            ' The whole staff list is loaded first so that each planner number can be matched to
            ' its RecordNr in memory instead of with a query per number.
            Dim objListMitarbeiter As List(Of DataObjects.Mitarbeiter) = GetDataMitarbeiter(False, False)
            Dim strSQL As String
            ' Only rows with Typ = 0 are read. The repair flag is written as 'TRUE' or 'FALSE',
            ' and both dates as dd.MM.yyyy text, with both bounds inclusive.
            strSQL = "SELECT Nummer FROM Plan_Projektdaten WHERE (PrjNr = @PrjNr) AND (Reparatur = " & IIf(pbolReparatur, "'TRUE'", "'FALSE'") & ") AND " &
                     "(Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatEnde.ToString("dd.MM.yyyy") & "') AND (Typ = 0)"
            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            ' A Nothing project number is sent as an empty string.
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            Dim sqlAdapter As New SqlDataAdapter
            sqlConn.Open()
            sqlAdapter.SelectCommand = sqlCmd
            Dim DatSet As New DataSet
            Dim intRows As Integer = sqlAdapter.Fill(DatSet)
            Dim lstNummernPlanProjektdaten As New List(Of String)
            If intRows > 0 Then
                For Each objRow As DataRow In DatSet.Tables(0).Rows
                    ' Number "9999" is skipped and repeats are dropped, so the list holds each
                    ' other number once; rows 12, 12, 9999, 15 give {12, 15} and a count of 2.
                    If objRow("Nummer").ToString <> "9999" Then
                        If lstNummernPlanProjektdaten.IndexOf(CType(objRow("Nummer"), String)) < 0 Then
                            lstNummernPlanProjektdaten.Add(CType(objRow("Nummer"), String))
                        End If
                    End If
                Next
            End If
            If lstNummernPlanProjektdaten.Count > 0 Then
                ' This ByRef count is set only when at least one number was found; otherwise the
                ' caller's value is left as it was.
                pintBezügePlanProjektdaten = lstNummernPlanProjektdaten.Count
                ' The WHERE clause ends with an open bracket that the loop fills with one OR
                ' condition per matched employee.
                strSQL = "SELECT RecordNr, Datum FROM Nachka_Lohnwerte WHERE (PrjNr = @PrjNr) AND (Reparatur = " & IIf(pbolReparatur, "'TRUE'", "'FALSE'") & ") AND " &
                         "(Datum >= '" & pdatStart.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatEnde.ToString("dd.MM.yyyy") & "') AND ("

                For Each strNumber As String In lstNummernPlanProjektdaten
                    ' The loop variable is copied into a local so the Find lambda captures this
                    ' value.
                    Dim strNummer As String = strNumber
                    ' A number with no matching Mitarbeiter adds no condition, so its wage rows
                    ' are not counted.
                    Dim objMitarbeiter As DataObjects.Mitarbeiter = objListMitarbeiter.Find(Function(p) p.Nummer = strNummer)
                    If Not IsNothing(objMitarbeiter) Then
                        Dim lngRecordNrMitarbeiter As Long = objMitarbeiter.RecordNr
                        ' For RecordNr 7 and 9 the bracket grows to "MitarbeiterRecNr = 7 OR
                        ' MitarbeiterRecNr = 9 OR ", and the trailing " OR " is trimmed below.
                        strSQL &= "MitarbeiterRecNr = " & objMitarbeiter.RecordNr.ToString & " OR "
                    End If
                Next
                ' This cuts the trailing " OR " (4 characters) left by the last condition and
                ' closes the bracket opened after the date filter. Without any condition the
                ' bracket holds "1 = 0", so no wage row is read.
                strSQL = If(strSQL.EndsWith(" OR "), strSQL.Substring(0, strSQL.Length - 4), strSQL & "1 = 0") & ")"
                sqlCmd = New SqlCommand(strSQL, sqlConn)
                sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
                sqlAdapter = New SqlDataAdapter
                sqlAdapter.SelectCommand = sqlCmd
                DatSet = New DataSet
                intRows = sqlAdapter.Fill(DatSet)
                ' 01.01.2000 is the floor for the latest wage date; it stays if no row is found or
                ' every Datum is null.
                pdatLastBuchungLohnwert = New Date(2000, 1, 1)
                For Each objRow As DataRow In DatSet.Tables(0).Rows
                    If Not IsDBNull(objRow("Datum")) Then
                        If CDate(objRow("Datum")) > pdatLastBuchungLohnwert Then
                            pdatLastBuchungLohnwert = CDate(objRow("Datum"))
                        End If
                    End If
                Next
                ' The result is the number of wage rows found, not the number of employees.
                Return intRows
            Else
                Return 0
            End If
        Catch ex As Exception
            ' After an error the ByRef outputs may already be partly set even though 0 is
            ' returned.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return 0
        Finally
            If sqlConn.State = ConnectionState.Open Then
                sqlConn.Close()
                sqlConn = Nothing
            End If
        End Try
    End Function
#End Region

#Region "Funktionen BZP"
    ''' <summary>Wenn in Projektdaten keine Beziehung zu BZP mehr besteht (z.B. wenn das BZP-Fenster nicht geöffnet wurde, Option BZP-Reorganisation angeboten)</summary>
    ''' <param name="pdatVon">Projektdaten: Datum von</param>
    ''' <param name="pdatBis">Projektdaten: Datum bis</param>
    ''' <param name="pchkPrüfProtokollList">Liste der Korrekturanweisungen</param>
    Public Shared Function CheckProjektdatenBZP(pdatVon As Date, pdatBis As Date, ByRef pchkPrüfProtokollList As List(Of CheckBox)) As Boolean
        Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Dim intFehler As Integer = 0
        Try
            Dim strPrjNr As String = String.Empty
            ' Project data rows for the period are read through PlanBZPData, and the BZP GUIDs
            ' that already have a build phase come from GetBZPGUIDBauphasen.
            Dim DatSet As DataSet = PlanBZPData.GetDataProjektDatenZeitraum(strPrjNr, "", False, pdatVon, pdatBis, True, True)
            Dim DatSetBauphasen As DataSet = GetBZPGUIDBauphasen()
            ' GUIDs already queued go into this list, so a GUID found on many project data rows
            ' gets a single INSERT.
            Dim lstAngelegt As New List(Of String)
            For Each objRow As DataRow In DatSet.Tables(0).Rows
                Dim strBZPGUID As String = String.Empty
                If Not IsDBNull(objRow("BZPGUID")) Then
                    strBZPGUID = objRow("BZPGUID").ToString
                End If
                ' Rows with a null or empty BZPGUID cannot be matched and are skipped.
                If strBZPGUID = String.Empty Then Continue For
                Dim objFoundRows() As DataRow
                ' The GUID is placed in a DataTable.Select filter expression to find an existing
                ' build phase with the same GUID.
                objFoundRows = DatSetBauphasen.Tables(0).Select("BZPGUID = '" & strBZPGUID & "'")
                If objFoundRows.Length = 0 Then
                    If IsNothing(lstAngelegt.Find(Function(p) p = strBZPGUID)) Then
                        ' The new phase name follows the pattern "Reorg [yyMMdd-HH:mm]", built
                        ' from the current date and time.
                        Dim strBauphase As String = "Reorg [" & Date.Today.ToString("yyMMdd") & "-" & Now.ToString("HH:mm") & "]"
                        Dim strRowPrjNr As String = objRow("PrjNr").ToString
                        Dim datDatum As Date = CDate(objRow("Datum"))
                        Dim bolReparatur As Boolean = False
                        If Not IsDBNull(objRow("Reparatur")) Then
                            bolReparatur = CBool(objRow("Reparatur"))
                        End If
                        Dim strSQL As String = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, Reparatur, BZPGUID"
                        strSQL &= ", PA_Index, KO_Index"
                        strSQL &= ") VALUES ("
                        ' The new phase takes the project number, repair flag and GUID of the
                        ' first row seen with this GUID. It gets Bauphase 1, Dauer 1, no staff or
                        ' effort, Beginn 01.01.2000, and PA_Index and KO_Index of 0.
                        strSQL &= "'" & strRowPrjNr & "', 1, '" & strBauphase & "', 1, 0, 0, '" & New Date(2000, 1, 1).ToString("dd.MM.yyyy") & "', " & If(bolReparatur, "'TRUE'", "'FALSE'") & ", '" & strBZPGUID & "'"
                        strSQL &= ", 0, 0"
                        strSQL &= ")"
                        lstAngelegt.Add(strBZPGUID)
                        ' Each planned INSERT becomes a pre-checked checkbox that shows the
                        ' project and the row's date and keeps the SQL in Tag. Nothing is written
                        ' to the database here; the caller gets the list back by reference.
                        pchkPrüfProtokollList.Add(New CheckBox With {.IsChecked = True, .Content = "Projekt: " & strRowPrjNr & " - Datum: " & datDatum.ToString("dd.MM.yyyy"), .Tag = strSQL})
                    Else
                        Continue For
                    End If
                    Continue For
                End If
            Next
            ' True is returned after a full scan, whether or not any statement was queued.
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If sqlConn.State = ConnectionState.Open Then
                sqlConn.Close()
                sqlConn = Nothing
            End If
        End Try
    End Function

    Public Shared Function GetDataSollStundenProjektergebnis(ByRef pstrPrjNr As String) As Double
        Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            Dim dblSollStundenProjektergebnis As Double = 0

            ' Only the first result row is used; if there is no row or Soll_StdProjekt is null,
            ' the result is 0.
            Dim sqlCmd As New SqlCommand("SELECT * FROM Projek_Projektergebnis WHERE PrjNr = @PrjNr", sqlConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            Dim sqlAdapter As New SqlDataAdapter

            sqlConn.Open()

            sqlAdapter.SelectCommand = sqlCmd
            Dim DatSet As New DataSet
            Dim intRows As Integer = sqlAdapter.Fill(DatSet)
            sqlConn.Close()
            sqlConn = Nothing

            If DatSet.Tables(0).Rows.Count > 0 Then
                If Not IsDBNull(DatSet.Tables(0).Rows(0)("Soll_StdProjekt")) Then
                    dblSollStundenProjektergebnis = CDbl(DatSet.Tables(0).Rows(0)("Soll_StdProjekt"))
                End If
            End If
            ' Math.Round with no mode rounds halves to the even number, so 12.5 becomes 12 and
            ' 13.5 becomes 14.
            Return Math.Round(dblSollStundenProjektergebnis, 0)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            ' After a normal read sqlConn is already Nothing, so this close runs only when an
            ' error struck before that point.
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Gets the list through GetDataProjektAuswahl with pbolAktiviert False and returns the first
    ''' entry. It returns Nothing on an error text, on an empty or missing list, or on an exception;
    ''' only the "not found" case leaves the error text empty.
    ''' </summary>
    Public Shared Function GetDataProjektAuswahlByPrjNr(ByRef prefstrErrorText As String, pstrPrjNr As String, pbolReparatur As Boolean) As DataObjects.ProjektAuswahl
        prefstrErrorText = ""
        Try
            Dim lstProjektAuswahl As List(Of DataObjects.ProjektAuswahl)
            lstProjektAuswahl = GetDataProjektAuswahl(prefstrErrorText, False, pstrPrjNr, pbolReparatur)
            If Not String.IsNullOrEmpty(prefstrErrorText) Then
                Return Nothing
            End If
            If IsNothing(lstProjektAuswahl) OrElse lstProjektAuswahl.Count = 0 Then Return Nothing
            Return lstProjektAuswahl(0)
        Catch ex As Exception
            prefstrErrorText = ex.Message
            Return Nothing
        End Try
    End Function
    Public Shared Function GetDataProjektAuswahl(ByRef prefstrErrorText As String, pbolAktiviert As Boolean, Optional pstrPrjNr As String = "", Optional pbolReparatur As Boolean = False) As List(Of DataObjects.ProjektAuswahl)
        prefstrErrorText = ""
        Try
            ' A True pbolAktiviert is passed on as True; False is passed as Nothing of Boolean?,
            ' not as False.
            Dim lstProjektPlan As List(Of DataObjectProjektPlanBZP) = PlanBZPData.GetDataProjektPlanBZP(prefstrErrorText, If(pbolAktiviert, True, CType(Nothing, Boolean?)), pstrPrjNr, pbolReparatur)
            Dim strSQL As String = "select Nummer, Name1 from SMitarb_Stammdaten"
            ' Names from SMitarb_Stammdaten are keyed by staff number; if a number occurs twice,
            ' the later row's name wins.
            Dim DatSet As DataSet = GlobalSettings.DataAccess.DBSelectDS("SMitarb", strSQL, Nothing)
            Dim MapPersNrName As New Dictionary(Of String, String)
            For Each objRow As DataRow In DatSet.Tables(0).Rows
                MapPersNrName(Common.VB.Classes.DataAccess.CStr(objRow("Nummer"))) = Common.VB.Classes.DataAccess.CStr(objRow("Name1"))
            Next

            Dim result = New List(Of DataObjects.ProjektAuswahl)()
            For Each Projekt In lstProjektPlan
                Dim objProjektAuswahl = New DataObjects.ProjektAuswahl()
                ' The binding flags limit the copied members to public instance members declared
                ' on the type itself, leaving out inherited ones.
                objProjektAuswahl.MapFrom(Of DataObjectProjektPlanBZP)(Projekt, BindingFlags.DeclaredOnly Or
                                                                          BindingFlags.Instance Or
                                                                          BindingFlags.Public)
                With objProjektAuswahl
                    .SelectAll = "*"
                    ' Both build phase dates start at 01.01.2000 for every entry, and SelectAll is
                    ' set to "*".
                    .BauphaseFirst = New Date(2000, 1, 1)
                    .BauphaseLast = New Date(2000, 1, 1)
                    ' TryGetValue writes Nothing into BauleiterName when the staff number is
                    ' unknown; the next line turns that into an empty string.
                    MapPersNrName.TryGetValue(.BauleiterPersNr, .BauleiterName)
                    .BauleiterName = If(.BauleiterName, "")
                End With
                result.Add(objProjektAuswahl)
            Next

            Return result
        Catch ex As Exception
            prefstrErrorText = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <returns>
    ''' "" bei Fehler oder falls es im Projektdatenraum keinen Datensatz gibt<br/>
    ''' "Standardprojekt" falls die FMIndex-Einstellung ein Standardprojekt zeigt<br/>
    ''' "InvalidResource" falls das BZPGuid der angefragten Bauphase gefunden wurde<br/>
    ''' "Projektbezeichnung (Kunde)" im Normalfall<br/>
    ''' </returns>
    Public Shared Function GetDataResourceVerplantZeitraum(ByRef pstrErrorText As String, pintFMIndex As Integer, pBauphaseZiel As Bauphase) As String
        Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try
            ' Reads every planner row of the resource (FM_Index) between the target phase's Beginn
            ' and Ende, with both dates inclusive.
            Dim strSQL As String = "SELECT * FROM Plan_ProjektDaten WHERE " &
                                       "(FM_Index = " & pintFMIndex.ToString & ") " &
                                       "AND (Datum >= '" & pBauphaseZiel.Beginn.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pBauphaseZiel.Ende.ToString("dd.MM.yyyy") & "')"
            Dim DatSet As New DataSet

            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            Dim sqlAdapter As New SqlDataAdapter

            sqlConn.Open()

            sqlAdapter.SelectCommand = sqlCmd
            Dim intRows As Integer = sqlAdapter.Fill(DatSet)
            sqlConn.Close()
            sqlConn = Nothing

            If DatSet.Tables(0).Rows.Count > 0 Then
                For Each objRow As DataRow In DatSet.Tables(0).Rows
                    ' A row whose BZPGUID equals the target phase's URL makes the result
                    ' "InvalidResource", and this check comes before any project lookup.
                    If Not IsDBNull(objRow!BZPGUID) AndAlso objRow!BZPGUID = pBauphaseZiel.URL Then
                        Return "InvalidResource"
                    End If
                Next
                ' Only the first row's project number decides the rest; "99999999" is reported as
                ' "Standardprojekt".
                Dim strPrjNr As String = CStr(DatSet.Tables(0).Rows(0)("PrjNr"))
                If strPrjNr = "99999999" Then
                    Return "Standardprojekt"
                Else
                    ' Other project numbers are looked up in AppSettings.ProjektAuswahl; if none
                    ' matches, the result is "".
                    For Each objProjektAuswahl As DataObjects.ProjektAuswahl In AppSettings.ProjektAuswahl
                        If objProjektAuswahl.PrjNr = strPrjNr Then
                            Return objProjektAuswahl.PrjBezeichnung & " (" & objProjektAuswahl.Kunde & ")"
                        End If
                    Next
                    Return ""
                End If
            Else
                Return ""
            End If
        Catch ex As Exception
            pstrErrorText = ex.Message
            Return ""
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try
    End Function

    ''' <summary>Alle Rechnungen anschauen und Datum, Nettobetrag, RechnungsArt, Rechnungsnr anzeigen</summary>
    ''' <param name="pstrPrjNr">Projektnummer</param>
    Public Shared Function GetDataRechnungen(pstrPrjNr As String) As List(Of DataObjects.ProjektRechnung)
        Dim objListRetData As New List(Of DataObjects.ProjektRechnung)
        ' Invoices are matched on RepPrjNr and come back sorted by date.
        Dim strSQL As String = "SELECT Datum, RechnungsNr, Rechnungsart, Nettobetrag FROM Rechaus_Rechnungen WHERE RepPrjNr = @PrjNr ORDER BY Datum"
        Dim DatSet As New DataSet
        Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try

            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))

            Dim sqlAdapter As New SqlDataAdapter

            sqlConn.Open()

            sqlAdapter.SelectCommand = sqlCmd
            Dim intRows As Int32 = sqlAdapter.Fill(DatSet)
            sqlConn.Close()
            sqlConn = Nothing

            If DatSet.Tables(0).Rows.Count > 0 Then
                For Each objRow As DataRow In DatSet.Tables(0).Rows
                    Dim objRetData As New DataObjects.ProjektRechnung
                    With objRetData
                        ' Null columns get fixed values: date 01.01.2000, amount 0, and "?" for
                        ' type and number.
                        .Datum = CDate(IIf(IsDBNull(objRow("Datum")), New DateTime(2000, 1, 1), objRow("Datum")))
                        .Nettobetrag = CDbl(IIf(IsDBNull(objRow("Nettobetrag")), 0, objRow("Nettobetrag")))
                        .RechnungsArt = CStr(IIf(IsDBNull(objRow("RechnungsArt")), "?", objRow("RechnungsArt")))
                        .RechnungsNr = CStr(IIf(IsDBNull(objRow("RechnungsNr")), "?", objRow("RechnungsNr")))
                    End With
                    objListRetData.Add(objRetData)
                Next
            End If
            Return objListRetData

        Catch ex As Exception
            ' Errors are shown in a message, and an empty list is returned.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New List(Of DataObjects.ProjektRechnung)
        Finally
            If sqlConn IsNot Nothing Then sqlConn.Close()
        End Try

    End Function

    ''' <summary>Liefert alle projekte entsprechend der Parameter</summary>
    ''' <param name="pstrBZPGUID">gesuchtes BZPGUID</param>
    ''' <param name="pintTyp">0 - Standard, 1 - Sondersetzungen</param>
    ''' <returns>Liste der Index zu den gefundenen Projektdaten</returns>
    Public Shared Function GetListOfIndexFromProjektDaten(pstrBZPGUID As String, pintTyp As Integer) As List(Of Integer)
        Dim lstRückgabe As New List(Of Integer)
        Dim DatSet As New DataSet
        Try
            Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            ' BZPGUID goes in as a parameter, and the type is added as plain number text.
            Dim sqlCmd As New SqlCommand("SELECT * FROM Plan_Projektdaten WHERE BZPGUID = @BZPGUID AND Typ = " & pintTyp.ToString, sqlConn)
            sqlCmd.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, ""))
            Dim sqlAdapter As New SqlDataAdapter
            sqlConn.Open()
            sqlAdapter.SelectCommand = sqlCmd
            sqlAdapter.Fill(DatSet)
            sqlConn.Close()
            sqlConn = Nothing

            For Each objRow As DataRow In DatSet.Tables(0).Rows
                ' Repeated FM_Index values are dropped while first-seen order is kept; rows with
                ' index 3, 5, 3 give {3, 5}.
                If lstRückgabe.IndexOf(CType(objRow("FM_Index"), Integer)) < 0 Then
                    lstRückgabe.Add(CType(objRow("FM_Index"), Integer))
                End If
            Next

            Return lstRückgabe
        Catch ex As Exception
            ' Any error gives an empty list without a message, the same result as no matching
            ' rows.
            Return New List(Of Integer)
        End Try
    End Function

    ''' <summary>
    ''' Reads one setting value from the global table when pbolGlobal is True and from the company
    ''' table otherwise.
    ''' </summary>
    Private Shared Function GetDataWinPlanerEinstellung(pbolGlobal As Boolean, pstrEinstellung As String, pstrUserID As String) As String

        Dim strTable As String = If(pbolGlobal, "XPLANERGlobal_Einstellungen", "XPLANER_Einstellungen")
        ' LIKE is used, so wildcards in pstrEinstellung match several settings, and top(1) keeps
        ' only the first row the server returns. An empty or Nothing user ID also matches rows
        ' whose UserID is null.
        Dim strSQL As String = "select top(1) Wert from " & strTable & " where Einstellung like @Einstellung and (UserID = @UserID" & If(String.IsNullOrEmpty(pstrUserID), " or UserID is null", "") & ")"
        Dim dctParameter As New Dictionary(Of String, Object)
        dctParameter.Add("Einstellung", pstrEinstellung)
        dctParameter.Add("UserID", pstrUserID)
        Return Common.VB.Classes.DataAccess.CStr(AppSettings.DataAccess.DBScalar("XPLANER", strSQL, dctParameter))
    End Function
    ''' <summary>
    ''' Reads from XPLANER_Einstellungen.
    ''' </summary>
    Public Shared Function GetDataWinPlanerEinstellungFirma(pstrEinstellung As String, pstrUserID As String) As String
        Return GetDataWinPlanerEinstellung(False, pstrEinstellung, pstrUserID)
    End Function

    ''' <summary>
    ''' Reads from XPLANERGlobal_Einstellungen.
    ''' </summary>
    Public Shared Function GetDataWinPlanerEinstellungGlobal(pstrEinstellung As String, pstrUserID As String) As String
        Return GetDataWinPlanerEinstellung(True, pstrEinstellung, pstrUserID)
    End Function

    Public Shared Function GetDataWinPlanerPRIndex(pstrPrjNr As String) As Integer
        Dim strSQL As String = ""
        Dim DatSet As New DataSet
        Try
            ' The project is looked up by PR_Nummer in Plan_Projekte, and the first row's PR_Index
            ' is returned.
            strSQL = "SELECT * FROM Plan_Projekte WHERE PR_Nummer = @PrjNr"

            Dim sqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)

            Dim sqlCmd As New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))

            Dim sqlAdapter As New SqlDataAdapter

            sqlConn.Open()

            sqlAdapter.SelectCommand = sqlCmd
            sqlAdapter.Fill(DatSet)
            sqlConn.Close()
            sqlConn = Nothing

            If DatSet.Tables(0).Rows.Count > 0 Then
                Return CType(DatSet.Tables(0).Rows(0)("PR_Index"), Integer)
            Else
                ' Returning Nothing from an Integer function yields 0, so "not found" and "error"
                ' both return 0.
                Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
#End Region

End Class
End Namespace
