' Loads the reference data a synchronisation run needs: work-time configuration, wage types,
' employees, planned project data and extra plan info, position types, and the combined project
' and repair list. The data comes from two places. One is the web-server database, reached with a
' fresh SqlConnection on ConnectionStringWebServer and filtered by AppSettings.KundeNr. The other
' is the client system through AppSettings.DataAccess, which resolves table names per module key
' such as "Plan" or "Projek". The functions share no state beyond these settings, and each one
' that opens a connection also closes it. Errors are reported in different ways: some functions
' use a ByRef message, some throw, some show a dialog, and some return an empty list, an empty
' DataSet or Nothing.
Imports Common.VB.Classes.DataAccess
Imports System.Data.SqlClient
Imports System.Transactions
Imports Common.VB.Classes
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Interfaces
Imports Common.VB.ExtensionMethods
Imports System.Data.Common
Imports System.Windows
Imports DataObjects

Partial Public Class SynchroData

#Region "Daten für Liste Großeinstellungen"

    ''' <summary>
    ''' Reads the one configuration row for the current customer from the web server. It returns
    ''' Nothing with an empty message when no row exists, and Nothing with a filled message when
    ''' anything fails, so callers must check both the result and prefstrErrMsg.
    ''' </summary>
    Public Shared Function GetDataKonfigurationWebServer(ByRef prefstrErrMsg As String) As TeltaLiaCloudArbeitszeitKonfig

        Dim DBTMA As New VelvelorMitarbeiterRepository(AppSettings.DataAccessTMA)

        Dim conn As SqlConnection = New SqlConnection(ConnectionStringWebServer)

        ' Fallback season limits, used only when the matching columns yield Nothing.
        Dim SommerStart As DateTime = New DateTime(2000, 4, 1)  '1. April 2000
        Dim SommerEnde As DateTime = New DateTime(2000, 10, 31) '31. Oktober 2000
        prefstrErrMsg = ""
        Try

            conn.Open()
            Dim sql As String = "SELECT * FROM Konfiguration WHERE KundeNr = @KundeNr"
            Dim mycommand As SqlCommand = New SqlCommand(sql, conn)
            ' A missing customer number becomes an empty string, so the parameter always carries a
            ' value and the query matches only rows whose KundeNr is empty.
            mycommand.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
            Dim myAdapter As SqlDataAdapter = New SqlDataAdapter(mycommand)
            Dim myDs As DataSet = New DataSet
            ' Fill returns the number of rows loaded. Returning from inside the Try still runs the
            ' Finally block, so the connection is closed on the no-row path as well.
            Dim count As Int32 = myAdapter.Fill(myDs)
            Dim myDataRow As DataRow
            If count = 0 Then
                Return Nothing
            Else
                ' Only the first row is used. If several rows share the customer number, the rest
                ' are ignored.
                myDataRow = myDs.Tables(0).Rows(0)
                Dim entConfiguration As New TeltaLiaCloudArbeitszeitKonfig With {
                    .ZeitLock = DataAccess.CBool(myDataRow("ZeitLock")),
                    .GPSTrackingInterval = DataAccess.CInt(myDataRow("GPSTrackingInterval")),
                    .Pause_1 = DataAccess.CStr(myDataRow("Pause_1")),
                    .Pause_2 = DataAccess.CStr(myDataRow("Pause_2")),
                    .Pause_3 = DataAccess.CStr(myDataRow("Pause_3")),
                    .Pause_4 = DataAccess.CStr(myDataRow("Pause_4")),
                    .Pause_1_Dauer = DataAccess.CInt(myDataRow("Pause_1_Dauer")),
                    .Pause_2_Dauer = DataAccess.CInt(myDataRow("Pause_2_Dauer")),
                    .Pause_3_Dauer = DataAccess.CInt(myDataRow("Pause_3_Dauer")),
                    .Pause_4_Dauer = DataAccess.CInt(myDataRow("Pause_4_Dauer")),
                    .PauseAuto = DataAccess.CBool(myDataRow("PauseAuto")),
                    .ArbeitszeitSommerMo = DataAccess.CDbl(myDataRow("ArbeitszeitSommerMo")),
                    .ArbeitszeitSommerDi = DataAccess.CDbl(myDataRow("ArbeitszeitSommerDi")),
                    .ArbeitszeitSommerMi = DataAccess.CDbl(myDataRow("ArbeitszeitSommerMi")),
                    .ArbeitszeitSommerDo = DataAccess.CDbl(myDataRow("ArbeitszeitSommerDo")),
                    .ArbeitszeitSommerFr = DataAccess.CDbl(myDataRow("ArbeitszeitSommerFr")),
                    .ArbeitszeitSommerSa = DataAccess.CDbl(myDataRow("ArbeitszeitSommerSa")),
                    .ArbeitszeitWinterMo = DataAccess.CDbl(myDataRow("ArbeitszeitWinterMo")),
                    .ArbeitszeitWinterDi = DataAccess.CDbl(myDataRow("ArbeitszeitWinterDi")),
                    .ArbeitszeitWinterMi = DataAccess.CDbl(myDataRow("ArbeitszeitWinterMi")),
                    .ArbeitszeitWinterDo = DataAccess.CDbl(myDataRow("ArbeitszeitWinterDo")),
                    .ArbeitszeitWinterFr = DataAccess.CDbl(myDataRow("ArbeitszeitWinterFr")),
                    .ArbeitszeitWinterSa = DataAccess.CDbl(myDataRow("ArbeitszeitWinterSa"))
                }
                ' The binary If falls back to the year-2000 defaults whenever the date helper
                ' yields Nothing, so SommerStart and SommerEnde are never left unset.
                entConfiguration.SommerStart = If(DataAccess.CDate(myDataRow("SommerStart")), SommerStart)
                entConfiguration.SommerEnde = If(DataAccess.CDate(myDataRow("SommerEnde")), SommerEnde)
                ' An empty or missing GPS address setting becomes "K", the same default that
                ' GetDataArbZeitKonfig uses.
                entConfiguration.AdresseGPS = If(String.IsNullOrEmpty(DataAccess.CStr(myDataRow("AdresseGPS"))), "K", DataAccess.CStr(myDataRow("AdresseGPS")))
                entConfiguration.ProjektDelete = DataAccess.CBool(myDataRow("ProjektDelete"))
                Return entConfiguration
            End If


        Catch ex As Exception
            ' Every failure, including a failed Open, ends here. The message goes back to the
            ' caller instead of being thrown.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        Finally
            ' The state check covers the case where Open itself failed and the connection never
            ' opened.
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Loads the work-time configuration through the client repository. Unlike
    ''' GetDataConfigurationWebServer, a missing record yields built-in defaults, so Nothing is
    ''' returned only on error, and the error text is then in prefstrErrMsg.
    ''' </summary>
    Public Shared Function GetDataArbZeitKonfig(ByRef prefstrErrMsg As String) As TeltaLiaCloudArbeitszeitKonfig

        prefstrErrMsg = ""
        Try
            Dim SommerStart As DateTime = New DateTime(2000, 4, 1)  '1. April 2000
            Dim SommerEnde As DateTime = New DateTime(2000, 10, 31) '31. Oktober 2000

            Dim repoConfig = New TeltaLiaCloudArbeitszeitKonfigRepository(AppSettings.DataAccess)
            Dim strErrMsg As String = ""
            ' The repository reports problems through strErrMsg rather than by throwing. The code
            ' turns such a message into an exception so that one Catch handles every failure path.
            Dim entConfiguration = repoConfig.Get(strErrMsg)
            If Not String.IsNullOrEmpty(strErrMsg) Then
                Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
            Else
                If Microsoft.VisualBasic.IsNothing(entConfiguration) Then
                    ' Default configuration: 8 hours from Monday to Friday and 0 on Saturday, in
                    ' both summer and winter, with the season limits set to 1 April and 31
                    ' October, no time lock, GPS interval 0 and address "K".
                    entConfiguration = New TeltaLiaCloudArbeitszeitKonfig With {
                        .ZeitLock = False,
                        .GPSTrackingInterval = 0,
                        .ArbeitszeitSommerMo = 8,
                        .ArbeitszeitSommerDi = 8,
                        .ArbeitszeitSommerMi = 8,
                        .ArbeitszeitSommerDo = 8,
                        .ArbeitszeitSommerFr = 8,
                        .ArbeitszeitSommerSa = 0,
                        .ArbeitszeitWinterMo = 8,
                        .ArbeitszeitWinterDi = 8,
                        .ArbeitszeitWinterMi = 8,
                        .ArbeitszeitWinterDo = 8,
                        .ArbeitszeitWinterFr = 8,
                        .ArbeitszeitWinterSa = 0,
                        .SommerStart = SommerStart,
                        .SommerEnde = SommerEnde,
                        .AdresseGPS = "K",
                        .ProjektDelete = False,
                        .UeberstundenLohnartNr = "",
                        .Pause_1_Abwaehlbar = False,
                        .Pause_2_Abwaehlbar = False,
                        .Pause_3_Abwaehlbar = False,
                        .Pause_4_Abwaehlbar = False
                    }
                End If
                Return entConfiguration
            End If

        Catch ex As Exception
            ' Catches both repository errors raised above and unexpected exceptions, and turns
            ' each into the ByRef message.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return Nothing
        End Try

    End Function
