' Loads invoices and per-day plan entries for projects, and writes plan changes back to the
' database. The invoice list is cached in AppSettings.AlleRechnungen and grouped by project key.
' Day-plan rows become position objects grouped under project objects, with names resolved against
' the cached employee, vehicle and machine lists, and working times computed after sorting. The
' write methods use their own SqlConnection on Plan_Projektdaten and Plan_BZP_Bauphasen: they move
' entries to a new date, add pre-planning entries, fill phase staff lists and deactivate projects
' whose invoice date plus a number of weeks has passed. Errors in those write methods are shown in
' a message box rather than thrown.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Windows
Imports Common.VB.Classes
Imports Common.VB.Classes.DateTimeFunctions
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports Common.VB.ExtensionMethods
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.Classes.PlanBZPData
Imports Telerik.Windows
Imports Common.VB
Imports Common.VB.DefaultProperties
Imports Common.VB.Dialogs
Imports Common.VB.Classes.Logging
Imports DataObjects

Namespace PlanData
Partial Public Class ProjektData
    ''' <summary>
    ''' Builds a map from project key to that project's invoices, using the cached full invoice
    ''' list. The key is RepPrj followed by RepPrjNr, so RepPrj "P" with RepPrjNr "1234" gives
    ''' "P1234". The list comes from GetDataRechausRechnungen already ordered by RecordNr, and
    ''' grouping keeps source order, so each value list is in RecordNr order too.
    ''' </summary>
    Public Shared Function GetDataProjektRechnungen() As Dictionary(Of String, List(Of RechausRechnung))

        ' The cache is loaded only while it is empty. Later calls reuse it without reloading. If
        ' the load fails, the exception from GetDataRechausRechnungen propagates and the cache
        ' stays unset.
        If IsNothing(AppSettings.AlleRechnungen) Then
            AppSettings.AlleRechnungen = GetDataRechausRechnungen()
        End If

        Dim ret As New Dictionary(Of String, List(Of RechausRechnung))

        For Each g In From r In AppSettings.AlleRechnungen Group By key = String.Format("{0}{1}", r.RepPrj, r.RepPrjNr) Into RecGroup = Group

            Dim key = g.key
            Dim val = g.RecGroup.ToList

            ' Group keys are distinct, so each key is assigned exactly once.
            ret(key) = val

        Next

        Return ret

    End Function

    ''' <summary>
    ''' Reads the Datum of the first 'Rechnung' or 'Schluß-Rechnung' invoice by RecordNr for one
    ''' project. The RepPrj filter is "R" when the repair flag is set and "P" otherwise. The scalar
    ''' is passed through DataAccess.CDate.
    ''' </summary>
    <Obsolete>
    Public Shared Function GetDataProjektRechnungsdatum(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As Date?

        Dim strSQL As String
        Dim sqlParams As Dictionary(Of String, Object)
        Dim varVAL As Object, datVAL As Date?

        strSQL = "select top(1) Datum from Rechaus_Rechnungen" & _
                 " where RepPrj=@RepPrj and RepPrjNr=@RepPrjNr and (Rechnungsart='Rechnung' or Rechnungsart='Schluß-Rechnung')" & _
                 " order by RecordNr"

        sqlParams = New Dictionary(Of String, Object)
        sqlParams.Add("RepPrj", If(pbolReparatur, "R", "P"))
        sqlParams.Add("RepPrjNr", pstrPrjNr)

        varVAL = GlobalSettings.DataAccess.DBScalar("Rechaus", strSQL, sqlParams)

        datVAL = DataAccess.CDate(varVAL)

        GetDataProjektRechnungsdatum = datVAL

    End Function

    ''' <summary>
    ''' Each property name in the optional filter is added to the repository's PropFilterIn before
    ''' the list is loaded. A non-empty error text from the repository becomes an exception whose
    ''' inner exception carries that text. The result is sorted ascending by RecordNr.
    ''' </summary>
    Public Shared Function GetDataRechausRechnungen(Optional ByVal plisPropFilter As List(Of String) = Nothing) As List(Of RechausRechnung)

        Dim repository = New RechausRechnungRepository(AppSettings.DataAccess)
        If Not IsNothing(plisPropFilter) Then
            plisPropFilter.ForEach(Sub(p) repository.PropFilterIn.Add(p))
        End If
        Dim strError As String = ""
        Dim rechausRechnungList As List(Of RechausRechnung) = repository.GetList(strError)
        If Not String.IsNullOrEmpty(strError) Then
            Throw New Exception("Fehler beim Laden der Rechnungen", New Exception(strError))
        End If

        Return rechausRechnungList.OrderBy(Function(r) r.RecordNr).ToList()

    End Function

    ''' <summary>
    ''' Returns every Plan_Projektdaten row dated within the year pintJahr, from 1 January to 31
    ''' December inclusive, each mapped to a DataObjectProjektdaten. On any exception it returns
    ''' Nothing and puts the message into pstrErrorText.
    ''' </summary>
    Public Shared Function GetDataUrlKalender(ByVal pstrNummer As String, ByVal pintJahr As Integer, ByRef pstrErrorText As String) As List(Of DataObjects.DataObjectProjektdaten)

        Dim lisTagesplanung As New List(Of DataObjects.DataObjectProjektdaten)
        Dim dic As Dictionary(Of String, Object)
        Dim strSQL As String
        Dim ds As DataSet
        Try
            dic = New Dictionary(Of String, Object)
            strSQL = "SELECT * FROM Plan_Projektdaten WHERE (Datum >= @DatumMin and Datum <= @DatumMax)"
            dic.Clear()
            dic.Add("DatumMin", New Date(pintJahr, 1, 1))
            dic.Add("DatumMax", New Date(pintJahr, 12, 31))
            ds = AppSettings.DataAccess.DBSelectDS("Plan", strSQL, dic)
            For Each row As DataRow In ds.Tables(0).Rows
                Dim pDP As New DataObjects.DataObjectProjektdaten
                pDP.PrjNr = DataAccess.CStr(row("PrjNr"))
                pDP.Reparatur = DataAccess.CBool(row("Reparatur"))
                pDP.GUID = DataAccess.CStr(row("GUID"))
                pDP.Datum = DataAccess.CDate(row("Datum"))
                pDP.Nummer = DataAccess.CStr(row("Nummer"))
                pDP.Dauer = DataAccess.CInt(row("Dauer"))
                pDP.StdPrjIndex = DataAccess.CInt(row("StdPrjIndex"))
                lisTagesplanung.Add(pDP)
            Next
            Return lisTagesplanung

        Catch ex As Exception
            pstrErrorText = ex.Message
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Turns each row of the first table in pDataSet into a DataObjectProjektPosition and hangs the
    ''' visible ones under one DataObjectProjekt per PrjNr and Reparatur pair. Project data is
    ''' copied from the project selection list, and the start time comes from pdsProjekteStart. The
    ''' projects are then sorted and their positions get begin and end times. The result is appended
    ''' to plisProjekteTagesplanung, and entries already in that list are kept.
    ''' </summary>
    Public Shared Sub InitProjekteTagesplanungByDataSet(ByVal plisProjekteTagesplanung As List(Of DataObjects.DataObjectProjekt), ByVal pDataSet As DataSet, ByVal pdsProjekteStart As DataSet)

        Dim lisPrj As New List(Of DataObjects.DataObjectProjekt)
        Dim lisPlanProjektauswahl As List(Of DataObjects.DataObjectProjekt) = Nothing

        For Each row As DataRow In pDataSet.Tables(0).Rows

            Dim strPrjNr As String = DataAccess.CStr(row("PrjNr"))
            Dim bolReparatur As Boolean = DataAccess.CBool(row("Reparatur"))
            ' A missing date falls back to 1 January 2000. That value later marks the row so the
            ' start-time and extra-info lookups are skipped.
            Dim datDatum As Date = If(DataAccess.CDate(row("Datum")), New Date(2000, 1, 1))
            Dim strBZPGUID As String = DataAccess.CStr(row("BZPGUID"))
            Dim intTyp As Integer = DataAccess.CInt(row("Typ"))
            Dim bolAnzeigen As Boolean = True
            ' Positions belonging to a construction phase flagged Gerüst are built but never added
            ' to a project.
            Dim bauphase = AppSettings.Bauphasen.Find(Function(b) b.BZPGUID = strBZPGUID)
            If Not IsNothing(bauphase) AndAlso bauphase.Gerüst Then bolAnzeigen = False

            Dim DOP As New DataObjects.DataObjectProjektPosition
            With DOP
                .Datum = datDatum
                .BL = DataAccess.CBool(row("BL")) : .BZPGUID = DataAccess.CStr(row("BZPGUID"))
                .ColBez1 = My.Settings.ProjektColHeader1 : .ColBez2 = My.Settings.ProjektColHeader2
                .FM_Index = DataAccess.CLng(row("FM_Index"))
                ' An empty GUID is replaced by a fresh one so each position has an identifier. The
                ' new value is not written back to the database here.
                .GUID = If(Not String.IsNullOrEmpty(DataAccess.CStr(row("GUID"))), DataAccess.CStr(row("GUID")), Guid.NewGuid().ToString)
                .NM = DataAccess.CBool(row("NM"))
                .Nummer = DataAccess.CStr(row("Nummer"))
                .PrjNr = strPrjNr
                .Projektzuordnung = "" : .ProjektzuordnungReparatur = bolReparatur
                .StdLohnart = DataObjectLohnart.GetNewLohnartenInstance(False, False)
                ' Only project number 99999999 gets the standard-project list and index. An index
                ' of 0 means no standard project, which yields an empty designation and selected
                ' index -1.
                If strPrjNr = "99999999" Then
                    .ProjekteStandard = AppSettings.ProjektListStandard
                    .StdPrjIndex = DataAccess.CInt(row("StdPrjIndex"))
                    If Not .StdPrjIndex = 0 Then
                        .StdPrjBezeichnung = AppSettings.GetStdProjektBezeichnung(.StdPrjIndex, "", "")
                        .ProjektStandardSelectedIndex = DataObjectProjektStandard.GetSelectedIndexProjektStandard(.StdPrjIndex)
                    Else
                        .StdPrjBezeichnung = String.Empty
                        .ProjektStandardSelectedIndex = -1
                    End If
                End If
                .Stunden = 0 : .StundenHHMM = ConvertHoursToHHMMString(0, False)
                .TL = DataAccess.CBool(row("TL")) : .Typ = intTyp
                .VM = DataAccess.CBool(row("VM"))
                ' Sets name, icon and visibility by resource type. An employee, vehicle or machine
                ' not found in the cached lists gets a placeholder name and a logged warning, and
                ' is hidden.
                Select Case intTyp
                    Case ResourceTyp.Mitarbeiter
                        ' BL/TL is editable for employees on every project except 99999999.
                        .IsBLTLVisible = (strPrjNr <> "99999999")
                        .BLVisibility = Visibility.Visible : .TLVisibility = Visibility.Visible
                        Dim strNummer As String = DataAccess.CStr(row("Nummer"))
                        ' Nummer 9999 is the pre-planning placeholder. Its name gets the row's
                        ' Bezeichnung in parentheses when present, e.g. "Vorplanung (Dach)".
                        If strNummer = "9999" Then
                            .Name = "Vorplanung"
                            Dim strVorplanungText As String = DataAccess.CStr(row("Bezeichnung"))
                            If Not String.IsNullOrEmpty(strVorplanungText) Then
                                .Name &= " (" & strVorplanungText & ")"
                            End If
                            .Image = "/WinPlaner;component/Graphics/vorplanung_16.png"
                        Else
                            Dim pDOMitarbeiter As DataObjects.DataObjectMitarbeiter = AppSettings.MitarbeiterAll.Find(Function(a) a.Nummer = strNummer)
                            If Not IsNothing(pDOMitarbeiter) Then
                                .Name = pDOMitarbeiter.Name1
                            Else
                                .Name = "unb. Mitarbeiter (Nummer = " & strNummer & ")"
                                Logger.WriteEntry("PlanData.ProjektData.InitProjekteTagesplanungByDataSet: unb. Mitarbeiter (Nummer = " & strNummer & ")" & vbCrLf & "möglicherweise wurde das Anzeigen-Flag in den Stammdaten deaktiviert", TraceEventType.Warning, "")
                                bolAnzeigen = False
                            End If
                            If .BL Then
                                .Image = "/WinPlaner;component/Graphics/bauleiter_16.png"
                            Else
                                .Image = "/WinPlaner;component/Graphics/worker_16.png"
                            End If
                        End If
                    Case ResourceTyp.Fahrzeug
                        .IsBLTLVisible = False : .BLVisibility = Visibility.Collapsed : .TLVisibility = Visibility.Collapsed
                        .StdProjektVisibility = Visibility.Collapsed
                        Dim intFMIndex As Integer = DataAccess.CInt(row("FM_Index"))
                        Dim pDOFahrzeug As DataObjects.DataObjectFahrzeugMaschine = AppSettings.Fahrzeuge.Find(Function(a) a.FM_Index = intFMIndex)
                        If Not IsNothing(pDOFahrzeug) Then
                            .Name = pDOFahrzeug.Bezeichnung
                        Else
                            .Name = "unb. Fahrzeug (FM_Index = " & intFMIndex.ToString & ")"
                            Logger.WriteEntry("PlanData.ProjektData.InitProjekteTagesplanungByDataSet: unb. Fahrzeug (FM_Index = " & intFMIndex.ToString & ")" & vbCrLf & "möglicherweise wurde das Anzeigen-Flag in den Stammdaten deaktiviert", TraceEventType.Warning, "")
                            bolAnzeigen = False
                        End If
                        .Image = "/WinPlaner;component/Graphics/truck_16.png"
                    Case ResourceTyp.Maschine
                        .IsBLTLVisible = False : .BLVisibility = Visibility.Collapsed : .TLVisibility = Visibility.Collapsed
                        .StdProjektVisibility = Visibility.Collapsed
                        Dim intFMIndex As Integer = DataAccess.CInt(row("FM_Index"))
                        Dim pDOGerät As DataObjects.DataObjectFahrzeugMaschine = AppSettings.Maschinen.Find(Function(a) a.FM_Index = intFMIndex)
                        If Not IsNothing(pDOGerät) Then
                            .Name = pDOGerät.Bezeichnung
                        Else
                            .Name = "unb. Gerät (FM_Index = " & intFMIndex.ToString & ")"
                            Logger.WriteEntry("PlanData.ProjektData.InitProjekteTagesplanungByDataSet: unb. Gerät (FM_Index = " & intFMIndex.ToString & ")" & vbCrLf & "möglicherweise wurde das Anzeigen-Flag in den Stammdaten deaktiviert", TraceEventType.Warning, "")
                            bolAnzeigen = False
                        End If
                        .Image = "/WinPlaner;component/Graphics/excavator_16.png"
                End Select
            End With

            ' Projekt ermitteln und hinzufügen
            If bolAnzeigen Then
                ' The project selection is loaded lazily: at most once per call, and only when a
                ' row is shown. Its error text is not evaluated.
                If IsNothing(lisPlanProjektauswahl) Then
                    Dim strError = ""
                    lisPlanProjektauswahl = GetDataProjektAuswahl(strError, False, False)
                End If
                ' lisPrj holds one project per PrjNr and Reparatur. The first visible row of a
                ' pair creates the project, and later rows only add their position to it.
                Dim DOPrj = lisPrj.Find(Function(p) p.PrjNr = strPrjNr AndAlso p.Reparatur = bolReparatur)
                If IsNothing(DOPrj) Then
                    Dim DOPrjFromList = lisPlanProjektauswahl.Find(Function(p) p.PrjNr = strPrjNr AndAlso p.Reparatur = bolReparatur)
                    ' A project absent from the selection list still gets a bare object carrying
                    ' just its number and repair flag.
                    If IsNothing(DOPrjFromList) Then
                        DOPrjFromList = New DataObjects.DataObjectProjekt With {.PrjNr = strPrjNr, .Reparatur = bolReparatur}
                    End If
                    Dim strInfoboard As String = String.Empty
                    Dim strNotes As String = String.Empty
                    Dim datPlanGestartetAm As DateTime = New Date(2000, 1, 1, 0, 0, 0)
                    ' The start time and extra info are taken only from the row that creates the
                    ' project, and only if that row has a real date. With no match, PrjStart stays
                    ' at midnight of 1 January 2000.
                    If datDatum <> New Date(2000, 1, 1) Then
                        If pdsProjekteStart.Tables(0).Rows.Count > 0 Then
                            ' Single quotes are doubled for the DataTable filter expression, so
                            ' O'Neil becomes 'O''Neil'. Reparatur is compared as True or False,
                            ' and only the first matching row is used.
                            Dim filterRows = pdsProjekteStart.Tables(0).Select("PrjNr = '" & strPrjNr.Replace("'", "''") & "' AND Reparatur = " & bolReparatur.ToString())
                            If filterRows.Length > 0 Then
                                Dim possibleDate = DataAccess.CDate(filterRows(0)("DatumZeit"))
                                datPlanGestartetAm = possibleDate.Value
                            End If
                        End If
                        ' Extra info is queried for the row's date once per new project. It is
                        ' matched on PrjNr only, without the repair flag.
                        Dim PdsPlanzusatzinfos = GetDataProjektePlanZusatzInfo(datDatum, Nothing)
                        If PdsPlanzusatzinfos.Tables(0).Rows.Count > 0 Then
                            Dim filterRows = PdsPlanzusatzinfos.Tables(0).Select("PrjNr = '" & strPrjNr.Replace("'", "''") & "'")
                            If filterRows.Length > 0 Then
                                strInfoboard = DataAccess.CStr(filterRows(0)("ZusatzInfoboard"))
                                strNotes = DataAccess.CStr(filterRows(0)("Notizen"))
                            End If
                        End If
                    End If
                    ' A new project object is filled through MapFrom with public instance
                    ' properties declared on the type. The selection flag, positions, extra info
                    ' and start time are then set on this new object only.
                    DOPrj = New DataObjects.DataObjectProjekt : DOPrj.MapFrom(DOPrjFromList, BindingFlags.DeclaredOnly Or BindingFlags.Instance Or BindingFlags.Public) : DOPrj.IsSelected = False
                    DOPrj.ItemsSource = New List(Of DataObjects.DataObjectProjektPosition)
                    DOPrj.ZusatzInfoboard = strInfoboard : DOPrj.Notizen = strNotes
                    DOPrj.PrjStart = datPlanGestartetAm
                    lisPrj.Add(DOPrj)
                End If
                DOPrj.ItemsSource.Add(DOP)
            End If
        Next

        ' Liste sortieren
        lisPrj.Sort(AddressOf DataObjects.DataObjectProjekt.SortForTagesplanung)
        ' Projects are sorted by SortForTagesplanung, and each project's positions by type and
        ' name.
        For Each DOPrj In lisPrj
            DOPrj.ItemsSource.Sort(AddressOf DataObjects.DataObjectProjektPosition.SortPositionTypName)
            ' Planned working time: the day's preset hours (Vorbelegung), half of them for a morning (VM) or afternoon (NM)
            ' only; the day begins at the project's start time, an afternoon after the morning's half.
            For Each DOP In DOPrj.ItemsSource
                ' Example: preset hours for the date summing to 8 give 480 minutes. With only VM
                ' or only NM set this halves to 240. With both set, or neither, the full 480
                ' stays.
                DOP.ArbZeitMin = CInt(DataObjectLohnart.GetNewLohnartenInstance(True, False, DOP.Datum).Sum(Function(l) l.Stunden) * 60)
                If DOP.VM Xor DOP.NM Then DOP.ArbZeitMin \= 2
                ' Example with a project start of 07:00 and 480 preset minutes: a full day runs
                ' 07:00 to 15:00; VM only gives 07:00 to 11:00; NM only starts 240 minutes later,
                ' 11:00 to 15:00. Without PrjStart, the time of day of Datum is used.
                DOP.Beginn = DOP.Datum.Date.Add(If(DOPrj.PrjStart, DOP.Datum).TimeOfDay).AddMinutes(If(DOP.NM And Not DOP.VM, DOP.ArbZeitMin, 0))
                DOP.Ende = DOP.Beginn.Value.AddMinutes(DOP.ArbZeitMin)
            Next
        Next
        ' Liste mit Projekten der Tagesplanung ergänzen
        plisProjekteTagesplanung.AddRange(lisPrj)

    End Sub

    Public Shared Sub MoveMitarbeiterNewDate(ByVal pGUIDs As List(Of String), ByVal pdatNew As Date)
        Dim strSQL As String
        Dim SqlConn As SqlConnection

        Try
            strSQL = "UPDATE PLAN_PROJEKTDATEN SET Datum = @Datum WHERE ("
            Dim intIndex As Integer = 0
            For Each strGUID As String In pGUIDs
                strSQL += "GUID = @GUID" & intIndex.ToString & " OR "
                intIndex += 1
            Next
            strSQL = strSQL.Substring(0, strSQL.Length - 4) & ")"

            SqlConn = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SqlConn.Open()
            Dim sqlcmd = New SqlCommand(strSQL, SqlConn)
            sqlcmd.Parameters.AddWithValue("@Datum", pdatNew.Date)
            For i = 0 To pGUIDs.Count - 1
                sqlcmd.Parameters.AddWithValue("@GUID" & i.ToString, pGUIDs(i))
            Next
            sqlcmd.ExecuteNonQuery()
            SqlConn.Close()
            SqlConn = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deactivates projects some weeks after their invoice date. An active project with no
    ''' InAktivGültigAb but with a RechnungsDatum gets InAktivGültigAb set to the invoice day plus 7
    ''' × pintInAktivWochen days, which is saved; 4 weeks means 28 days. If loading the selection
    ''' fails, the error is logged and nothing is changed.
    ''' </summary>
    Public Shared Sub ProjekteDeaktivieren(ByVal pintInAktivWochen As Integer)
        Dim lisPrj As List(Of DataObjectProjekt)

        Dim strError = ""
        lisPrj = GetDataProjektAuswahl(strError, True, False)
        If Not String.IsNullOrEmpty(strError) Then
            Logger.WriteEntry(strError, TraceEventType.Error, "")
            Return
        End If

        For Each prj_plan In lisPrj

            If prj_plan.Aktiviert Then
                ' A date already set is never recomputed here, even if the invoice date changes
                ' later.
                If Not prj_plan.InAktivGültigAb.HasValue Then
                    Dim datRechnung = prj_plan.RechnungsDatum
                    If datRechnung.HasValue Then
                        prj_plan.InAktivGültigAb = datRechnung.Value.Date.AddDays(7 * pintInAktivWochen)
                        UpdateProjektInAktivGültigAb(prj_plan.PrjNr, prj_plan.Reparatur, prj_plan.InAktivGültigAb)
                    End If
                End If

                ' The check runs after the date may have just been set, so in one pass a project
                ' whose invoice is already old enough is both dated and deactivated. With 0 weeks,
                ' that happens from the invoice day on.
                If prj_plan.InAktivGültigAb.HasValue Then
                    If prj_plan.InAktivGültigAb.Value <= Date.Today Then
                        UpdateProjektAktiviert(prj_plan.PrjNr, prj_plan.Reparatur, False)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Inserts pintAnzahlVorplanung pre-planning rows for one project on pdatStichtag, without its
    ''' time part. Each row gets a new GUID, Nummer '9999', Typ 0, Dauer 3, VM and NM both TRUE, and
    ''' BL and TL FALSE. A count of 0 or less inserts nothing. A null project number or designation
    ''' is stored as DBNull, and Reparatur is stored as its text True or False. Errors are shown in
    ''' a message box.
    ''' </summary>
    Public Shared Sub SetDataBauphaseVerlängern(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pintAnzahlVorplanung As Integer, ByVal pdatStichtag As Date)

        Try
            Dim SqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SqlConn.Open()
            For i = 1 To pintAnzahlVorplanung

                Dim strGUID = Guid.NewGuid.ToString
                ' The designation is fetched again for every inserted row.
                Dim str As String = AppSettings.GetBZPGuidBezeichnung()

                Dim strSQL As String = "INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, Bezeichnung, Reparatur) VALUES (@GUID, @PrjNr, @Datum, 0, '9999', 3, 'FALSE', 'FALSE', 'TRUE', 'TRUE', 0, @Bezeichnung, @Reparatur)"

                Dim sqlcmd As New SqlCommand(strSQL, SqlConn)
                sqlcmd.Parameters.AddWithValue("@GUID", strGUID)
                sqlcmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, CObj(DBNull.Value)))
                sqlcmd.Parameters.AddWithValue("@Datum", pdatStichtag.Date)
                sqlcmd.Parameters.AddWithValue("@Bezeichnung", If(str, CObj(DBNull.Value)))
                sqlcmd.Parameters.AddWithValue("@Reparatur", pbolReparatur.ToString)
                sqlcmd.ExecuteNonQuery()

            Next

            SqlConn.Close()
            SqlConn = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Sub

    ''' <summary>
    ''' Employees that took the place of a pre-planning entry (Nummer 9999) of a construction phase: each entry
    ''' "Nummer;BZPGUID" puts the employee's number into the phase's staff list (Plan_BZP_Bauphasen.MitarbeiterNachkalk,
    ''' "Nummer;Nummer;..."), in place of a 9999 or added at its end; a number already listed stays as it is.
    ''' </summary>
    Public Shared Sub ReorgMitarbeiterNummern(ByVal plstMitarbeiterBZPGUID As List(Of String))

        Try
            Dim SqlConn As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SqlConn.Open()
            For Each strEintrag As String In plstMitarbeiterBZPGUID
                ' An entry is split at its first ';': the number comes before it and the BZPGUID
                ' is the rest. An entry without ';' makes Substring throw, which ends the loop
                ' with the error box; entries already processed stay saved.
                Dim strNummer As String = strEintrag.Split(";"c)(0)
                Dim strBZPGUID As String = strEintrag.Substring(strNummer.Length + 1)
                ' An entry such as "1234;" has no phase GUID and is skipped.
                If String.IsNullOrEmpty(strBZPGUID) Then Continue For

                Dim sqlcmd As New SqlCommand("SELECT MitarbeiterNachkalk FROM Plan_BZP_Bauphasen WHERE BZPGUID = @BZPGUID", SqlConn)
                sqlcmd.Parameters.AddWithValue("@BZPGUID", strBZPGUID)
                ' Empty segments are dropped, so a stored ";;12;" is read as the single number 12.
                Dim lstNummern As List(Of String) = DataAccess.CStr(sqlcmd.ExecuteScalar()).Split(";"c).Where(Function(n) n <> "").ToList
                ' Example for number 34: a stored "12;9999;9999" becomes "12;34;9999", since only
                ' the first 9999 is replaced. "12" becomes "12;34". If 34 is already listed,
                ' nothing is written.
                If lstNummern.Contains(strNummer) Then Continue For
                Dim intVorplanung As Integer = lstNummern.IndexOf("9999")
                If intVorplanung >= 0 Then lstNummern(intVorplanung) = strNummer Else lstNummern.Add(strNummer)

                ' The list is written back after each entry, so a later entry for the same phase
                ' reads the already updated list.
                sqlcmd = New SqlCommand("UPDATE Plan_BZP_Bauphasen SET MitarbeiterNachkalk = @MitarbeiterNachkalk WHERE BZPGUID = @BZPGUID", SqlConn)
                sqlcmd.Parameters.AddWithValue("@MitarbeiterNachkalk", String.Join(";", lstNummern))
                sqlcmd.Parameters.AddWithValue("@BZPGUID", strBZPGUID)
                sqlcmd.ExecuteNonQuery()
            Next
            SqlConn.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class

End Namespace
