' Loads planning data from SQL Server into lists of data objects: staff, vehicles and machines,
' standard projects, the day's resource assignments and project headers enriched with start time,
' infoboard text and address. Most methods open a connection from
' AppSettings.ConnectionString_SQLClient, fill a DataSet through a SqlDataAdapter, close the
' connection and map each row to an object. Several methods depend on shared state in AppSettings
' (selected date, site manager number, staff, vehicle and machine lists, loaded Projektdaten), so
' those must already be filled before GetDataFahrzeugeMaschinen, GetDataProjekteTagesplanung,
' GetBezeichnung and GetDataProjekte run. GetDataProjekte combines the loaded assignments with
' GetDataProjektePlanZusatzInfo and GetDataProjekteStart. Errors mostly end in an empty list,
' Nothing or a message box rather than an exception.
Imports CommonPlanBZP.Classes
Imports DataObjects
Imports System.Data.SqlClient


''' <summary>
''' Has only Shared functions and no fields, so it is used without an instance; every input beyond
''' the parameters comes from AppSettings or My.Settings.
''' </summary>
Public Class PlanData


    ''' <summary>
    ''' Returns staff rows ordered by Name1; pbolAktiv keeps only rows whose Aktiv is 'True', and
    ''' pbolCheckEinAustritt drops rows whose exit date lies before today. Any exception gives an
    ''' empty list with no message, so a caller cannot tell a failure from an empty table.
    ''' </summary>
    Public Shared Function GetDataMitarbeiter(Optional pbolAktiv As Boolean = True, Optional pbolCheckEinAustritt As Boolean = True) As List(Of DataObjects.DataObjectMitarbeiter)

        Try
            Dim MitarbeiterList_ As New List(Of DataObjects.DataObjectMitarbeiter)
            Dim DatenDs_ As New DataSet
            '
            Dim Sql_ As String
            ' The query returns every column, so the row mapping below fails if any of the named
            ' columns is absent.
            Sql_ = "SELECT * FROM SMitarb_Stammdaten "
            If pbolAktiv Then
                Sql_ = Sql_ & "WHERE Aktiv = 'True' "
            End If

            Sql_ = Sql_ & "ORDER BY Name1"
            '
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmd_ As New SqlCommand(Sql_, conn_)
            '
            Dim da_ = New SqlDataAdapter(cmd_)
            da_.Fill(DatenDs_)
            conn_.Close()
            conn_ = Nothing
            '
            For Each row_ As DataRow In DatenDs_.Tables(0).Rows
                ' CStr throws on a DBNull name, and the outer Catch then returns an empty list for
                ' the whole call, not just skipping the row.
                Dim Name1_ As String = CStr(row_("Name1"))
                Dim bolOK As Boolean = True
                If pbolCheckEinAustritt Then
                    If Not IsDBNull(row_("DatumAustritt")) Then
                        ' Only an exit date strictly before today excludes the row; a person whose
                        ' exit date is today is still returned.
                        If row_("DatumAustritt") < Date.Today Then
                            bolOK = False
                        End If
                    End If
                End If
                ' IIf evaluates both branches, but each DBNull check maps a null to its default:
                ' Aktiv to True, dates to Nothing, Status to 0, BildPfad to an empty string. Each
                ' call creates new GUIDs, so they differ between two loads of the same person.
                If bolOK = True Then
                    '
                    MitarbeiterList_.Add(New DataObjects.DataObjectMitarbeiter With {
                                         .Aktiv = IIf(IsDBNull(row_("Aktiv")), True, row_("Aktiv")),
                                         .GUID = Guid.NewGuid.ToString,
                                         .Name1 = CStr(row_("Name1")),
                                         .Nummer = CStr(row_("Nummer")),
                                         .Projektbezüge = Nothing,
                                         .Projektzuordnung = "",
                                         .ProjektzuordnungReparatur = False,
                                         .Typ = ResourceTyp.Mitarbeiter,
                                         .DatumAustritt = IIf(IsDBNull(row_("DatumAustritt")), Nothing, row_("DatumAustritt")),
                                         .DatumEintritt = IIf(IsDBNull(row_("DatumEintritt")), Nothing, row_("DatumEintritt")),
                                         .Geburtstag = IIf(IsDBNull(row_("Geburtstag")), Nothing, row_("Geburtstag")),
                                         .Status = IIf(IsDBNull(row_("Status")), 0, row_("Status")),
                                         .RecordNr = CLng(row_("RecordNr")),
                                         .BildPfad = IIf(IsDBNull(row_("Bildpfad")), String.Empty, row_("BildPfad"))
                                         })
                End If
            Next
            '
            Return MitarbeiterList_
        Catch ex As Exception
            Return New List(Of DataObjectMitarbeiter)
        End Try

    End Function

    ''' <summary>
    ''' Vehicles and machines share one table and are told apart only by FM_Index range;
    ''' pbolFahrzeuge picks the range and pbolAktiv keeps only rows with Anzeigen = 'true'.
    ''' </summary>
    Public Shared Function GetDataFahrzeugeMaschinen(pbolFahrzeuge As Boolean, Optional pbolAktiv As Boolean = True) As List(Of DataObjects.DataObjectFahrzeugMaschine)

        Try
            Dim typ_ As ResourceTyp
            If pbolFahrzeuge Then
                typ_ = ResourceTyp.Fahrzeug
            Else
                typ_ = ResourceTyp.Maschine
            End If
            ' Both bounds are inclusive in the WHERE clause below, so an index equal to the
            ' minimum or the maximum belongs to this type.
            Dim FMIndexMin_ As Integer = PlanBZPData.GetMinFMIndex(typ_)
            Dim FMIndexMax_ As Integer = PlanBZPData.GetMaxFMIndex(typ_)
            '
            Dim FMList_ As New List(Of DataObjects.DataObjectFahrzeugMaschine)
            Dim DataDs_ As New DataSet
            '
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim Sql_ As String = "SELECT * FROM Plan_Fahrzeuge_Maschinen where "
            ' The bounds are Integers from PlanBZPData, so concatenating them keeps the query text
            ' numeric.
            Sql_ = Sql_ & "(FM_Index >= " & FMIndexMin_.ToString & " AND FM_Index <= " & FMIndexMax_.ToString & ")"
            If pbolAktiv Then
                Sql_ = Sql_ & " AND (Anzeigen = 'true')"
            End If
            Sql_ = Sql_ & " ORDER BY Bezeichnung"
            '
            Dim cmd_ As New SqlCommand(Sql_, conn_)
            Dim da_ = New SqlDataAdapter()
            ' The connection is opened explicitly, so Fill leaves it open; the Finally closes it
            ' even when Fill throws.
            conn_.Open()
            Try
                da_.SelectCommand = cmd_
                da_.Fill(DataDs_)
            Finally
                conn_.Close()
            End Try
            conn_ = Nothing
            '
            For Each row_ As DataRow In DataDs_.Tables(0).Rows
                ' FahrerList is the current AppSettings.Mitarbeiter list, which must be loaded
                ' before this call; FahrerIndex is the driver's position in that list. IIf still
                ' calls GetFahrerIndex when the driver number is empty, but then -1 is chosen.
                FMList_.Add(New DataObjects.DataObjectFahrzeugMaschine With {
                            .Anzeigen = CBool(row_("Anzeigen")),
                            .FM_Index = CInt(row_("FM_Index")),
                            .Bezeichnung = CStr(row_("Bezeichnung")),
                            .Typ = CInt(typ_),
                            .GUID = Guid.NewGuid.ToString,
                            .FahrerNummer = CStr(IIf(IsDBNull(row_("FahrerNummer")), "", row_("FahrerNummer"))),
                            .FahrerList = AppSettings.Mitarbeiter,
                            .FahrerIndex = CInt(IIf(String.IsNullOrEmpty(.FahrerNummer), -1, GetFahrerIndex(.FahrerNummer, .FahrerList)))
                            })
            Next
            Return FMList_
        Catch ex As Exception
            ' The error is shown to the user and the caller receives an empty list.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return New List(Of DataObjectFahrzeugMaschine)
        End Try

    End Function

    ''' <summary>
    ''' Returns standard projects with fixed entries first, each group sorted by name. On failure it
    ''' returns Nothing and writes the message into pstrErrorText; on success that argument is left
    ''' unchanged, so callers must test for Nothing.
    ''' </summary>
    Public Shared Function GetDataProjektAuswahlStandard(ByRef pstrErrorText As String) As List(Of DataObjects.DataObjectProjektStandard)

        Dim StdPrjList As New List(Of DataObjects.DataObjectProjektStandard)
        '
        Dim sql_ As String = "SELECT * FROM Plan_BZP_ProjekteStandard ORDER BY Fix Desc, Bezeichnung asc"
        Dim ds_ As New DataSet
        '
        Try
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmd_ As New SqlCommand(sql_, conn_)
            Dim da_ As New SqlDataAdapter
            conn_.Open()
            Try
                da_.SelectCommand = cmd_
                da_.Fill(ds_)
            Finally
                conn_.Close()
            End Try
            conn_ = Nothing

            For Each datarow_ As DataRow In ds_.Tables(0).Rows
                ' CStr and CBool throw on DBNull, so any null in these columns makes the whole
                ' call return Nothing.
                StdPrjList.Add(New DataObjects.DataObjectProjektStandard With {
                               .StdPrjIndex = CInt(datarow_("StdPrjIndex")),
                               .Bezeichnung = CStr(datarow_("Bezeichnung")),
                               .KurzBezeichnung = CStr(datarow_("KurzBezeichnung")),
                               .GültigMitarbeiter = CBool(datarow_("GültigMitarbeiter")),
                               .GültigFahrzeugGerät = CBool(datarow_("GültigFahrzeugGerät")),
                               .Fix = CBool(datarow_("Fix"))
                               })
            Next
            Return StdPrjList
        Catch ex As Exception
            pstrErrorText = ex.Message
            Return Nothing

        End Try


    End Function

    ''' <summary>
    ''' Linear search returning the zero-based position of the first staff entry with the given
    ''' Nummer, or -1 when none matches. Example: numbers "10", "20", "30" and a search for "20"
    ''' give 1.
    ''' </summary>
    Public Shared Function GetFahrerIndex(ByVal pstrNummer As String, ByVal pMitarbeiterList As List(Of DataObjects.DataObjectMitarbeiter)) As Integer
        '
        Try
            Dim int_ As Integer = 0
            For Each MitarbeiterData_ In pMitarbeiterList
                If MitarbeiterData_.Nummer = pstrNummer Then
                    Return int_
                End If
                int_ = int_ + 1
            Next
            Return -1
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Loads the assignment rows of AppSettings.SelectedDate ordered by PrjNr. When a site manager
    ''' number is set, only that manager's projects for the day plus project "99999999" are
    ''' included; each row gets its display name from GetBezeichnung.
    ''' </summary>
    Public Shared Function GetDataProjekteTagesplanung() As List(Of DataObjects.DataObjectProjektdaten)
        Dim Projekte_ As New List(Of DataObjects.DataObjectProjektdaten)
        Dim sql_ As String = "SELECT * FROM Plan_ProjektDaten " &
                                        "WHERE (Datum = @Datum) "
        Dim ds = New DataSet
        Dim prjParams_ As New List(Of SqlParameter)
        Try
            If Not String.IsNullOrEmpty(AppSettings.BauleiterNummer) Then
                Dim dataprojektbauleiter As List(Of String) = GetDataProjekteBauleiter()
                ' Adding "99999999" keeps those rows visible for the site manager and guarantees
                ' at least one term, so the OR group is never empty.
                dataprojektbauleiter.Add("99999999")
                sql_ = sql_ & "AND ("
                For Each prjnr_ As String In dataprojektbauleiter
                    ' Each name is numbered from prjParams_.Count before the Add, so the SQL
                    ' placeholder and the parameter match: @PrjNr0, @PrjNr1 and so on.
                    sql_ = sql_ & "PrjNr = @PrjNr" & prjParams_.Count.ToString & " OR "
                    prjParams_.Add(New SqlParameter("@PrjNr" & prjParams_.Count.ToString, prjnr_))
                Next
                ' Cuts the trailing "OR " (three characters), e.g. "(PrjNr = @PrjNr0 OR " becomes
                ' "(PrjNr = @PrjNr0 " before the closing bracket is added.
                sql_ = sql_.Substring(0, sql_.Length - 3)
                sql_ = sql_ & ")"
            End If
            '---
            sql_ = sql_ & " ORDER BY PrjNr"
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmd_ As New SqlCommand(sql_, conn_)
            ' The date is sent as text in dd.MM.yyyy form, the same form GetDataProjekteBauleiter
            ' and GetDataProjektePlanZusatzInfo use.
            cmd_.Parameters.AddWithValue("@Datum", AppSettings.SelectedDate.ToString("dd.MM.yyyy"))
            cmd_.Parameters.AddRange(prjParams_.ToArray())
            Dim da_ As New SqlDataAdapter
            conn_.Open()
            Try
                da_.SelectCommand = cmd_
                da_.Fill(ds)
            Finally
                conn_.Close()
            End Try
            conn_ = Nothing
            '
            For Each row_ As DataRow In ds.Tables(0).Rows
                Projekte_.Add(New DataObjects.DataObjectProjektdaten With {
                              .PrjNr = CStr(row_("PrjNr")),
                              .Bezeichnung = GetBezeichnung(CInt(row_("Typ")), CStr(row_("Nummer")), CInt(row_("FM_Index"))),
                              .Nummer = CStr(row_("Nummer")),
                              .BL = CBool(row_("BL")),
                              .TL = CBool(row_("TL")),
                              .VM = CBool(row_("VM")),
                              .NM = CBool(row_("NM")),
                              .Reparatur = CBool(row_("Reparatur")),
                              .StdPrjIndex = CInt(IIf(IsDBNull(row_("StdPrjIndex")), Nothing, row_("StdPrjIndex"))),
                              .Typ = CInt(row_("Typ"))
                            })
            Next
            Return Projekte_
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return New List(Of DataObjectProjektdaten)
        End Try
    End Function

    ''' <summary>
    ''' Returns the distinct project numbers assigned to AppSettings.BauleiterNummer on the selected
    ''' date, in order of first appearance; a Nothing number is sent as an empty string.
    ''' </summary>
    Public Shared Function GetDataProjekteBauleiter() As List(Of String)
        Try
            Dim DataList_ As New List(Of String)
            Dim DataDataset_ As New DataSet
            Dim Sql_ As String = "SELECT * FROM Plan_ProjektDaten " &
                                 "WHERE (Datum = @Datum) " &
                                 "AND (Nummer = @Nummer)"
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmd_ As New SqlCommand(Sql_, conn_)
            cmd_.Parameters.AddWithValue("@Datum", AppSettings.SelectedDate.ToString("dd.MM.yyyy"))
            cmd_.Parameters.AddWithValue("@Nummer", If(AppSettings.BauleiterNummer, String.Empty))
            Dim da_ As New SqlDataAdapter
            conn_.Open()
            Try
                da_.SelectCommand = cmd_
                da_.Fill(DataDataset_)
            Finally
                conn_.Close()
            End Try
            conn_ = Nothing
            For Each row_ As DataRow In DataDataset_.Tables(0).Rows
                Dim PrjNr_ As String = CStr(row_("PrjNr"))
                Dim Reparatur_ As Boolean = CBool(row_("Reparatur"))
                ' The IndexOf check keeps each project number once even when the manager has
                ' several rows for it.
                If DataList_.IndexOf(PrjNr_) < 0 Then
                    DataList_.Add(PrjNr_)
                End If
            Next
            Return DataList_
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return New List(Of String)
        End Try
    End Function

    ''' <summary>
    ''' Builds one project header per distinct PrjNr/Reparatur pair found in
    ''' AppSettings.Projektdaten. Pseudo-project "99999999" is added without a query; the rest are
    ''' read from Plan_BZP_Projekte. Then infoboard text, start time and, if enabled, address are
    ''' filled in on the same objects.
    ''' </summary>
    Public Shared Function GetDataProjekte() As List(Of DataObjects.DataObjectProjekt)
        Dim ProjektList_ As New List(Of DataObjects.DataObjectProjekt)
        Try
            '
            If AppSettings.Projektdaten.Count = 0 Then Return ProjektList_
            '
            Dim ProjektEinsaetze_ As New List(Of PrjCheckExist)
            For Each row_ As DataObjects.DataObjectProjektdaten In AppSettings.Projektdaten
                '
                If IsNothing(ProjektEinsaetze_.Find(Function(d) d.PrjNr = row_.PrjNr And d.Reparatur = row_.Reparatur)) Then
                    Dim itrdata_ = New PrjCheckExist
                    itrdata_.PrjNr = row_.PrjNr
                    itrdata_.Reparatur = row_.Reparatur
                    ProjektEinsaetze_.Add(itrdata_)
                End If
            Next
            '
            Dim intCount_ As Integer = 0
            Dim strSql_ = "WHERE "
            Dim prjParams_ As New List(Of SqlParameter)
            Dim DataDataset_ As DataSet
            For Each item_ In ProjektEinsaetze_
                If item_.PrjNr = "99999999" Then
                    ProjektList_.Add(New DataObjects.DataObjectProjekt With {
                                     .PrjNr = item_.PrjNr,
                                     .PrjBezeichnung = String.Empty,
                                     .Suchbegriff = String.Empty,
                                     .Reparatur = item_.Reparatur
                                     })
                Else
                    ' The number goes in as a parameter while the repair flag is written as a
                    ' literal. Example: (A, False) and (B, True) give "WHERE  (PrjNr = @PrjNr0 AND
                    ' Reparatur = 'FALSE') OR  (PrjNr = @PrjNr1 AND Reparatur = 'TRUE') OR ",
                    ' trimmed on the next step.
                    strSql_ = strSql_ + " (PrjNr = @PrjNr" & intCount_.ToString & " AND Reparatur = '" & IIf(item_.Reparatur, "TRUE", "FALSE") & "') OR "
                    prjParams_.Add(New SqlParameter("@PrjNr" & intCount_.ToString, item_.PrjNr))
                    intCount_ = intCount_ + 1
                End If
            Next
            ' When only "99999999" was present, intCount_ stays 0 and no query runs.
            If intCount_ > 0 Then
                strSql_ = strSql_.Substring(0, strSql_.Length - 3)
                Dim sql_ As String = "SELECT * FROM Plan_BZP_Projekte " & strSql_
                Dim ds_ As New DataSet
                Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim cmd_ As New SqlCommand(sql_, conn_)
                cmd_.Parameters.AddRange(prjParams_.ToArray())
                Dim da_ As New SqlDataAdapter
                conn_.Open()
                Try
                    da_.SelectCommand = cmd_
                    da_.Fill(ds_)
                Finally
                    conn_.Close()
                End Try
                conn_ = Nothing
                '---
                For Each datarow_ As DataRow In ds_.Tables(0).Rows
                    ProjektList_.Add(New DataObjects.DataObjectProjekt With {
                                     .PrjNr = CStr(datarow_("PrjNr")),
                                     .PrjBezeichnung = CStr(datarow_("PrjBezeichnung")),
                                     .Suchbegriff = CStr(datarow_("Suchbegriff")),
                                     .Reparatur = CBool(datarow_("Reparatur")),
                                     .ZusatzInfoboard = String.Empty,
                                     .Adresse = String.Empty
                                     })
                Next
            End If
            'Zusatz Info Infoboard
            DataDataset_ = GetDataProjektePlanZusatzInfo(CDate(AppSettings.SelectedDate.ToString("dd.MM.yyyy")))
            '
            If Not IsNothing(DataDataset_) Then
                ' DataDataset_ is Nothing when the extra-info query failed, and then every project
                ' keeps an empty ZusatzInfoboard.
                For Each prjdata_ As DataObjects.DataObjectProjekt In ProjektList_
                    ' Matches on PrjNr only, ignoring Reparatur, and takes the first matching row,
                    ' so a normal and a repair project with the same number get the same text.
                    Dim ZusatzInfoRows_ = DataDataset_.Tables(0).Select("PrjNr = '" & prjdata_.PrjNr & "'")
                    If ZusatzInfoRows_.Length > 0 Then
                        Try
                            If Not IsDBNull(ZusatzInfoRows_(0)("ZusatzInfoboard")) Then
                                prjdata_.ZusatzInfoboard = CStr(ZusatzInfoRows_(0)("ZusatzInfoboard"))
                            End If
                        Catch exarg As ArgumentException
                            ' A missing ZusatzInfoboard column raises ArgumentException, which
                            ' ends the loop and leaves every remaining project with empty text.
                            Exit For
                        End Try
                    End If
                Next
            End If
            'PrjStart
            Dim dsStart_ = GetDataProjekteStart(AppSettings.SelectedDate, "")
            ' GetDataProjekteStart is asked for the selected day only, sorted by DatumZeit, so the
            ' first row matching number and repair flag is that project's earliest start.
            For Each prjdata_ As DataObjects.DataObjectProjekt In ProjektList_
                ' Boolean ToString yields True or False, which the DataTable filter accepts as a
                ' boolean literal.
                Dim PrjStartRows_ = dsStart_.Tables(0).Select("PrjNr = '" & prjdata_.PrjNr & "' AND Reparatur = " & prjdata_.Reparatur.ToString)
                If PrjStartRows_.Length > 0 Then
                    prjdata_.PrjStart = Common.VB.Classes.DataAccess.CDate(PrjStartRows_(0)("DatumZeit")).Value
                Else
                    ' Without a start entry the project starts at midnight of the selected date.
                    prjdata_.PrjStart = New Date(DatePart(DateInterval.Year, AppSettings.SelectedDate), DatePart(DateInterval.Month, AppSettings.SelectedDate), DatePart(DateInterval.Day, AppSettings.SelectedDate))
                End If
            Next
            'Adresse anzeigen
            Dim intLauf As Integer
            ' AdresseAnzeigen 0 turns addresses off, 1 uses the house address fields, 2 uses
            ' BAdresse with the house address as fallback; another value runs the queries but
            ' leaves each Adresse empty.
            If My.Settings.AdresseAnzeigen > 0 Then
                ' Pass 1 reads non-repair projects from Projek_Vormaske keyed by PrjNr, pass 2
                ' reads repair projects from Repara_Vormaske keyed by RepNr.
                For intLauf = 1 To 2
                    ' The WHERE text is reset on each pass so pass 2 does not inherit pass 1's
                    ' conditions.
                    strSql_ = "WHERE "
                    Dim VormaskenList_ As List(Of PrjCheckExist)
                    Dim indexAlias_ As String
                    Dim strSql1_ As String
                    Dim bolReparatur_ As Boolean
                    If intLauf = 1 Then
                        VormaskenList_ = ProjektEinsaetze_.FindAll(Function(d) d.Reparatur = False)
                        indexAlias_ = "PrjNr"
                        strSql1_ = "SELECT * FROM Projek_Vormaske "
                        bolReparatur_ = False
                    Else
                        VormaskenList_ = ProjektEinsaetze_.FindAll(Function(d) d.Reparatur = True)
                        indexAlias_ = "RepNr"
                        strSql1_ = "SELECT * FROM Repara_Vormaske "
                        bolReparatur_ = True
                    End If
                    If VormaskenList_.Count > 0 Then
                        '- Where-Condition
                        Dim vormaskenParams_ As New List(Of SqlParameter)
                        For Each item_ In VormaskenList_
                            strSql_ = strSql_ + indexAlias_ + " = @Nr" & vormaskenParams_.Count.ToString & " OR "
                            vormaskenParams_.Add(New SqlParameter("@Nr" & vormaskenParams_.Count.ToString, item_.PrjNr))
                        Next
                        ' Cuts the trailing " OR " (four characters) after the last numbered
                        ' parameter.
                        strSql_ = strSql_.Substring(0, strSql_.Length - 4)
                        '
                        strSql1_ = strSql1_ & strSql_
                        '
                        Dim ds_ = New DataSet
                        Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                        Dim cmd_ As New SqlCommand(strSql1_, conn_)
                        cmd_.Parameters.AddRange(vormaskenParams_.ToArray())
                        Dim da_ As New SqlDataAdapter
                        conn_.Open()
                        Dim intFillCount_ As Integer
                        Try
                            da_.SelectCommand = cmd_
                            intFillCount_ = da_.Fill(ds_)
                        Finally
                            conn_.Close()
                        End Try
                        conn_ = Nothing
                        ' Fill returns the number of rows added, so zero rows skip the mapping.
                        If intFillCount_ > 0 Then
                            For Each datarow_ As DataRow In ds_.Tables(0).Rows
                                If Not IsDBNull(datarow_(indexAlias_)) Then
                                    Dim PrjNr_ As String = datarow_(indexAlias_).ToString
                                    Dim strAdresse_ As String = String.Empty
                                    If My.Settings.AdresseAnzeigen = 1 Then
                                        ' Builds "street, postcode city" and skips null or empty
                                        ' parts; e.g. "Hauptstr. 1", "12345", "Musterstadt" give
                                        ' "Hauptstr. 1, 12345 Musterstadt", while a street alone
                                        ' keeps its trailing ", ".
                                        If Not IsDBNull(datarow_("HStraße")) AndAlso Not datarow_("HStraße").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HStraße").ToString & ", "
                                        If Not IsDBNull(datarow_("HPLZ")) AndAlso Not datarow_("HPLZ").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HPLZ").ToString & Space(1)
                                        If Not IsDBNull(datarow_("HOrt")) AndAlso Not datarow_("HOrt").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HOrt").ToString
                                    ElseIf My.Settings.AdresseAnzeigen = 2 Then
                                        If Not IsDBNull(datarow_("BAdresse")) AndAlso Not datarow_("BAdresse").ToString = String.Empty Then
                                            strAdresse_ = strAdresse_ & datarow_("BAdresse").ToString
                                            'Adresse für Anzeige optimieren
                                            If strAdresse_.Contains(vbNewLine) Then strAdresse_ = strAdresse_.Replace(vbNewLine, Space(1))
                                            ' When the text starts with Chr(187), Replace removes
                                            ' every occurrence of that character, not only the
                                            ' leading one.
                                            If strAdresse_.StartsWith(Chr(187)) Then strAdresse_ = strAdresse_.Replace(Chr(187), Space(0))
                                            ' Only reached when BAdresse was non-empty but became
                                            ' empty after cleanup; a null or empty BAdresse leaves
                                            ' the address empty without this fallback.
                                            If strAdresse_ = String.Empty Then
                                                If Not IsDBNull(datarow_("HStraße")) AndAlso Not datarow_("HStraße").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HStraße").ToString & ", "
                                                If Not IsDBNull(datarow_("HPLZ")) AndAlso Not datarow_("HPLZ").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HPLZ").ToString & Space(1)
                                                If Not IsDBNull(datarow_("HOrt")) AndAlso Not datarow_("HOrt").ToString = String.Empty Then strAdresse_ = strAdresse_ & datarow_("HOrt").ToString
                                                If Not strAdresse_ = String.Empty Then strAdresse_ = "Prj-Adr.: " & strAdresse_
                                            End If
                                        End If
                                    End If
                                    ' Matches number and this pass's repair flag; if several rows
                                    ' share a number, the last one processed sets the address.
                                    Dim Projekt_ = ProjektList_.Find(Function(d) d.PrjNr = PrjNr_ And d.Reparatur = bolReparatur_)
                                    If Not IsNothing(Projekt_) Then Projekt_.Adresse = strAdresse_
                                End If
                            Next
                        End If
                    End If
                Next
            End If
            Return ProjektList_
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return New List(Of DataObjects.DataObjectProjekt)
        End Try
    End Function

    ''' <summary>
    ''' Returns Plan_ProjektStart rows ordered by DatumZeit, filtered by day and optionally by job
    ''' key. Exceptions are not caught here and reach the caller.
    ''' </summary>
    Public Shared Function GetDataProjekteStart(ByVal pdatDatum As Date, Optional ByVal pstrAuftragKey As String = "") As DataSet

        Dim params As New Dictionary(Of String, Object)
        Dim sql As String = "SELECT * FROM Plan_ProjektStart WHERE 1=1"

        ' Datum
        If pdatDatum <> New DateTime(2000, 1, 1) Then
            sql &= " AND DatumZeit >= @DatumZeitVon AND DatumZeit < @DatumZeitBis"
            params.Add("DatumZeitVon", pdatDatum.Date)
            params.Add("DatumZeitBis", pdatDatum.Date.AddDays(1))
        End If

        ' Auftrag
        If Not String.IsNullOrEmpty(pstrAuftragKey) Then
            ' The key's first character marks the kind: "R1234" gives PrjNr "1234" with Reparatur
            ' True, while any other first character gives Reparatur False and is dropped from the
            ' number.
            Dim reparb As Boolean = Left(pstrAuftragKey, 1) = "R"
            Dim pstrAuftrag = Mid(pstrAuftragKey, 2)
            sql &= " AND PrjNr = @PrjNr AND Reparatur = @Reparatur"
            params.Add("PrjNr", pstrAuftrag)
            params.Add("Reparatur", reparb)
        End If
        ' Order BY
        sql &= " ORDER BY DatumZeit"

        ' The parameter names are passed without the @ prefix used in the SQL text.
        Return AppSettings.DataAccess.DBSelectDS("Plan", sql, params)

    End Function

    ''' <summary>
    ''' Returns every Plan_Zusatz_Info row for the given date, or Nothing on any error without
    ''' showing a message.
    ''' </summary>
    Public Shared Function GetDataProjektePlanZusatzInfo(ByVal pdatDatum As Date) As DataSet
        Try

            Dim strSql_ As String = "SELECT * FROM Plan_Zusatz_Info WHERE Datum = @Datum"
            Dim ds_ = New DataSet
            Dim conn_ As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim cmd_ As New SqlCommand(strSql_, conn_)
            ' The date goes in as dd.MM.yyyy text, matching the other date queries in this class.
            cmd_.Parameters.AddWithValue("@Datum", pdatDatum.ToString("dd.MM.yyyy"))
            Dim da_ As New SqlDataAdapter
            conn_.Open()
            Try
                da_.SelectCommand = cmd_
                da_.Fill(ds_)
            Finally
                conn_.Close()
            End Try
            conn_ = Nothing

            Return ds_

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a resource type plus number or FM_Index into a display name: staff by Nummer in
    ''' AppSettings.Mitarbeiter, vehicles and machines by FM_Index in their AppSettings lists.
    ''' Unknown entries give placeholder texts such as "Mitarbeiter-?".
    ''' </summary>
    Public Shared Function GetBezeichnung(ByVal pintTyp As Integer, ByVal pstrNummer As String, ByVal pintFMIndex As Integer) As String
        Try
            Select Case pintTyp
                Case ResourceTyp.Mitarbeiter
                    ' Staff number "9999" is shown as "Vorplanung" without looking up the staff
                    ' list.
                    If pstrNummer = "9999" Then
                        Return CStr("Vorplanung")
                    Else
                        Dim FahrerData_ = AppSettings.Mitarbeiter.Find(Function(d) d.Nummer = pstrNummer)
                        If Not IsNothing(FahrerData_) Then
                            Return CStr(FahrerData_.Name1)
                        Else
                            Return CStr("Mitarbeiter-?")
                        End If
                    End If
                Case ResourceTyp.Fahrzeug, ResourceTyp.Maschine
                    Dim FMData_ As DataObjects.DataObjectFahrzeugMaschine = Nothing
                    If pintTyp = ResourceTyp.Fahrzeug Then
                        FMData_ = AppSettings.Fahrzeuge.Find(Function(d) d.FM_Index = pintFMIndex)
                    ElseIf pintTyp = ResourceTyp.Maschine Then
                        FMData_ = AppSettings.Maschinen.Find(Function(d) d.FM_Index = pintFMIndex)
                    End If
                    If Not IsNothing(FMData_) Then
                        Return FMData_.Bezeichnung
                    Else
                        ' Machines get the placeholder "Gerät-?", vehicles "Fahrzeug-?".
                        Return CStr(IIf(pintTyp = ResourceTyp.Fahrzeug, "Fahrzeug-?", "Gerät-?"))
                    End If
            End Select
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            ' An exception, such as an unloaded AppSettings list, yields a text naming type,
            ' number and index so the entry still displays.
            Return "unbekannte Resource (Typ:" & pintTyp.ToString & ", Nummer = " & pstrNummer & ", FM_Index = " & pintFMIndex.ToString & ")"
        End Try
    End Function


    ''' <summary>
    ''' Loads the global settings record with key 0 through the repository. The message is cleared
    ''' first so a stale one cannot survive a successful call; the repository may set it, and an
    ''' exception returns Nothing with the message from ErrorHelper.
    ''' </summary>
    Public Shared Function GetXPlanerGlobalEinstellungen(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.XPlanerGlobalEinstellungen
        prefstrErrMsg = ""
        Try
            Return (New Common.VB.Data.Repositories.XPlanerGlobalEinstellungenRepository(AppSettings.DataAccess)).Get(0, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try
    End Function


End Class