#End Region

#Region "Daten für Liste Lohnarten"
    ''' <summary>
    ''' Lists all wage types from the client system, sorted by Bezeichnung. A pintFirmenNr of 0
    ''' means the current company, and any other value queries that company through a copy of the
    ''' shared DataAccess.
    ''' </summary>
    Public Shared Function GetDataLohnarten(Optional pintFirmenNr As Integer = 0) As List(Of DataObjects.Lohnart)

        Dim cDA As New DataAccess
        cDA.MapFrom(AppSettings.DataAccess)
        ' The copy keeps AppSettings.DataAccess itself unchanged. For example, with the current
        ' company 3, passing 0 queries company 3 and passing 5 queries company 5.
        cDA.FirmenNr = If(pintFirmenNr = 0, AppSettings.DataAccess.FirmenNr, pintFirmenNr)

        Dim OpenParams As New Dictionary(Of String, Object)
        Dim strSelect As String
        strSelect = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Nachka", "Lohnarten") & " ORDER BY Bezeichnung"
        Dim myds As DataSet
        myds = cDA.DBSelectDS("Nachka", strSelect, OpenParams)

        Dim lstLohnarten As New List(Of DataObjects.Lohnart)
        For Each myrow As DataRow In myds.Tables(0).Rows
            Dim StundenNichtRechnen As Boolean = False
            ' DBNull is checked before CType, because CType would throw on a null column. A null
            ' value therefore counts as False.
            If IsDBNull(myrow.Item("StundenNichtRechnen")) = False Then
                StundenNichtRechnen = CType(myrow.Item("StundenNichtRechnen"), Boolean)
            End If
            Dim IsDefault As Boolean = False
            ' IsDefault is read inside its own Try. If the column is absent or its value cannot be
            ' converted, the row still loads, with IsDefault False.
            Try
                IsDefault = DataAccess.CBool(myrow.Item("IsDefault"))
            Catch ex As Exception

            End Try


            ' Beschreibung is filled from the column BeschreibungZeitApp, not from a column named
            ' Beschreibung.
            lstLohnarten.Add(New DataObjects.Lohnart() With {
                             .Nummer = DataAccess.CStr(myrow.Item("Nummer")),
                             .Bezeichnung = DataAccess.CStr(myrow.Item("Bezeichnung")),
                             .Beschreibung = DataAccess.CStr(myrow.Item("BeschreibungZeitApp")),
                             .RecordNr = DataAccess.CLng(myrow.Item("RecordNr")),
                             .StundenNichtRechnen = StundenNichtRechnen,
                             .IsDefault = IsDefault,
                             .LohnartTyp = DataAccess.CInt(myrow.Item("LohnartTyp"))
                             })
        Next
        Return lstLohnarten

    End Function
    ''' <summary>
    ''' Daten aus dem Webserver laden.
    ''' Die Daten kommen aus dem Mandanten Webserver.
    ''' Aktuell sind diese Daten dort angelegt.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetDataLohnartenWebServer() As List(Of DataObjects.Lohnart)

        Dim DBTMA As New VelvelorMitarbeiterRepository(AppSettings.DataAccessTMA)

        Dim conn As SqlConnection = New SqlConnection(ConnectionStringWebServer)
        ' Open runs outside any Try, so a connection failure propagates to the caller. The same
        ' holds for every other exception in this function, because it has no Catch.
        conn.Open()
        Dim lstLohnarten As New List(Of DataObjects.Lohnart)
        ' The sort puts rows with IsDefault set first, and orders each group alphabetically by
        ' Bezeichnung.
        Dim sql As String = "SELECT * FROM Lohnarten WHERE KundeNr = @KundeNr ORDER BY Isdefault DESC, Bezeichnung ASC"
        Dim mycommand As SqlCommand = New SqlCommand(sql, conn)
        mycommand.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
        Dim myAdapter As SqlDataAdapter = New SqlDataAdapter(mycommand)
        Dim myDs As DataSet = New DataSet
        Dim count As Int32
        ' The connection is closed right after Fill whether or not Fill succeeds. The rows are
        ' then mapped from the disconnected DataSet.
        Try
            count = myAdapter.Fill(myDs)
        Finally
            conn.Close()
            conn = Nothing
        End Try
        For Each myrow As DataRow In myDs.Tables(0).Rows
            lstLohnarten.Add(New DataObjects.Lohnart() With {
                             .Bezeichnung = DataAccess.CStr(myrow.Item("Bezeichnung")),
                             .Nummer = DataAccess.CStr(myrow.Item("Nummer")),
                             .IsDefault = DataAccess.CBool(myrow.Item("IsDefault")),
                             .LohnartTyp = DataAccess.CInt(myrow.Item("LohnartTyp")),
                             .FirmenNr = DataAccess.CInt(myrow.Item("FirmenNr"))
                             })
        Next
        Return lstLohnarten

    End Function
#End Region

#Region "Daten für Liste Mitarbeiterstammdaten"

    ''' <summary>
    ''' Returns the employees from the client repository sorted by Name1. A repository error message
    ''' is rethrown as an exception, so this function never returns a partial list.
    ''' </summary>
    Public Shared Function GetDataMitarbeiterStammdaten() As List(Of Common.VB.Data.Entities.Mitarbeiter)

        Dim MitarbeiterRepo = New VelvelorMitarbeiterRepository(AppSettings.DataAccess)
        Dim strErrMsg As String = ""
        Dim lstEntMitarbeiter = MitarbeiterRepo.GetList(strErrMsg)
        If Not String.IsNullOrEmpty(strErrMsg) Then
            Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
        Else
            ' OrderBy is a stable sort, so employees with the same Name1 keep the order the
            ' repository returned.
            Return lstEntMitarbeiter.OrderBy(Function(m) m.Name1).ToList
        End If

    End Function

    ''' <summary>
    ''' Reads the current customer's employees from the web server, sorted by Name.
    ''' </summary>
    Public Shared Function GetDataMitarbeiterWebServer() As List(Of DataObjects.Mitarbeiter)

        Dim DBTMA As New VelvelorMitarbeiterRepository(AppSettings.DataAccessTMA)

        ' Every failure, including an unreachable server, is swallowed and yields an empty list.
        ' For callers, an error therefore looks the same as having no employees.
        Try
            Dim conn As SqlConnection = New SqlConnection(ConnectionStringWebServer)
            conn.Open()
            Dim lstMA As New List(Of DataObjects.Mitarbeiter)
            Dim sql As String = "SELECT * FROM Mitarbeiter WHERE KundeNr = @KundeNr ORDER BY Name"
            Dim mycommand As SqlCommand = New SqlCommand(sql, conn)
            mycommand.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
            Dim myAdapter As SqlDataAdapter = New SqlDataAdapter(mycommand)
            Dim myDs As DataSet = New DataSet
            Dim count As Int32
            Try
                count = myAdapter.Fill(myDs)
            Finally
                ' Closing in the inner Finally releases the connection even if Fill throws. The
                ' outer Catch then supplies the empty list.
                conn.Close()
                conn = Nothing
            End Try
            For Each myrow As DataRow In myDs.Tables(0).Rows
                ' The web server column Name maps to Name1, matching the property that
                ' GetDataMitarbeiterStammdaten sorts by.
                lstMA.Add(New DataObjects.Mitarbeiter() With {
                          .Name1 = DataAccess.CStr(myrow.Item("Name")),
                          .Nummer = DataAccess.CStr(myrow.Item("Nummer")),
                          .ID_Mitarbeiter = DataAccess.CLng(myrow.Item("ID_Mitarbeiter"))
                          })
            Next
            Return lstMA
        Catch ex As Exception
            Dim lstMA As New List(Of DataObjects.Mitarbeiter)
            Return lstMA

        End Try

    End Function

