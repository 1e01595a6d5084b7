' Static data-access helpers for planning data: most of them open their own SqlConnection from
' AppSettings.ConnectionString_SQLClient, fill a DataSet or run commands, and return a value, a
' DataSet or nothing. Reads cover RTF notes, standard-project bookings of an employee, trigger
' alarms, training resources, RecordNr maxima, project lookups in AppSettings.Projekte and
' settings loaded through repositories. Writes insert vehicles or machines and book absences day
' by day into Plan_Projektdaten, and for employees optionally into Nachka_Lohnwerte. Error
' handling differs per method: a dialog through CdMsgBox.ShowErr, a default or empty return value,
' a rethrow, or a ByRef message string. The day-walking methods treat Saturdays, Sundays and days
' for which PlanBZPData.IsFeiertag returns True as non-working days.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.Common
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports DataObjects
Imports CommonPlanBZP.Classes
Imports Common.VB.Dialogs
Imports System.Linq
Imports System.Collections.Generic

Namespace PlanData
Partial Public Class ProjektData

    ''' <summary>
    ''' Returns the NotizenBildDoku text of the first Plan_RTF row that matches the project number
    ''' and the repair flag. It returns an empty string when no row matches, or when the query
    ''' fails, after the error dialog. Reparatur goes into the SQL text as the literal 'TRUE' or
    ''' 'FALSE', which SQL Server converts to a bit. A Nothing project number is sent as an empty
    ''' string, so it matches only rows with an empty PrjNr.
    ''' </summary>
    Public Shared Function GetDataRTFNotizenBildDoku(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As String
        Dim strSql As String = ""
        Dim strNotizenBildDoku As String = String.Empty
        Dim SQLConnection As SqlConnection = Nothing

        Try
            Dim dstData As DataSet = New DataSet
            strSql = "SELECT * FROM Plan_RTF WHERE PrjNr = @PrjNr AND Reparatur = " & CStr(IIf(pbolReparatur, "'TRUE'", "'FALSE'"))
            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim SQLCommand As SqlCommand = New SqlCommand(strSql, SQLConnection)
            SQLCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            Dim adapter As SqlDataAdapter = New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand

            ' Fill returns the number of rows loaded, so only the first matching row is read and
            ' any further rows are ignored.
            If adapter.Fill(dstData) > 0 Then
                strNotizenBildDoku = CStr(dstData.Tables(0).Rows(0).Item("NotizenBildDoku"))
            End If

            SQLConnection.Close()
            SQLConnection = Nothing

            Return strNotizenBildDoku
        Catch exc As Exception
            Call CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
            Return strNotizenBildDoku
        Finally
            ' The connection is still non-Nothing here only when an exception stopped the normal
            ' path before it was closed and cleared.
            If SQLConnection IsNot Nothing Then SQLConnection.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Finds the run of consecutive working days around pdatStichtag on which employee pstrNummer
    ''' has rows on PrjNr '99999999' with StdPrjIndex pintPrjIndex, and returns the first and last
    ''' day in pdatStart and pdatEnde. Both start out as the Stichtag. If the Stichtag itself has no
    ''' row, they stay there, yet True is still returned when any row matched at all. False means no
    ''' rows, or a failure; on an early failure the ByRef dates are left untouched.
    ''' </summary>
    Public Shared Function GetDataStdProjektMitarbeiter(ByVal pstrNummer As String, _
                                                        ByVal pintPrjIndex As Integer, _
                                                        ByVal pdatStichtag As Date, _
                                                        ByRef pdatStart As Date, _
                                                        ByRef pdatEnde As Date) As Boolean
        Dim lstProjektdaten As New List(Of DataObjects.DataObjectProjektdaten)
        Dim strSql As String = "SELECT * FROM Plan_ProjektDaten WHERE Nummer = @Nummer AND PrjNr = '99999999' AND StdPrjIndex = " & pintPrjIndex.ToString & " ORDER BY Datum"
        Dim dstData As DataSet = New DataSet
        Dim SQLConnection As SqlConnection
        Dim SQLCommand As SqlCommand
        Dim adapter As SqlDataAdapter
        Dim intRecords As Integer
        Dim datDatum As Date

        Try
            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLCommand = New SqlCommand(strSql, SQLConnection)
            SQLCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, ""))
            adapter = New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            ' The ORDER BY has no effect on the search below, because the loops look up dates with
            ' DataTable.Select and not by row position.
            intRecords = adapter.Fill(dstData)

            SQLConnection.Close()
            SQLConnection = Nothing

            pdatStart = pdatStichtag
            pdatEnde = pdatStichtag

            If intRecords > 0 Then
                datDatum = pdatStichtag
                ' Each pass moves the start back by one working day as long as a row exists for
                ' the date being checked, so the first gap ends the run. Example: with the
                ' Stichtag on a Wednesday and rows for Mon to Wed, the checks go Wed, Tue, Mon,
                ' then the previous Friday, which has no row, so pdatStart is Monday.
                While dstData.Tables(0).Select("Datum = '" & datDatum.ToString & "'").Length > 0
                    pdatStart = datDatum

                    ' Backward step. A Monday goes to Sunday, which jumps two more days to Friday.
                    ' Rows for Thu, Fri and Mon with the Stichtag on Monday give a start of
                    ' Thursday. Any weekend or holiday reached that way is skipped as well.
                    datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                    If Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Saturday Then
                        datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                    ElseIf Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Sunday Then
                        datDatum = DateAdd(DateInterval.Day, -2, datDatum)
                    ElseIf PlanBZPData.IsFeiertag(datDatum, "") Then
                        datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                    End If
                    ' The loop repeats the skip until a working day is reached. From a Monday the
                    ' step lands on Friday; if that Friday is a holiday, the check moves on to
                    ' Thursday.
                    While Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Saturday OrElse Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Sunday _
                        OrElse PlanBZPData.IsFeiertag(datDatum, "")
                        datDatum = DateAdd(DateInterval.Day, -1, datDatum)
                    End While
                End While

                datDatum = pdatStichtag
                ' Same walk in the forward direction for the end date. Example: with the Stichtag
                ' on a Thursday and rows for Thu, Fri and Mon, the checks go Thu, Fri, Saturday
                ' plus two (Monday), then Tuesday, which has no row, so pdatEnde is Monday.
                While dstData.Tables(0).Select("Datum = '" & datDatum.ToString & "'").Length > 0
                    pdatEnde = datDatum

                    ' Forward step. A Friday goes to Saturday, which jumps two more days to
                    ' Monday. A holiday adds one more day, and any weekend or holiday reached
                    ' that way is skipped as well.
                    datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    If Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Saturday Then
                        datDatum = DateAdd(DateInterval.Day, 2, datDatum)
                    ElseIf Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Sunday Then
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    ElseIf PlanBZPData.IsFeiertag(datDatum, "") Then
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    End If
                    While Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Saturday OrElse Microsoft.VisualBasic.Weekday(datDatum) = FirstDayOfWeek.Sunday _
                        OrElse PlanBZPData.IsFeiertag(datDatum, "")
                        datDatum = DateAdd(DateInterval.Day, 1, datDatum)
                    End While
                End While

                Return True
            End If

            Return False
        Catch exc As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Declared without As, so the return type is Object; callers get a DataSet holding all
    ''' TriggerAlarm rows with the listed columns. On any failure it returns a new DataSet with no
    ''' tables at all, so Tables(0) exists only after a successful fill.
    ''' </summary>
    Public Shared Function GetDataTriggerAlarm()
        Dim strSql As String = ""
        Dim dstData As DataSet
        Dim SQLCommand As SqlCommand
        Dim SQLConnection As SqlConnection
        Dim adapter As SqlDataAdapter

        Try
            strSql = "SELECT ID_TriggerAlarm, PrjNr, Reparatur, Datum, HostName, AppName FROM TriggerAlarm"
            dstData = New DataSet
            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLCommand = New SqlCommand(strSql, SQLConnection)
            adapter = New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            Return dstData
        Catch exc As Exception
            Return New DataSet
        End Try
    End Function

    ' Suchen alle Ressourcen die "nur" im Unterricht besetzt werden können - Datenabruf 
    Public Shared Function GetDataUnterricht()
        Dim dstData As DataSet
        Dim SQLCommand As SqlCommand
        Dim SQLConnection As SqlConnection
        Dim strSql As String
        Dim adapter As SqlDataAdapter

        Try
            ' Loads every Plan_Ausbildung row sorted by Nummer. The return type is Object, and a
            ' failure gives a DataSet without tables, as in GetDataTriggerAlarm.
            strSql = "SELECT * FROM Plan_Ausbildung ORDER BY Nummer"
            dstData = New DataSet
            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLCommand = New SqlCommand(strSql, SQLConnection)
            adapter = New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            Return dstData
        Catch exc As Exception
            Return New DataSet
        End Try
    End Function

    ''' <summary>
    ''' Returns the zero-based position of the first employee in the list whose Nummer equals
    ''' pstrNummer. A missing employee also yields 0, the same value as a match at the first
    ''' position. A Nothing list throws in For Each, which goes to the Catch; it shows the error and
    ''' again returns 0.
    ''' </summary>
    Public Shared Function GetFahrerIndex(ByVal pstrNummer As String, ByVal pMitarbeiterList As List(Of DataObjectMitarbeiter)) As Integer
        Try
            Dim intFahrerIndex As Integer = 0
            For Each clsMitarbeiter As DataObjectMitarbeiter In pMitarbeiterList
                If clsMitarbeiter.Nummer = pstrNummer Then
                    Return intFahrerIndex
                End If
                intFahrerIndex += 1
            Next
            Return 0
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Builds the holiday-calendar path as WinPlanerPathServer &amp;
    ''' "Ferienkalender\Ferienkalender.xml." plus the lower-case ISO code, so WinPlanerPathServer
    ''' must end with a path separator. Example: a country code mapping to "AT" gives
    ''' "...Ferienkalender\Ferienkalender.xml.at". An empty ISO code falls back to DE. A missing
    ''' file falls back to the ".de" file, whose existence is not checked.
    ''' </summary>
    Private Shared Function GetFerienkalenderXMLFilePath(ByVal pstrNKZ) As String
        Dim ferienkalenderPath As String = AppSettings.WinPlanerPathServer & "Ferienkalender"
        Dim isoCode As String = Common.VB.Classes.Laenderkennung.NKZToISOCode(pstrNKZ, False)
        If String.IsNullOrEmpty(isoCode) Then
            isoCode = "DE"
        End If
        Dim ferienkalenderFilePath = ferienkalenderPath + "\Ferienkalender.xml." + isoCode.ToLower()
        If Not File.Exists(ferienkalenderFilePath) Then
            ferienkalenderFilePath = ferienkalenderPath + "\Ferienkalender.xml." + "de"
        End If
        Return ferienkalenderFilePath
    End Function

    ''' <summary>
    ''' Returns whatever the repository returns, even when it has put a message into prefstrErrMsg
    ''' without throwing. An exception is turned into a message and the result is Nothing, so
    ''' callers must check prefstrErrMsg as well as the result.
    ''' </summary>
    Public Shared Function GetFirmenAdresse(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.FirmenAdresse
        prefstrErrMsg = ""

        Try
            Dim firmenAdresseRepository As New Common.VB.Data.Repositories.FirmenAdresseRepository(AppSettings.DataAccess)
            Dim firmenAdresse = firmenAdresseRepository.Get(prefstrErrMsg)

            Return firmenAdresse
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the current maximum RecordNr of Nachka_Lohnarten in one query. Unlike the sibling
    ''' getters, it lets any exception reach the caller.
    ''' </summary>
    Public Shared Function GetNewRecordNrLohnarten() As Long
        Dim dstData As New DataSet
        Dim strSql As String = ""

        strSql = "SELECT MAX(RecordNr) as RecordNrMax FROM Nachka_Lohnarten"

        Try
            Dim SQLConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim SQLCommand As New SqlCommand(strSql, SQLConnection)
            Dim adapter As New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            If dstData.Tables(0).Rows.Count > 0 AndAlso Not IsDBNull(dstData.Tables(0).Rows(0).Item("RecordNrMax")) Then
                ' MAX without GROUP BY always returns one row. On an empty table the value is
                ' NULL, and the Else branch returns 0. The result is the current maximum, not a
                ' new number.
                Return CLng(dstData.Tables(0).Rows(0).Item("RecordNrMax"))
            Else
                Return 0
            End If
        Catch exc As Exception
            ' A failed query is passed on to the caller.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Same maximum query on Nachka_Lohnwerte, but it only checks the row count. On an empty table
    ''' the NULL maximum makes CLng throw, the Catch returns 0, and so an empty table and a failed
    ''' query both give 0.
    ''' </summary>
    Public Shared Function GetNewRecordNrLohnwerte() As Long
        Dim dstData As New DataSet
        Dim strSql As String = ""

        strSql = "SELECT MAX(RecordNr) as RecordNrMax FROM Nachka_Lohnwerte"

        Try
            Dim SQLConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim SQLCommand As New SqlCommand(strSql, SQLConnection)
            Dim adapter As New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            If dstData.Tables(0).Rows.Count > 0 Then
                Return CLng(dstData.Tables(0).Rows(0).Item("RecordNrMax"))
            Else
                Return 0
            End If
        Catch exc As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Same maximum query on SMitarb_Stammdaten. The connection is created before the Try, so an
    ''' exception from the SqlConnection constructor reaches the caller, while later failures return
    ''' 0 after disposing the connection.
    ''' </summary>
    Public Shared Function GetNewRecordNrMitarbeiter() As Long
        Dim dstData As New DataSet
        Dim strSql As String = ""

        strSql = "SELECT MAX(RecordNr) as RecordNrMax FROM SMitarb_Stammdaten"
        Dim SQLConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)

        Try
            Dim SQLCommand As New SqlCommand(strSql, SQLConnection)
            Dim adapter As New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            ' As with Lohnwerte, a NULL maximum on an empty table fails in CLng and ends in the
            ' Catch, which returns 0.
            If dstData.Tables(0).Rows.Count > 0 Then
                Return CLng(dstData.Tables(0).Rows(0).Item("RecordNrMax"))
            Else
                Return 0
            End If
        Catch exc As Exception
            If SQLConnection IsNot Nothing Then SQLConnection.Dispose()
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of Plan_Projektdaten rows for the project and repair flag. The flag is
    ''' embedded as "True" or "False" from Boolean.ToString, which SQL Server converts to a bit.
    ''' After a failure the error dialog is shown and the function ends without a Return, so Visual
    ''' Basic yields the Integer default 0.
    ''' </summary>
    Public Shared Function GetProjektBezüge(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As Integer
        Try
            Dim objConn As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As SqlCommand = New SqlCommand("SELECT * FROM Plan_Projektdaten WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "'", objConn)
            objCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, ""))
            Dim objAdapter As SqlDataAdapter = New SqlDataAdapter
            Dim objData As DataSet = New DataSet

            objConn.Open()
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objData)
            objConn.Close()
            objConn = Nothing

            Return objData.Tables(0).Rows.Count
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Scans every project in AppSettings.Projekte and its ItemsSource positions, and returns the
    ''' first project that owns a position with the given GUID. When nothing matches, or an error
    ''' occurs after the dialog, the function ends without a Return and yields Nothing.
    ''' </summary>
    Public Shared Function GetProjektFromGUID(ByVal pstrGUID As String) As DataObjects.DataObjectProjekt
        Try
            For Each clsProjekte As DataObjects.DataObjectProjekt In AppSettings.Projekte
                For Each clsProjektPosition As DataObjects.DataObjectProjektPosition In clsProjekte.ItemsSource
                    If clsProjektPosition.GUID = pstrGUID Then
                        Return clsProjekte
                    End If
                Next
            Next
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Function

    Public Shared Function GetStandardprojektZuordnung(ByVal pintStdPrjIndex As Integer,
                                                       ByRef pdatZuletztZugeordnet As Date,
                                                       ByRef pintZugeordnetAnzahl As Integer) As Boolean

        ' Abfrage, wann die letzte Zuordnung für diesen Standardprojekt stattgefunden hat und wieviele
        ' Zuordnungen es überhaupt gibt

        Dim strSql As String = "SELECT * FROM Plan_ProjektDaten WHERE StdPrjIndex = " & pintStdPrjIndex.ToString & " ORDER BY Datum Desc"
        Dim dstData As New DataSet
        Dim SQLConnection As SqlConnection
        Dim SQLCommand As SqlCommand
        Dim adapter As SqlDataAdapter

        Try
            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLCommand = New SqlCommand(strSql, SQLConnection)
            adapter = New SqlDataAdapter

            SQLConnection.Open()
            adapter.SelectCommand = SQLCommand
            adapter.Fill(dstData)
            SQLConnection.Close()
            SQLConnection = Nothing

            ' With no rows, the ByRef values keep whatever the caller passed in.
            If dstData.Tables(0).Rows.Count = 0 Then
                Return False
            End If

            ' The rows are sorted by Datum descending, so row 0 carries the latest date. The count
            ' includes every row with this StdPrjIndex, regardless of employee, resource or
            ' project number.
            pdatZuletztZugeordnet = CDate(dstData.Tables(0).Rows(0).Item("Datum"))
            pintZugeordnetAnzahl = dstData.Tables(0).Rows.Count

            Return True
        Catch exc As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the settings record with key 0 through the repository. A message from the repository
    ''' yields Nothing. A missing record yields a new default instance, so a Nothing result always
    ''' comes with a non-empty prefstrErrMsg.
    ''' </summary>
    Public Shared Function GetXPlanerEinstellungen(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.XPlanerEinstellungen
        prefstrErrMsg = ""

        Try
            Dim XPlanerEinstellungenRepository As New Common.VB.Data.Repositories.XPlanerEinstellungenRepository(AppSettings.DataAccess)
            Dim einstellungen As Common.VB.Data.Entities.XPlanerEinstellungen

            einstellungen = XPlanerEinstellungenRepository.Get(0, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return Nothing
            Else
                If IsNothing(einstellungen) Then
                    einstellungen = New Common.VB.Data.Entities.XPlanerEinstellungen
                End If

                Return einstellungen
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetXPlanerEinstellungen for the global settings: Nothing only together with
    ''' an error message, and a default instance when no record with key 0 exists.
    ''' </summary>
    Public Shared Function GetXPlanerGlobalEinstellungen(ByRef prefstrErrMsg As String) As Common.VB.Data.Entities.XPlanerGlobalEinstellungen
        prefstrErrMsg = ""

        Try
            Dim XPlanerEinstellungenRepository As New Common.VB.Data.Repositories.XPlanerGlobalEinstellungenRepository(AppSettings.DataAccess)
            Dim einstellungen As Common.VB.Data.Entities.XPlanerGlobalEinstellungen

            einstellungen = XPlanerEinstellungenRepository.Get(0, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                Return Nothing
            Else
                If IsNothing(einstellungen) Then
                    einstellungen = New Common.VB.Data.Entities.XPlanerGlobalEinstellungen
                End If

                Return einstellungen
            End If
        Catch ex As Exception
            prefstrErrMsg = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Inserts one row into Plan_Fahrzeuge_Maschinen. Errors are shown in a dialog and not
    ''' rethrown, so the caller cannot tell whether the row was written.
    ''' </summary>
    Public Shared Sub InsertFahrzeugMaschine(ByVal pFahrzeugMaschine As DataObjects.DataObjectFahrzeugMaschine)
        Dim SQLConnection As SqlConnection = Nothing
        Try
            ' The cleaned Bezeichnung is written back into the passed object, so the caller sees
            ' the same value that is stored.
            pFahrzeugMaschine.Bezeichnung = PlanBZPData.RemoveSonderzeichen(pFahrzeugMaschine.Bezeichnung)
            Dim strSql As String
            Dim SQLCommand As SqlCommand

            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            SQLConnection.Open()
            ' FM_Index and Anzeigen go into the SQL text, Anzeigen as 'true' or 'false' for a bit
            ' column; the two text values are sent as parameters, with Nothing stored as an empty
            ' string.
            strSql = "INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Anzeigen, Bezeichnung, FahrerNummer) VALUES (" & pFahrzeugMaschine.FM_Index.ToString & ", '" & CStr(IIf(pFahrzeugMaschine.Anzeigen, "true", "false")) & "', @Bezeichnung, @FahrerNummer)"
            SQLCommand = New SqlCommand(strSql, SQLConnection)
            SQLCommand.Parameters.AddWithValue("@Bezeichnung", If(pFahrzeugMaschine.Bezeichnung, ""))
            SQLCommand.Parameters.AddWithValue("@FahrerNummer", If(pFahrzeugMaschine.FahrerNummer, ""))
            SQLCommand.ExecuteNonQuery()
            SQLConnection.Close()
            SQLConnection = Nothing
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConnection IsNot Nothing Then SQLConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Books a standard-project absence for the resource with index plngFMIndex on each working day
    ''' from Von to Bis. Each such day gets one Plan_Projektdaten row with PrjNr '99999999', an
    ''' empty Nummer and the StdPrjIndex of pStdPrj.
    ''' </summary>
    Public Shared Sub InsertFehlzeitFahrzeugMaschine(ByVal pStdPrj As DataObjects.DataObjectProjektStandard,
                                                     ByVal pdatFehlzeitVon As Date, ByVal pdatFehlzeitBis As Date,
                                                     ByVal plngFMIndex As Long)
        Dim strSql As String = String.Empty
        Dim intTyp As Integer = Settings.PositionTyp.Mitarbeiter
        Dim SQLConnection As SqlConnection = Nothing

        Try
            ' The Typ comes from the index ranges. The Fahrzeug range is tested first, then the
            ' Maschine range. An index outside both keeps the Mitarbeiter type.
            If (plngFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And plngFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug)) Then
                intTyp = Settings.PositionTyp.Fahrzeug
            ElseIf plngFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) _
                   And plngFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then
                intTyp = Settings.PositionTyp.Maschine
            End If

            SQLConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim SQLCommand As SqlCommand
            SQLConnection.Open()

            Dim datTempDatum As Date = pdatFehlzeitVon
            ' Both ends are inclusive, and weekends and holidays get no rows. Example: from a
            ' Friday to the next Tuesday with a holiday on Monday, rows are written for Friday and
            ' Tuesday only.
            While datTempDatum <= pdatFehlzeitBis
                If Microsoft.VisualBasic.Weekday(datTempDatum) <> FirstDayOfWeek.Saturday AndAlso Microsoft.VisualBasic.Weekday(datTempDatum) <> FirstDayOfWeek.Sunday _
                    AndAlso PlanBZPData.IsFeiertag(datTempDatum, "") = False Then
                    ' Every existing row of this FM_Index on the date is deleted first, whatever
                    ' its project, so afterwards the day holds exactly the one absence row.
                    strSql = "DELETE FROM Plan_Projektdaten WHERE FM_Index = " & plngFMIndex.ToString & " AND Datum = '" & datTempDatum.ToString("dd.MM.yyyy") & "'"
                    SQLCommand = New SqlCommand(strSql, SQLConnection)
                    SQLCommand.ExecuteNonQuery()

                    ' Each inserted row gets a fresh GUID. BZPGUID is left empty and Reparatur is
                    ' false.
                    strSql = "INSERT INTO Plan_Projektdaten (PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Reparatur, GUID, StdPrjIndex) " &
                             "VALUES('99999999', '" & datTempDatum.ToString("dd.MM.yyyy") & "', " & plngFMIndex.ToString & ", '', 3, 'false', " &
                             "'false', 'true', 'true', " & intTyp.ToString & ", '', 'false', " &
                             "'" & Guid.NewGuid.ToString() & "', " & pStdPrj.StdPrjIndex.ToString & ")"
                    SQLCommand = New SqlCommand(strSql, SQLConnection)
                    SQLCommand.ExecuteNonQuery()
                End If
                datTempDatum = DateAdd(DateInterval.Day, 1, datTempDatum)
            End While
            ' The commands run one by one on the same connection. If one fails, the Catch stops
            ' the loop, and the days already processed stay written.
            SQLConnection.Close()
            SQLConnection = Nothing
        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
        Finally
            If SQLConnection IsNot Nothing Then SQLConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Books the absence pStdPrj (e.g. Urlaub) for the employee pstrNummer on every working day from Von to Bis (both
    ''' inclusive; Saturdays, Sundays and holidays are skipped): the day's planning of the employee is replaced by one
    ''' row on the standard project "99999999" with the text pstrBezeichnung. With pbolVorbelegung the day's preset
    ''' hours (Vorbelegung: summer/winter working time of the weekday) are booked as wage values of that day on
    ''' "99999999", on the standard project's wage type, else on the weekday's one.
    ''' </summary>
    Public Shared Sub InsertFehlzeitMitarbeiter(ByVal pStdPrj As DataObjects.DataObjectProjektStandard,
                                                ByVal pdatFehlzeitVon As Date, ByVal pdatFehlzeitBis As Date,
                                                ByVal pstrNummer As String, ByVal pstrBezeichnung As String, ByVal pbolVorbelegung As Boolean)
        Try
            ' The employee is needed only for the wage-value row. When the Nummer is not in
            ' AppSettings.MitarbeiterAll, the planning rows are still replaced, but no
            ' Nachka_Lohnwerte rows are written.
            Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.MitarbeiterAll.Find(Function(fc) fc.Nummer = pstrNummer)
            Using objCon As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                objCon.Open()
                ' Truncating both ends to .Date makes the range inclusive whatever time of day Von
                ' and Bis carry.
                Dim datTempDatum As Date = pdatFehlzeitVon.Date
                While datTempDatum <= pdatFehlzeitBis.Date
                    If Microsoft.VisualBasic.Weekday(datTempDatum) <> FirstDayOfWeek.Saturday AndAlso Microsoft.VisualBasic.Weekday(datTempDatum) <> FirstDayOfWeek.Sunday _
                        AndAlso PlanBZPData.IsFeiertag(datTempDatum, "") = False Then
                        ' Removes all of the employee's planning rows for that date on any project
                        ' before the absence row is added.
                        Using objCmd As New SqlCommand("DELETE FROM Plan_Projektdaten WHERE Nummer = @Nummer AND Datum = @Datum", objCon)
                            objCmd.Parameters.AddWithValue("@Nummer", pstrNummer)
                            objCmd.Parameters.AddWithValue("@Datum", datTempDatum)
                            objCmd.ExecuteNonQuery()
                        End Using
                        Using objCmd As New SqlCommand("INSERT INTO Plan_Projektdaten (PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur, GUID, StdPrjIndex) " &
                                                       "VALUES ('99999999', @Datum, 0, @Nummer, 3, 0, 0, 1, 1, '0', '', @Bezeichnung, 0, @GUID, @StdPrjIndex)", objCon)
                            objCmd.Parameters.AddWithValue("@Datum", datTempDatum)
                            objCmd.Parameters.AddWithValue("@Nummer", pstrNummer)
                            objCmd.Parameters.AddWithValue("@Bezeichnung", If(pstrBezeichnung, String.Empty))
                            objCmd.Parameters.AddWithValue("@GUID", Guid.NewGuid.ToString)
                            objCmd.Parameters.AddWithValue("@StdPrjIndex", pStdPrj.StdPrjIndex)
                            objCmd.ExecuteNonQuery()
                        End Using
                        If pbolVorbelegung AndAlso Not IsNothing(objMitarbeiter) Then
                            ' The wage types are built for this date. The first one with Stunden >
                            ' 0 supplies the hours, and a day where none has hours gets no wage
                            ' value. Example: if the day's list holds type A with 8 hours and the
                            ' standard project's LA_Nummer matches type B, the row gets B's
                            ' RecordNr with 8 hours; without a match on B, A's RecordNr is used.
                            Dim lisLohnarten As List(Of DataObjectLohnart) = DataObjectLohnart.GetNewLohnartenInstance(True, False, datTempDatum)
                            Dim objLohnartTag As DataObjectLohnart = lisLohnarten.Find(Function(fc) fc.Stunden > 0)
                            If Not IsNothing(objLohnartTag) Then
                                Dim objLohnart As DataObjectLohnart = If(lisLohnarten.Find(Function(fc) fc.Nummer = pStdPrj.LA_Nummer), objLohnartTag)
                                Using objCmd As New SqlCommand("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1, Reparatur) " &
                                                               "VALUES (@Datum, '99999999', @MitarbeiterRecNr, @LohnartRecNr, @Stunden, 0)", objCon)
                                    objCmd.Parameters.AddWithValue("@Datum", datTempDatum)
                                    objCmd.Parameters.AddWithValue("@MitarbeiterRecNr", objMitarbeiter.RecordNr)
                                    objCmd.Parameters.AddWithValue("@LohnartRecNr", objLohnart.RecordNr)
                                    objCmd.Parameters.AddWithValue("@Stunden", objLohnartTag.Stunden)
                                    objCmd.ExecuteNonQuery()
                                End Using
                            End If
                        End If
                    End If
                    datTempDatum = datTempDatum.AddDays(1)
                End While
            End Using
        Catch exc As Exception
            ' Any failure shows the dialog and stops the loop, and days already processed stay
            ' written. The Using blocks close the connection and commands on every path.
            CdMsgBox.ShowErr(exc, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

End Class
End Namespace
