' Loads planning data from SQL Server into the data objects the planner works with. It covers
' wage-hour bookings for a period, employees with their column indices, work notes, the project
' quick-selection list, employee-to-project assignments, supplementary day info, project starts
' and the day or week plan. Several methods join a raw table read in memory with lists fetched
' elsewhere (AppSettings.Mitarbeiter, PlanBZPData) by number or by an "R"/"P"-prefixed project
' key. Queries either open a SqlConnection directly and fill a DataSet, closing it in a Finally,
' or go through AppSettings.DataAccess.DBSelectDS with a parameter dictionary.
' GetDataProjekteTagesplanung calls GetDataProjekteStart and overwrites AppSettings.Bauphasen, and
' GetDataPlanArbeitsnotizen falls back to GetDataProjektePlanZusatzInfo.
Imports System.Data.SqlClient
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.ExtensionMethods
Imports Common.VB.Data.Entities
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports DataObjects

Namespace PlanData
Partial Public Class ProjektData

#Region "Public function"

#Region "GetData:"
    ''' <summary>
    ''' Reads the Nachka_Lohnwerte rows whose Datum lies in the inclusive range and turns them into
    ''' DataObjectLohnwertErfassung entries. Only rows whose MitarbeiterRecNr matches an entry in
    ''' AppSettings.Mitarbeiter are kept, so that list must already be loaded, and rows for unknown
    ''' employees are silently dropped. On any exception the ByRef text gets the message and an
    ''' empty list is returned, so callers must check the text rather than test for Nothing.
    ''' </summary>
    Public Shared Function GetDataLohnwerteZeitraum(ByVal pdatZeitraumVon As Date, ByVal pdatZeitraumBis As Date, ByRef prefstrErrMsg As String) As List(Of DataObjectLohnwertErfassung)

        Dim mySQL As String
        Dim myDataSet As DataSet
        Dim mySQLConn As SqlConnection
        Dim myDataAdapter As SqlDataAdapter
        Dim cmdSqlCommand As SqlCommand
        Dim bolImpoZeitApp As Boolean
        Dim visImpoZeitApp As Visibility

        Try

            ' Reset first so that a successful call always leaves the error text empty.
            prefstrErrMsg = ""
            mySQL = "SELECT * FROM Nachka_Lohnwerte WHERE (Datum >= '" & pdatZeitraumVon.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatZeitraumBis.ToString("dd.MM.yyyy") & "')"

            myDataSet = New DataSet
            mySQLConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            cmdSqlCommand = New SqlCommand(mySQL, mySQLConn)
            myDataAdapter = New SqlDataAdapter
            ' Open runs outside the inner Try, so a failure here goes straight to the outer Catch;
            ' once open, the Finally closes the connection even when Fill throws.
            mySQLConn.Open()
            myDataAdapter.SelectCommand = cmdSqlCommand
            Try
                myDataAdapter.Fill(myDataSet)
            Finally
                mySQLConn.Close()
            End Try
            mySQLConn = Nothing

            Dim lstLohnwerte As New List(Of DataObjectLohnwertErfassung)
            For Each dtr As DataRow In myDataSet.Tables(0).Rows

                Dim bzpMitarbeiterRecNr As Integer = DataAccess.CInt(dtr("MitarbeiterRecNr"))

                Dim ds As DataObjects.DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(c) c.RecordNr = bzpMitarbeiterRecNr)
                If Not IsNothing(ds) Then
                    Dim strProjNr As String = DataAccess.CStr(dtr("PrjNr"))
                    ' A new GUID is generated on every load, so the same database row gets a
                    ' different GUID on each call.
                    Dim strGUID As String = Guid.NewGuid.ToString
                    Dim strMA_Nummer As String = ds.Nummer
                    bolImpoZeitApp = DataAccess.CBool(dtr("ImpoZeitApp"))
                    ' The ImpoZeitApp flag decides whether the ZeitKommt/ZeitGeht values are
                    ' shown: Visible when true, Collapsed otherwise.
                    visImpoZeitApp = If(bolImpoZeitApp, Visibility.Visible, Visibility.Collapsed)

                    ' Hours start at zero on a fresh Lohnart list from GetNewLohnartenInstance,
                    ' and the loop below adds to both. Datum falls back to 1/1/2000 when
                    ' DataAccess.CDate yields Nothing.
                    Dim myLN As New DataObjectLohnwertErfassung With {
                        .Changed = False,
                        .PrjNr = DataAccess.CStr(dtr("PrjNr")),
                        .ListIndexProjekt = 0,
                        .Datum = If(DataAccess.CDate(dtr("Datum")), #1/1/2000#),
                        .RecordNr = DataAccess.CInt(dtr("RecordNr")),
                        .MitarbeiterRecNr = bzpMitarbeiterRecNr,
                        .MA_Nummer = strMA_Nummer,
                        .StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(False, False),
                        .StundenGesamt = 0.0,
                        .StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(0.0),
                        .Reparatur = DataAccess.CBool(dtr("Reparatur")),
                        .GUID = strGUID,
                        .Tätigkeit = DataAccess.CStr(dtr("Taetigkeit2")),
                        .ZeitKommt = DataAccess.CDate(dtr("ZeitKommt")),
                        .ZeitGeht = DataAccess.CDate(dtr("ZeitGeht")),
                        .KommtGehtVisibility = visImpoZeitApp,
                        .ImpoZeitApp = bolImpoZeitApp
                    }

                    Dim intCounter As Integer = 0
                    ' Each row holds up to ten hour/wage-type pairs in the columns
                    ' Stunden_1..Stunden_10 and LohnartRecNr_1..LohnartRecNr_10, and zero-hour
                    ' slots are skipped.
                    For intStd = 1 To 10
                        ' calculating
                        Dim sngLoopStd As Single = DataAccess.CDbl(dtr("Stunden_" & intStd.ToString))

                        If sngLoopStd = 0.0 Then Continue For

                        ' The counter is raised before the wage type is looked up, so a nonzero
                        ' slot whose LohnartRecNr is not in the list still counts but adds no
                        ' hours.
                        intCounter += 1
                        Dim intLnRecNr As Integer = DataAccess.CInt(dtr("LohnartRecNr_" & intStd.ToString))
                        Dim objLohnart = myLN.StundenLohnartVerbucht.Find(Function(c) c.RecordNr = intLnRecNr)
                        If Not IsNothing(objLohnart) Then

                            ' Uses += so two slots booked to the same wage type accumulate.
                            ' Example: Stunden_1 = 4 on type A and Stunden_3 = 3.5 on type B give
                            ' A = 4, B = 3.5 and StundenGesamt = 7.5. LohnartenInfo gets both
                            ' names with two decimals, and intCounter = 2.
                            objLohnart.Stunden += sngLoopStd
                            myLN.LohnartenInfo = myLN.LohnartenInfo & objLohnart.Bezeichnung & " (" & sngLoopStd.ToString("0.00") & ") "
                            myLN.StundenGesamt += sngLoopStd
                            myLN.StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(myLN.StundenGesamt)
                        End If
                    Next

                    ' More than one nonzero slot means the total is split over several wage types,
                    ' so the total column is locked and ZusatzInfo tells the user to edit through
                    ' the Lohnarten column.
                    If intCounter > 1 Then
                        myLN.StdGesamtIsEnabled = False
                        myLN.ZusatzInfo = "Sie können den Wert in den Spalten 'Std. (HH:MM)' bzw. 'Std. (dez.)' nicht direkt bearbeiten da Buchungen auf mehrere Lohnarten vorgenommen wurden." & vbCrLf & "Per Doppelklick auf die Spalte 'Lohnarten' können Sie die Werte verändern."
                    Else
                        myLN.StdGesamtIsEnabled = True
                    End If

                    ' Applied after the counter check, so rows with this project number are never
                    ' editable, whatever the slot count.
                    If strProjNr = "99999999" Then
                        myLN.StdGesamtIsEnabled = False
                    End If

                    lstLohnwerte.Add(myLN)
                End If


            Next

            Return lstLohnwerte

        Catch ex As Exception

            ' The message comes from ErrorHelper.GetErrMsg, unlike GetDataProjektAuswahl, which
            ' uses ex.Message directly.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of DataObjectLohnwertErfassung)()

        End Try

    End Function


    ''' <summary>
    ''' liefert die MitarbeiterDaten zurück aus der SQLServer- und DLookup-Tabelle
    ''' </summary>
    Public Shared Function GetDataMitarbeiter(Optional pbolAktiv As Boolean = False, Optional pbolCheckEinAustritt As Boolean = True) As List(Of DataObjectMitarbeiter)

        ' Builds the employee list from PlanBZPData.GetDataMitarbeiter, passing both filters
        ' through unchanged. Each employee gets the KO_Index values of the
        ' Plan_Kolonne_Mitarbeiter rows with the same Nummer. Any exception yields an empty list
        ' with no message.
        Try

            Dim retList As New List(Of DataObjectMitarbeiter)
            Dim mySQL As String
            Dim myDataSet As DataSet
            Dim mySQLConn As SqlConnection
            Dim myDataAdapter As SqlDataAdapter
            Dim cmdSqlCommand As SqlCommand


            myDataSet = New DataSet
            mySQLConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            mySQL = "select * from Plan_Kolonne_Mitarbeiter"
            cmdSqlCommand = New SqlCommand(mySQL, mySQLConn)
            myDataAdapter = New SqlDataAdapter(cmdSqlCommand)
            mySQLConn.Open()
            Try
                myDataAdapter.Fill(myDataSet)
            Finally
                mySQLConn.Close()
            End Try
            mySQLConn = Nothing


            Dim dList As List(Of DataObjectMitarbeiterVelvelor) = PlanBZPData.GetDataMitarbeiter(pbolAktiv, pbolCheckEinAustritt)

            ' An empty source list shows an information MessageBox, which needs a UI context, and
            ' returns the empty list without processing the column table.
            If dList.Count = 0 Then
                MessageBox.Show("Es liegen keine Mitarbeiter vor, bzw. die Mitarbeiter wurden in VelveLor (unter: Stammdaten - Mitarbeiterverwaltung) nicht für den WinPlaner aktiviert.", "Einlesen der Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return retList
            End If
            For Each velvelorMA As DataObjectMitarbeiterVelvelor In dList
                Dim bzpMA = New DataObjectMitarbeiter()
                ' The binding flags pass MapFrom only the public instance members declared on the
                ' type itself, not inherited ones.
                bzpMA.MapFrom(velvelorMA, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)
                ' Every mapped employee gets a new GUID, Typ 0 and its own empty index list before
                ' the column rows are attached.
                bzpMA.GUID = Guid.NewGuid.ToString
                bzpMA.Typ = 0
                bzpMA.KO_Indices = New List(Of Integer)

                ' DataTable.Select filters the table already loaded, with Nummer compared as
                ' quoted text. Example: two rows for Nummer 17 with KO_Index 3 and 5 give
                ' KO_Indices {3, 5}, and an employee without rows keeps an empty list.
                Dim dataRows = myDataSet.Tables(0).Select("Nummer = '" & bzpMA.Nummer.ToString & "'")
                If dataRows.Count > 0 Then
                    For i As Integer = 0 To dataRows.Count - 1
                        bzpMA.KO_Indices.Add(DataAccess.CInt(dataRows(i)("KO_Index")))
                    Next
                End If

                retList.Add(bzpMA)
            Next
            Return retList

        Catch ex As Exception
            Return New List(Of DataObjectMitarbeiter)
        End Try

    End Function

    ''' <summary>
    ''' Returns the notes from Plan_Arbeitsnotiz for the day. Only when there are none does it use
    ''' the ArbeitsNotizen text of the first Plan_Zusatz_Info row for that date and project, one
    ''' entry per line.
    ''' </summary>
    Public Shared Function GetDataPlanArbeitsnotizen(pdatDatum As Date, pbolReparatur As Boolean, pstrPrjNr As String) As List(Of String)
        Dim retList = GetDataPlanArbeitsnotizenIntern(pdatDatum, pbolReparatur, pstrPrjNr)
        If retList.Count = 0 Then
            Dim dsAllg = PlanData.ProjektData.GetDataProjektePlanZusatzInfo(pdatDatum, pstrPrjNr)
            If dsAllg.Tables(0).Rows.Count > 0 Then
                Dim arbeitsNotizen = DataAccess.CStr(dsAllg.Tables(0).Rows(0)("ArbeitsNotizen"))
                ' CRLF and LF are both turned into CR before splitting, so every line-ending style
                ' gives one entry per line. Example: "a" CRLF "b" LF "c" gives {"a", "b", "c"}; an
                ' empty text gives one empty entry.
                Dim lines = arbeitsNotizen.Replace(vbCrLf, vbCr).Replace(vbLf, vbCr).Split(vbCr)
                For Each l In lines
                    retList.Add(l)
                Next
            End If
        End If
        Return retList
    End Function

    ''' <summary>
    ''' Matches the whole day as the half-open range [date, date + 1 day), so NotizTag values with a
    ''' time part are still found. Results are in ErstelltAm order.
    ''' </summary>
    Private Shared Function GetDataPlanArbeitsnotizenIntern(pdatDatum As Date, pbolReparatur As Boolean, pstrPrjNr As String) As List(Of String)

        ' Arbeitsnotizen
        Dim q = "SELECT * FROM Plan_Arbeitsnotiz WHERE NotizTag >= @Tag AND NotizTag < @NaechsterTag AND (Reparatur=@Reparatur" & (If(pbolReparatur, "", " OR Reparatur IS NULL")) & ") AND PrjNr = @PrjNr ORDER BY ErstelltAm"
        ' Repair rows must match Reparatur = true exactly, while a false request also accepts rows
        ' whose Reparatur is NULL.
        Dim params = New Dictionary(Of String, Object) From {{"Tag", pdatDatum.Date}, {"NaechsterTag", pdatDatum.Date.AddDays(1)}, {"Reparatur", pbolReparatur}, {"PrjNr", pstrPrjNr}}
        Dim ds = AppSettings.DataAccess.DBSelectDS("Plan", q, params)
        Dim retList = New List(Of String)
        For Each dtrArbeitsnotizen As DataRow In ds.Tables(0).Rows

            Dim strArbeitsnotizen As String = DataAccess.CStr(dtrArbeitsnotizen("NotizText"))

            retList.Add(strArbeitsnotizen)

        Next
        Return retList
    End Function


    ''' <summary>
    ''' liefert Projekte für die Schnellauswahl
    ''' </summary>
    ''' <param name="prefstrErrorText">fehlermeldung</param>
    Public Shared Function GetDataProjektAuswahl(ByRef prefstrErrorText As String, pbolAktiviert As Boolean, Optional pbolPhotoScan As Boolean = False) As List(Of DataObjectProjekt)

        ' Cleared first so it reflects only this call; the PlanBZPData call below may also write
        ' into it.
        prefstrErrorText = ""

        Try

            ' False is passed on as Nothing, not as False, so the callee gets no True/False value
            ' to filter on; True stays True.
            Dim bool_Aktiviert As Boolean? = If(pbolAktiviert = False, CType(Nothing, Boolean?), True)
            Dim lstProjektePlanBZP As List(Of DataObjectProjektPlanBZP) = PlanBZPData.GetDataProjektPlanBZP(prefstrErrorText, bool_Aktiviert, "", False)

            ' Baustellenleiter
            ' ================
            Dim mySQLBauLeiter As String
            Dim myDataSetBauLeiter As DataSet
            Dim dicBauleiter As Dictionary(Of String, String)

            mySQLBauLeiter = "select Nummer, Name1 from SMitarb_Stammdaten"
            myDataSetBauLeiter = GlobalSettings.DataAccess.DBSelectDS("SMitarb", mySQLBauLeiter, Nothing)

            ' The indexer overwrites, so if Nummer occurs twice the last row's Name1 wins.
            dicBauleiter = New Dictionary(Of String, String)

            For Each dtrBauleiter As DataRow In myDataSetBauLeiter.Tables(0).Rows

                dicBauleiter(DataAccess.CStr(dtrBauleiter("Nummer"))) = DataAccess.CStr(dtrBauleiter("Name1"))

            Next

            Dim lstProjekte As New List(Of DataObjectProjekt)
            For Each dcPrBZP In lstProjektePlanBZP

                Dim dcPr As New DataObjectProjekt
                dcPr.MapFrom(dcPrBZP, Reflection.BindingFlags.DeclaredOnly Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public)

                With dcPr
                    ' TryGetValue sets BauleiterName to Nothing when the number is not found, and
                    ' the next line turns that into an empty string.
                    dicBauleiter.TryGetValue(.BauleiterPersNr, .BauleiterName)
                    .BauleiterName = If(.BauleiterName, "")
                End With

                lstProjekte.Add(dcPr)

            Next

            Dim dicPrjRechnungen = GetDataProjektRechnungen()

            For Each lstPr In lstProjekte

                ' Invoices are keyed by "R" for repairs or "P" for projects, followed by PrjNr.
                ' Example: repair 1234 looks up "R1234", and a project without invoices gets an
                ' empty list, never Nothing.
                Dim key = $"{If(lstPr.Reparatur, "R", "P")}{lstPr.PrjNr}"
                Dim rechnungen As List(Of RechausRechnung) = Nothing
                dicPrjRechnungen.TryGetValue(key, rechnungen)
                lstPr.Rechnungen = If(rechnungen, New List(Of RechausRechnung))

            Next

            If pbolPhotoScan Then

                Dim dokuPath As String = AppSettings.VelvelorDokuPath
                ' A trailing backslash is added only when the path is non-empty, so the folder
                ' names below can be appended directly.
                If Not String.IsNullOrEmpty(dokuPath) AndAlso Not dokuPath.EndsWith("\") Then dokuPath &= "\"
                For Each pr In lstProjekte

                    Dim screeningPath As String = String.Empty
                    If Not String.IsNullOrEmpty(pr.KundenNr) Then

                        Dim actCustDir As String = pr.KundenNr
                        Select Case True
                            Case actCustDir.Trim.ToUpper().StartsWith("K")
                                screeningPath = dokuPath & "Kunden\"
                                actCustDir = actCustDir.Trim.Substring(1)
                            Case actCustDir.Trim.ToUpper().StartsWith("I")
                                screeningPath = dokuPath & "Interessenten\"
                                actCustDir = actCustDir.Trim.Substring(1)
                            Case actCustDir.Trim.ToUpper().StartsWith("M")
                                screeningPath = dokuPath & "Manuell\"
                            Case Else
                                ' default
                                screeningPath = dokuPath & "Kunden\"
                        End Select

                        screeningPath =
                            screeningPath & actCustDir & "\" &
                            If(pr.Reparatur, "Reparatur", "Projekt") & "\" &
                            pr.PrjNr & "\Bilder"
                        Dim result = ScanDirectories.StartScan(screeningPath, Settings._ImageExtensions)
                        pr.BilderFileInfos = result
                        If result.Count > 0 Then
                            ' Notizen holds the number of image files found as text, or "-" when
                            ' there are none or the project has no KundenNr.
                            pr.Notizen = result.Count.ToString()
                        Else
                            pr.Notizen = "-"
                        End If

                    Else
                        pr.BilderFileInfos = New List(Of IO.FileInfo)
                        pr.Notizen = "-"
                    End If

                Next

            End If

            Return lstProjekte

        Catch ex As Exception

            ' Unlike the other loaders, this one returns Nothing on failure, so callers must test
            ' for Nothing as well as read the error text.
            prefstrErrorText = ex.Message
            Return Nothing

        End Try

    End Function

    ''' <summary>
    ''' liefert die Projekt-Zuorndung der Mitarbeiter zurück
    ''' </summary>
    Public Shared Function GetDataProjektDaten(pMList As List(Of DataObjectMitarbeiter), pdatVon As Date, pdatBis As Date) As List(Of DataObjectProjektdaten)

        Dim mySQL As String
        Dim myDataSet As DataSet

        mySQL = String.Empty

        ' Loads the Plan_ProjektDaten rows for the given employees within the inclusive date
        ' range, with Typ fixed to 0. The employee condition is one OR'd parameter per employee,
        ' so pMList is expected to have at least one entry.
        mySQL = "SELECT * FROM Plan_ProjektDaten WHERE (Datum >= @datVon and Datum <= @datBis) AND (Typ = @Typ) AND ("

        Dim myParams As New Dictionary(Of String, Object) From {
            {"datVon", pdatVon},
            {"datBis", pdatBis},
            {"Typ", 0}
        }

        Dim intCount As Integer = 0
        For Each dsMA As DataObjectMitarbeiter In pMList
            intCount += 1

            myParams("Nummer" & intCount.ToString) = dsMA.Nummer
            mySQL = mySQL & "Nummer = @Nummer" & intCount.ToString & " OR "

        Next

        ' Removes the trailing " OR " (four characters) and closes the group. Example: two
        ' employees give "(Nummer = @Nummer1 OR Nummer = @Nummer2)".
        mySQL = mySQL.Substring(0, mySQL.Length - 4) & ")"

        myDataSet = AppSettings.DataAccess.DBSelectDS("Plan", mySQL, myParams)

        Dim rtrProjektDaten As New List(Of DataObjectProjektdaten)

        ' DBNull defaults: empty PrjNr and Nummer, Datum 1/1/2000, VM and NM True, StdPrjIndex 0.
        For Each dtr As DataRow In myDataSet.Tables(0).Rows
            rtrProjektDaten.Add(New DataObjectProjektdaten() With {
                                    .PrjNr = If(IsDBNull(dtr("PrjNr")), String.Empty, CStr(dtr("PrjNr"))),
                                    .Datum = If(IsDBNull(dtr("Datum")), #1/1/2000#, CDate(dtr("Datum"))),
                                    .Nummer = If(IsDBNull(dtr("Nummer")), String.Empty, CStr(dtr("Nummer"))),
                                    .VM = If(IsDBNull(dtr("VM")), True, CBool(dtr("VM"))),
                                    .NM = If(IsDBNull(dtr("NM")), True, CBool(dtr("NM"))),
                                    .StdPrjIndex = If(IsDBNull(dtr("StdPrjIndex")), 0, CInt(dtr("StdPrjIndex")))
                                })
        Next

        Return rtrProjektDaten

    End Function

    Public Shared Function GetDataProjektePlanZusatzInfo(
        pdatDatum As Date,
        Optional pstrPrjNr As String = Nothing) As DataSet

        ' Passing 1/1/2000 as the date drops the date filter, and a Nothing PrjNr drops the
        ' project filter; with both, the whole table is returned ordered by Datum.
        Dim mySQL As String = "SELECT * FROM Plan_Zusatz_Info "

        If pdatDatum <> #1/1/2000# Then mySQL &= "WHERE Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "'"
        If Not IsNothing(pstrPrjNr) Then
            ' Looks for an existing WHERE to choose between AND and WHERE, since the date clause
            ' is optional.
            If mySQL.Contains("WHERE") Then
                mySQL &= " AND PrjNr = @PrjNr"
            Else
                mySQL &= " WHERE PrjNr = @PrjNr"
            End If
        End If

        mySQL &= " ORDER BY Datum"

        Dim myDataSet = New DataSet()

        Dim mySQLConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Dim cmdSqlCommand As New SqlCommand(mySQL, mySQLConn)
        ' The parameter is added only under the same condition that puts @PrjNr into the SQL, so
        ' the two stay in step.
        If Not IsNothing(pstrPrjNr) Then cmdSqlCommand.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
        Dim myDataAdapter = New SqlDataAdapter()
        mySQLConn.Open()
        myDataAdapter.SelectCommand = cmdSqlCommand
        Try
            myDataAdapter.Fill(myDataSet)
        Finally
            mySQLConn.Close()
        End Try
        mySQLConn = Nothing

        Return myDataSet

    End Function

    Public Shared Function GetDataProjekteStart(
        pdatDatum As Date,
        Optional pstrAuftragKey As String = "") As DataSet

        ' "1=1" lets each optional filter be appended with AND without tracking whether it is the
        ' first.
        Dim q = "SELECT * FROM Plan_ProjektStart WHERE 1=1"
        Dim params As New Dictionary(Of String, Object)

        ' As with the notes, a day is the half-open range [date, date + 1 day); 1/1/2000 means no
        ' date filter.
        If pdatDatum <> #1/1/2000# Then q &= " AND DatumZeit >= @DatumZeitVon AND DatumZeit < @DatumZeitBis" : params.Add("DatumZeitVon", pdatDatum.Date) : params.Add("DatumZeitBis", pdatDatum.Date.AddDays(1))

        If (Not String.IsNullOrEmpty(pstrAuftragKey)) Then
            ' The key uses the same format as the invoice keys: a leading "R" marks a repair and
            ' the rest is PrjNr. Example: "R1234" gives Reparatur True and PrjNr "1234"; any other
            ' first letter gives False.
            Dim repair = Left(pstrAuftragKey, 1) = "R", prjnr = Mid(pstrAuftragKey, 2)
            q &= " AND PrjNr = @PrjNr AND Reparatur = @Reparatur"
            params.Add("PrjNr", prjnr)
            params.Add("Reparatur", repair)
        End If

        q &= " ORDER BY DatumZeit"

        Return AppSettings.DataAccess.DBSelectDS("Plan", q, params)

    End Function


#End Region

    ''' <summary>
    ''' liefert alle Projekte zurück welche für einen übergebenen (vorgegebenen) Mitarbeiter geplant sind
    ''' </summary>
    Public Shared Function GetDataProjekteTagesplanung(Optional pdateSpecialDay As Date = Nothing, Optional pbolSpecialDay As Boolean = False, Optional pbolWochenplanung As Boolean = False) As List(Of DataObjectProjekt)

        ' Builds the plan for one day, a special day or a week from Plan_ProjektDaten, then loads
        ' project starts and hands both DataSets to InitProjekteTagesplanungByDataSet.
        Dim params As New Dictionary(Of String, Object)

        Dim sqlPrjNr As String = String.Empty
        sqlPrjNr = "SELECT * FROM Plan_ProjektDaten WHERE "

        ' The week range runs inclusively from the first day D returned by GetDatumErsterTagWoche
        ' to D + 5, so six days. pdateSpecialDay is ignored in week mode.
        If pbolWochenplanung Then
            sqlPrjNr &= "(Datum >= @TagesdatumVon AND Datum <= @TagesdatumBis) "
            params("TagesdatumVon") = Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate)
            params("TagesdatumBis") = DateAdd(DateInterval.Day, 5, Common.VB.Classes.DateTimeFunctions.GetDatumErsterTagWoche(AppSettings.SelectedDate))
        Else
            sqlPrjNr &= "(Datum = @Tagesdatum) "

            If pbolSpecialDay Then
                ' The single-day value is passed as a dd.MM.yyyy string, not as a Date.
                params("Tagesdatum") = pdateSpecialDay.ToString("dd.MM.yyyy")
            Else
                params("Tagesdatum") = AppSettings.SelectedDate.ToString("dd.MM.yyyy")
            End If

        End If

        ' Only when a BauleiterNummer is set is the plan limited to that person's projects, and
        ' 99999999 is always added so its rows are included too.
        If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then

            Dim lstPr As List(Of String) = GetDataPrjRepNrListProjekteBauleiter()
            lstPr.Add("99999999")

            sqlPrjNr &= "AND ("
            Dim intPrjIdx As Integer = 0
            For Each strPrjRepNr As String In lstPr

                ' Each entry is a one-letter prefix plus PrjNr. The appended "99999999" is
                ' recognised as the whole entry, so it is written as a literal without a repair
                ' condition.
                Dim repair As Boolean = strPrjRepNr.Substring(0, 1) = "R"
                Dim PrjNr As String = strPrjRepNr.Substring(1)

                If strPrjRepNr = "99999999" Then
                    sqlPrjNr &= "PrjNr = '99999999'"
                Else
                    intPrjIdx += 1
                    params("PrjNr" & intPrjIdx.ToString) = PrjNr
                    ' Example: entries "R10" and "P11" give "PrjNr = @PrjNr1 AND (Reparatur =
                    ' 'TRUE') OR PrjNr = @PrjNr2 AND (Reparatur = 'FALSE' OR Reparatur IS NULL) OR
                    ' ". Because AND binds tighter than OR, each pair is tested as a unit.
                    sqlPrjNr &= "PrjNr = @PrjNr" & intPrjIdx.ToString & " AND (Reparatur  = " & If(repair, "'TRUE'", "'FALSE' OR Reparatur IS NULL") & ")"
                End If

                sqlPrjNr &= " OR "

            Next
            ' Cuts the last "OR " and leaves the space before the closing bracket. The appended
            ' entry means the list is never empty here.
            sqlPrjNr = sqlPrjNr.Substring(0, sqlPrjNr.Length - 3)
            sqlPrjNr &= ")"

        End If

        sqlPrjNr &= " ORDER BY PrjNr, Typ, BL desc"
        Dim myDataSetPrjNr As DataSet = AppSettings.DataAccess.DBSelectDS("Plan", sqlPrjNr, params)

        ' AppSettings.Bauphasen is shared state and is overwritten only on normal loads, not
        ' special-day loads. It is built from the distinct, non-empty BZPGUIDs of the rows just
        ' read.
        If Not pbolSpecialDay Then
            Dim bzpGuids As New List(Of String)
            For Each dtrPrNr As DataRow In myDataSetPrjNr.Tables(0).Rows
                Dim bzpGuid As String = DataAccess.CStr(dtrPrNr("BZPGUID"))
                If String.IsNullOrEmpty(bzpGuid) OrElse bzpGuids.IndexOf(bzpGuid) >= 0 Then Continue For
                bzpGuids.Add(bzpGuid)
            Next
            AppSettings.Bauphasen = GetDataBauphasen(bzpGuids)
        End If

        ' today's Project start:
        Dim myDataSetPrStart As DataSet
        ' In week mode this still loads the starts for AppSettings.SelectedDate alone, not for the
        ' whole week.
        If pbolSpecialDay Then
            myDataSetPrStart = GetDataProjekteStart(pdateSpecialDay, "")
        Else
            myDataSetPrStart = GetDataProjekteStart(AppSettings.SelectedDate, "")
        End If

        Dim retList = New List(Of DataObjectProjekt)()

        ' retList is filled in place from both DataSets and then returned.
        InitProjekteTagesplanungByDataSet(retList, myDataSetPrjNr, myDataSetPrStart)

        Return retList
    End Function


#End Region

End Class
End Namespace