#End Region

#Region "Daten für Plandaten"

    ''' <summary>
    ''' Geplante Daten für den betrachteten Synchronisierungszeitraum aus dem Mandantensystem laden.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function GetDataPlanProjektDaten(pstrZeitraum As List(Of String), ByRef pbolTablePlanProjektDatenExist As Boolean) As DataSet

        ' Builds one equality condition per parseable date string and combines them with OR. The
        ' caller's flag is only ever set to False here, on a SqlException, so the caller must set
        ' it to True beforehand.
        Try
            Dim myds As DataSet
            Dim OpenParams As New Dictionary(Of String, Object)
            Dim strSelect As String
            strSelect = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Plan", "Projektdaten") & " WHERE ("
            Dim i As Integer = 0
            For Each item In pstrZeitraum
                Dim _Datum As Date
                ' Date.TryParse uses the current culture. Entries that fail to parse are skipped
                ' without raising i, so the numbering stays gapless: three entries with the second
                ' unparseable give @Datum_1 and @Datum_2.
                If Date.TryParse(item, _Datum) Then
                    i = i + 1 : strSelect = strSelect & "Datum=" & "@Datum_" & i.ToString & " OR "
                    OpenParams.Add("Datum_" & i.ToString, _Datum)
                End If
            Next
            ' Removes the trailing " OR " (4 characters) and closes the bracket. Two dates give
            ' "WHERE (Datum=@Datum_1 OR Datum=@Datum_2)". Without any date, no row matches.
            If i > 0 Then
                strSelect = strSelect.Substring(0, strSelect.Length - 4) & ")"
            Else
                strSelect = strSelect & "1=0)"
            End If
            myds = AppSettings.DataAccess.DBSelectDS("Plan", strSelect, OpenParams)
            Return myds
        Catch ex As SqlException
            ' Any SqlException, not only a missing table, clears the flag and returns an empty
            ' DataSet without showing a message.
            pbolTablePlanProjektDatenExist = False
            Return New DataSet
        Catch ex As Exception
            ' Other errors are shown in a dialog. The empty DataSet lets callers go on without a
            ' null check.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New DataSet
        End Try

    End Function

    ''' <summary>
    ''' Loads extra plan info for the year up to today. Unlike the overload that takes dates, this
    ''' one returns Nothing after showing an error.
    ''' </summary>
    Public Shared Function GetDataPlanZusatzInfo() As DataSet

        Try
            Dim OpenParams As New Dictionary(Of String, Object)
            Dim strSelect As String
            strSelect = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") &
                " WHERE Datum >= @DatumAb"
            ' The cutoff is today minus one calendar year, with time zero, so the same day one
            ' year ago is included because the comparison is >=.
            OpenParams.Add("DatumAb", DateAdd(DateInterval.Year, -1, Date.Today))
            Dim myds = AppSettings.DataAccess.DBSelectDS("Plan", strSelect, OpenParams)
            Dim tbl = myds.Tables(0)
            Dim count = tbl.Rows.Count
            Return myds

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        End Try

    End Function

    Public Shared Function GetDataPlanZusatzInfo(pstrZeitraum As List(Of String)) As DataSet

        Dim OpenParams As New Dictionary(Of String, Object)
        Dim strSelect As String

        Try
            strSelect = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Plan", "Zusatz_Info") & " WHERE ("
            Dim i As Integer = 0
            For Each item In pstrZeitraum
                Dim _Datum As Date

                ' Here the counter rises before parsing, so skipped entries leave gaps: three
                ' entries with the second unparseable give @Datum1 and @Datum3. Names stay unique
                ' either way.
                i = i + 1
                If Date.TryParse(item, _Datum) Then
                    strSelect = strSelect & "Datum=" & "@Datum" & i.ToString & " OR "
                    OpenParams.Add("Datum" & i.ToString, _Datum)
                End If
            Next
            ' The trailing "OR " shows that at least one condition was added. The Substring then
            ' removes the four characters " OR ". With no valid date, "1=0" makes the query match
            ' nothing.
            If strSelect.EndsWith("OR ") Then
                strSelect = strSelect.Substring(0, strSelect.Length - 4) & ")"
            Else
                strSelect = strSelect & "1=0)"
            End If

            Return AppSettings.DataAccess.DBSelectDS("Tat", strSelect, OpenParams)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return New DataSet
        End Try
    End Function

#End Region

#Region "Hilfsdaten"

    ''' <summary>
    ''' Lists the position types defined for the current customer on the web server. On error, a
    ''' dialog is shown and Nothing is returned, and the connection is closed in Finally either way.
    ''' </summary>
    Public Shared Function GetDataPositionsarten() As List(Of Positionsart)
        Dim DBTMA As New VelvelorMitarbeiterRepository(AppSettings.DataAccessTMA)

        Dim conn As SqlConnection = New SqlConnection(ConnectionStringWebServer)

        Dim lstData As New List(Of Positionsart)
        Try
            Dim myds As New DataSet
            Dim strSQL = "SELECT * FROM Positionsart WHERE KundeNr = @KundeNr"
            Dim command As New SqlCommand(strSQL, conn)
            command.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, ""))
            Dim myAdapter As New SqlDataAdapter()
            ' Open sits inside the Try, so a connection failure also ends in the dialog and the
            ' Finally block.
            conn.Open()
            myAdapter.SelectCommand = command
            myAdapter.Fill(myds)
            For Each myRow As DataRow In myds.Tables(0).Rows
                ' An empty AppCode becomes "?", so every entry carries a non-empty code. All other
                ' columns are mapped as flags.
                lstData.Add(New Positionsart With {
                            .ID_PositionArt = DataAccess.CInt(myRow.Item("ID_PositionArt")),
                            .KundeNr = DataAccess.CStr(myRow.Item("KundeNr")),
                            .AppCode = If(String.IsNullOrEmpty(DataAccess.CStr(myRow.Item("AppCode"))), "?", DataAccess.CStr(myRow.Item("AppCode"))),
                            .Titel = DataAccess.CBool(myRow.Item("Titel")),
                            .Hauptposition = DataAccess.CBool(myRow.Item("Hauptposition")),
                            .Artikel = DataAccess.CBool(myRow.Item("Artikel")),
                            .Leistung = DataAccess.CBool(myRow.Item("Leistung")),
                            .LVBaustein = DataAccess.CBool(myRow.Item("LVBaustein")),
                            .ManuellePosition = DataAccess.CBool(myRow.Item("ManuellePosition")),
                            .Kurztext = DataAccess.CBool(myRow.Item("Kurztext")),
                            .InterneNotizen = DataAccess.CBool(myRow.Item("InterneNotizen")),
                            .ZuAbschlaege = DataAccess.CBool(myRow.Item("ZuAbschlaege")),
                            .Nachtrag = DataAccess.CBool(myRow.Item("Nachtrag")),
                            .Gewerk = DataAccess.CBool(myRow.Item("Gewerk")),
                            .Los = DataAccess.CBool(myRow.Item("Los")),
                            .Datum = DataAccess.CBool(myRow.Item("Datum"))
                            })
            Next
            Return lstData
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return Nothing
        Finally
            If conn.State = ConnectionState.Open Then
                conn.Close()
                conn = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Combines projects and repairs into one list, with all projects first and then all repairs.
    ''' There is no error handling, so a failing query propagates to the caller.
    ''' </summary>
    Public Shared Function GetDataProjekte() As List(Of DataObjects.Projekt)

        Dim OpenParams As New Dictionary(Of String, Object)
        Dim strSelect As String
        ' The project query reads only the columns that the mapping below needs, and it has no
        ' filter, so every project in the table is returned.
        strSelect = "SELECT PrjNr, PrjSuchbegriff, HName1, HNr, AktVariante FROM " & AppSettings.DataAccess.GetTableName("Projek", "Vormaske")
        Dim myds As DataSet
        myds = AppSettings.DataAccess.DBSelectDS("Projek", strSelect, OpenParams)

        Dim lstProjekte As New List(Of DataObjects.Projekt)

        For Each myrow As DataRow In myds.Tables(0).Rows
            ' Projects get Reparatur False and the text "Nein". HNr becomes KundeNr, and
            ' AktVariante is taken only for projects.
            lstProjekte.Add(New DataObjects.Projekt() With {
                            .PrjNr = DataAccess.CStr(myrow.Item("PrjNr")),
                            .Reparatur = False,
                            .RepYesNo = "Nein",
                            .Suchbegriff = DataAccess.CStr(myrow.Item("PrjSuchbegriff")),
                            .HName1 = DataAccess.CStr(myrow.Item("HName1")),
                            .KundeNr = DataAccess.CStr(myrow.Item("HNr")),
                            .AktVariante = DataAccess.CInt(myrow.Item("AktVariante"))
                            })
        Next

        myds = New DataSet
        OpenParams = New Dictionary(Of String, Object)
        strSelect = "SELECT RepNr, RepSuchbegriff, HName1, HNr " &
                                "FROM " & AppSettings.DataAccess.GetTableName("Repara", "Vormaske")
        myds = AppSettings.DataAccess.DBSelectDS("Repara", strSelect, OpenParams)

        ' Repair numbers go into PrjNr, so a project and a repair can share a number. Reparatur,
        ' with the text "Ja", tells them apart, and AktVariante keeps its default value.
        For Each myrow As DataRow In myds.Tables(0).Rows
            lstProjekte.Add(New DataObjects.Projekt() With {
                            .PrjNr = DataAccess.CStr(myrow.Item("RepNr")),
                            .Reparatur = True,
                            .RepYesNo = "Ja",
                            .Suchbegriff = DataAccess.CStr(myrow.Item("RepSuchbegriff")),
                            .HName1 = DataAccess.CStr(myrow.Item("HName1")),
                            .KundeNr = DataAccess.CStr(myrow.Item("HNr"))
                            })
        Next

        Return lstProjekte

    End Function

#End Region

End Class
