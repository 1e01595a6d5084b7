' Part of ProjektData that deletes planning rows from SQL Server and reads master data: vehicles
' and machines, wage types, project types, absence entries, phase dates, and plans from the
' WinPlaner tables. Each query method opens its own SqlConnection from
' AppSettings.ConnectionString_SQLClient, fills a DataSet or runs a command, and closes the
' connection again. Readers map rows onto DataObjects lists and replace DBNull with defaults. On
' error they return an empty result instead of throwing. DeleteProjekt relies on PlanBZPData to
' refuse the delete while wage values are still booked, and GetArbeitsTagNachFeiertag relies on
' PlanBZPData.IsFeiertag. GetBauphaseMax and GetDataFahrzeugeWinPlanerProjektDatum read data
' already held in AppSettings rather than the database.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Media
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Common.VB
Imports Common.VB.Dialogs

Namespace BZPData
Partial Public Class ProjektData

#Region "Public"
    ''' <summary>
    ''' Deletes Plan_Projektdaten rows of one BZPGUID, narrowed by the flags and keys. With both
    ''' flags set, all rows of the GUID go. With only one flag set, the rows are chosen by Typ.
    ''' Otherwise a single resource is chosen by Nummer, or by FM_Index when Nummer is empty. When
    ''' neither key is given, no extra filter is added, so every row of the GUID is deleted. Errors
    ''' are shown in a message box and are not rethrown.
    ''' </summary>
    Public Shared Function DeleteResources(
          ByVal pstrBZPGUID As String,
          ByVal pbolDeleteMitarbeiterAll As Boolean,
          ByVal pbolDeleteFahrzeugeMaschinenAll As Boolean,
          ByVal pstrNummer As String,
          ByVal pintFMIndex As Integer)
        Dim intRecordsAffected As Integer = 0
        Dim objConnection As SqlConnection = Nothing
        Try

            objConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            objConnection.Open()
            Dim objCommand As New SqlCommand()
            objCommand.Connection = objConnection

            Dim strSql As String

            ' Remove bzp positions from bzpGUID
            strSql = "DELETE FROM Plan_Projektdaten WHERE BZPGUID = @BZPGUID"
            ' The GUID parameter is bound in every case, because each variant of the statement
            ' starts from this WHERE clause and only appends AND conditions to it.
            objCommand.Parameters.AddWithValue("@BZPGUID", pstrBZPGUID)

            If pbolDeleteMitarbeiterAll AndAlso pbolDeleteFahrzeugeMaschinenAll Then
                ' alles löschen
            Else
                If pbolDeleteMitarbeiterAll Then
                    ' alle Mitarbeiter löschen
                    strSql &= " AND Typ = @Typ"
                    ' The parameter is bound to intRecordsAffected, which is still 0 before the
                    ' command runs, so the filter compares Typ with 0.
                    objCommand.Parameters.AddWithValue("@Typ", intRecordsAffected)
                ElseIf pbolDeleteFahrzeugeMaschinenAll Then
                    ' alle Fahrzeuge und Maschinen löschen
                    strSql &= " AND Typ <> @Typ"
                    ' The parameter again carries the initial 0, so this branch removes every row
                    ' whose Typ differs from the one matched by the branch above.
                    objCommand.Parameters.AddWithValue("@Typ", intRecordsAffected)
                Else
                    ' Nummer takes priority over FM_Index: when both are given, only the Nummer
                    ' condition is used.
                    If Not String.IsNullOrEmpty(pstrNummer) Then
                        ' einzelnen Ressource löschen
                        strSql &= " AND Nummer = @Nummer"
                        objCommand.Parameters.AddWithValue("@Nummer", pstrNummer)
                    ElseIf pintFMIndex > 0 Then
                        ' einzelnen Ressource löschen
                        strSql &= " AND FM_Index = @FM_Index"
                        objCommand.Parameters.AddWithValue("@FM_Index", pintFMIndex)
                    End If
                End If
            End If

            objCommand.CommandText = strSql
            ' The statement text is assigned only here, after all conditions are appended, so it
            ' always matches the parameters added above.
            intRecordsAffected = objCommand.ExecuteNonQuery()

            objConnection.Close()
            objConnection = Nothing


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes a project's header, construction phases and planning data, each step switched by its
    ''' own flag, and returns True when every requested DELETE ran. When the header is to be
    ''' deleted, the method first refuses (returns False with a message) if wage values are booked
    ''' on the project in the post-calculation. Phases or data alone can therefore be deleted
    ''' without that check.
    ''' </summary>
    Public Shared Function DeleteProjekt(ByVal pstrPrjNr As String,
                                         ByVal pbolReparatur As Boolean, Optional pbolDeleteProjekt As Boolean = True,
                                         Optional pbolDeleteBauphasen As Boolean = True, Optional pbolDeleteProjektdaten As Boolean = True) As Boolean

        Dim intRecordsAffected As Integer = 0
        Dim objConnection As SqlConnection = Nothing
        Try
            If pbolDeleteProjekt Then
                Dim strError As String = String.Empty
                ' Loads the booked wage values for this project and repair flag. A non-empty
                ' strError counts as failure even if a DataSet came back.
                Dim ds As DataSet = PlanBZPData.GetDataLohnwerteZeitraum(Nothing, Nothing, strError, pstrPrjNr, pbolReparatur, Nothing)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strMsg0 As String = "Fehler beim Einlesen der Lohnwerte."
                    CdMsgBox.ShowMsg(strMsg0, "Fehlermeldung", strMsg0 & vbCrLf & vbCrLf & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Hand, MessageBoxResult.None)
                    Return False
                End If

                Dim listLohnwerteDistinctDays As New List(Of DateTime)

                For Each dr1 As DataRow In ds.Tables(0).Rows
                    ' Rows whose Datum cannot be read as a date yield no value and are left out of
                    ' the list.
                    Dim datDate As Nullable(Of Date) = Common.VB.Classes.DataAccess.CDate(dr1("Datum"))

                    If datDate.HasValue Then
                        listLohnwerteDistinctDays.Add(datDate.Value)
                    End If

                Next

                ' Makes the dates unique and sorted. For example, rows dated 03.05, 01.05 and
                ' 03.05 become 01.05, 03.05.
                Dim query = (From dat As DateTime In listLohnwerteDistinctDays
                             Distinct
                             Order By dat).ToList

                listLohnwerteDistinctDays = query

                If listLohnwerteDistinctDays.Count > 0 Then
                    Dim strMsg1 As String = "Auf das Projekt: " & pstrPrjNr & " wurden an folgenden Tagen Lohnwerte in der Nachkalkulation verbucht:" & vbCrLf
                    For intIndex As Integer = 0 To listLohnwerteDistinctDays.Count - 1
                        ' At most MaxColorIndex dates are listed; after that a single "further
                        ' days" line closes the list so the message stays short.
                        If intIndex >= MaxColorIndex Then
                            strMsg1 &= "und an weiteren Tagen..." & vbCrLf
                            Exit For
                        End If
                        strMsg1 &= listLohnwerteDistinctDays(intIndex).ToString("dd.MM.yyyy") & vbCrLf

                    Next
                    strMsg1 &= "Löschen Sie zunächst die Lohnwerte in der Nachkalkulation."
                    MessageBox.Show(strMsg1, "Prüfe Daten aus der Nachkalkulation...", MessageBoxButton.OK, MessageBoxImage.Information)
                    Return False
                End If
            End If

            objConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            objConnection.Open()

            Dim SQL As String
            Dim objCmd As SqlCommand

            ' Each DELETE below runs as its own command on the same connection. If a later one
            ' throws, rows removed by earlier ones stay removed and the method returns False.
            If pbolDeleteProjekt Then
                ' delete Project
                SQL = "DELETE FROM Plan_BZP_Projekte WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur"
                objCmd = New SqlCommand(SQL, objConnection)
                objCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                ' Reparatur is passed as the text "True" or "False", which SQL Server converts to
                ' a bit value for the comparison.
                objCmd.Parameters.AddWithValue("@Reparatur", pbolReparatur.ToString())
                intRecordsAffected = objCmd.ExecuteNonQuery()
            End If

            If pbolDeleteBauphasen Then
                ' delete Bauphasen
                SQL = "DELETE FROM Plan_BZP_Bauphasen WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur"
                objCmd = New SqlCommand(SQL, objConnection)
                objCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                objCmd.Parameters.AddWithValue("@Reparatur", pbolReparatur.ToString())
                intRecordsAffected = objCmd.ExecuteNonQuery()
            End If

            If pbolDeleteProjektdaten Then
                ' delete ProjektDaten
                SQL = "DELETE FROM Plan_Projektdaten WHERE PrjNr = @PrjNr AND Reparatur = @Reparatur"
                objCmd = New SqlCommand(SQL, objConnection)
                objCmd.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                objCmd.Parameters.AddWithValue("@Reparatur", pbolReparatur.ToString())
                intRecordsAffected = objCmd.ExecuteNonQuery()
            End If

            objConnection.Close()
            objConnection = Nothing

            Return True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Returns the first working day after the given date, walking forward one day at a time and
    ''' skipping Saturdays, Sundays and days PlanBZPData.IsFeiertag reports. The given date itself
    ''' is never returned. For example, a holiday on a Friday goes to Saturday and Sunday, which are
    ''' skipped, and returns Monday unless Monday is also a holiday. After an error is shown, the
    ''' function yields the default Date.
    ''' </summary>
    Public Shared Function GetArbeitsTagNachFeiertag(ByVal pdatFeiertag As Date) As Date
        Try

            Dim datArbeitstag As Date = pdatFeiertag

            Do While True
                datArbeitstag = DateAdd(DateInterval.Day, 1, datArbeitstag)

                ' With FirstDayOfWeek.Sunday, Weekday numbers Sunday as 1 and Saturday as 7, the
                ' same values as vbSunday and vbSaturday.
                If (Weekday(datArbeitstag, FirstDayOfWeek.Sunday) = vbSaturday Or Weekday(datArbeitstag, FirstDayOfWeek.Sunday) = vbSunday) Then
                    ' Saturday or Sunday
                    Continue Do

                End If

                If Not PlanBZPData.IsFeiertag(datArbeitstag) Then
                    Return datArbeitstag
                End If
            Loop

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Returns the earliest (pbolBauphaseErste True) or latest phase start date across all
    ''' projects, or within one PrjNr when given. pbolHasResult reports whether a date was found.
    ''' Repair and non-repair phases of the PrjNr are both counted, since Reparatur is not filtered.
    ''' </summary>
    Public Shared Function GetDataBauphaseErsteLetzte(ByVal pbolBauphaseErste As Boolean, ByRef pbolHasResult As Boolean, Optional pstrPrjNr As String = Nothing) As Date
        Dim ds As New DataSet
        Dim sql As String = ""
        pbolHasResult = True

        If pbolBauphaseErste Then
            sql = "SELECT MIN(Beginn) as BauphaseDatum FROM Plan_BZP_Bauphasen"
        Else
            sql = "SELECT MAX(Beginn) as BauphaseDatum FROM Plan_BZP_Bauphasen"
        End If

        If Not IsNothing(pstrPrjNr) Then
            sql += " WHERE PrjNr = @PrjNr"
        End If

        Dim objConnection As SqlConnection = Nothing
        Try
            objConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(sql, objConnection)
            If Not IsNothing(pstrPrjNr) Then objCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
            Dim da As New SqlDataAdapter
            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            ' MIN or MAX without GROUP BY always yields one row, even when no phase matches. Its
            ' value is then DBNull, CDate throws, and the catch below sets pbolHasResult to False
            ' and returns the default Date.
            If ds.Tables(0).Rows.Count > 0 Then
                pbolHasResult = True
                Return CDate(ds.Tables(0).Rows(0).Item("BauphaseDatum"))
            Else
                pbolHasResult = False
                Return Nothing
            End If
        Catch ex As Exception
            pbolHasResult = False
            Return Nothing
        Finally
            If objConnection IsNot Nothing Then objConnection.Dispose()
        End Try
    End Function


    ''' <summary>
    ''' Lists vehicles (pbolFahrzeug True) or machines, chosen by an FM_Index range instead of a
    ''' type column, sorted by Bezeichnung. By default only entries with Anzeigen set are returned.
    ''' Any error yields an empty list.
    ''' </summary>
    Public Shared Function GetDataFahrzeugeMaschinen(ByVal pbolFahrzeug As Boolean, Optional ByVal pbolAktiv As Boolean = True) As List(Of DataObjects.FahrzeugMaschine)
        Try
            Dim listFM As New List(Of DataObjects.FahrzeugMaschine)
            Dim ds As New DataSet
            Dim strSql As String

            Dim intTyp As ResourceTyp = If(pbolFahrzeug, ResourceTyp.Fahrzeug, ResourceTyp.Maschine)

            ' Vehicles and machines share one table and are told apart only by FM_Index.
            ' PlanBZPData supplies the inclusive bounds of each type's range.
            Dim intMinFMIndex As Integer = PlanBZPData.GetMinFMIndex(intTyp)
            Dim intMaxFMIndex As Integer = PlanBZPData.GetMaxFMIndex(intTyp)

            strSql = "SELECT * FROM Plan_Fahrzeuge_Maschinen WHERE (FM_Index >= " & intMinFMIndex.ToString() & "  AND FM_Index <= " & intMaxFMIndex.ToString() & ")"
            If pbolAktiv Then strSql &= " AND (Anzeigen = 'true')"
            strSql &= " ORDER BY Bezeichnung"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strSql, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            For Each dataRow As DataRow In ds.Tables(0).Rows
                Dim objFahrzeugMaschine As New DataObjects.FahrzeugMaschine
                objFahrzeugMaschine.FM_Index = CLng(dataRow.Item("FM_Index"))
                ' A DBNull Bezeichnung or FahrerNummer becomes an empty string, so consumers never
                ' see DBNull. Anzeigen is copied without such a check.
                objFahrzeugMaschine.Bezeichnung = If(IsDBNull(dataRow.Item("Bezeichnung")), String.Empty, dataRow.Item("Bezeichnung"))
                objFahrzeugMaschine.Anzeigen = dataRow.Item("Anzeigen")
                objFahrzeugMaschine.FahrerNummer = If(IsDBNull(dataRow.Item("FahrerNummer")), String.Empty, dataRow.Item("FahrerNummer"))
                listFM.Add(objFahrzeugMaschine)
            Next

            Return listFM

        Catch ex As Exception
            Return New List(Of DataObjects.FahrzeugMaschine)
        Finally

        End Try

    End Function

    ''' <summary>
    ''' Reads all wage types ordered by Nummer into Lohnart objects. DBNull text becomes an empty
    ''' string and a DBNull StundenNichtRechnen becomes False. Any error yields an empty list.
    ''' </summary>
    Public Shared Function GetDataLohnarten() As List(Of DataObjects.Lohnart)
        Try
            Dim listLohnart As New List(Of DataObjects.Lohnart)
            Dim ds As New DataSet
            Dim strSql As String = "SELECT RecordNr, Nummer, Bezeichnung, StundenNichtRechnen FROM Nachka_Lohnarten ORDER BY Nummer"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strSql, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            For Each dataRow As DataRow In ds.Tables(0).Rows
                Dim objLohnart As New DataObjects.Lohnart
                objLohnart.RecordNr = CInt(dataRow.Item("RecordNr"))
                objLohnart.Nummer = CType(IIf(IsDBNull(dataRow.Item("Nummer")), String.Empty, dataRow.Item("Nummer")), String)
                objLohnart.Bezeichnung = CType(IIf(IsDBNull(dataRow.Item("Bezeichnung")), String.Empty, dataRow.Item("Bezeichnung")), String)
                objLohnart.StundenNichtRechnen = CType(IIf(IsDBNull(dataRow.Item("StundenNichtRechnen")), False, dataRow.Item("StundenNichtRechnen")), Boolean)
                listLohnart.Add(objLohnart)
            Next

            Return listLohnart

        Catch ex As Exception
            Return New List(Of DataObjects.Lohnart)
        End Try

    End Function

    ''' <summary>
    ''' Reads the project types ordered by Bezeichnung, turning the stored Farbe text into a WPF
    ''' Color and a matching SolidColorBrush. Any error yields an empty list.
    ''' </summary>
    Public Shared Function GetDataProjektArten() As List(Of DataObjects.ProjektArt)
        Try
            Dim listProjektArten As New List(Of DataObjects.ProjektArt)
            Dim ds As New DataSet
            Dim strSql As String = "SELECT PA_Index, Bezeichnung, Farbe FROM Projek_Arten ORDER BY Bezeichnung"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strSql, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            For Each dataRow As DataRow In ds.Tables(0).Rows
                Dim objProjektArt As New DataObjects.ProjektArt
                objProjektArt.PA_Index = dataRow.Item("PA_Index")

                objProjektArt.Bezeichnung = dataRow.Item("Bezeichnung")

                ' Orange is the fallback when Farbe is DBNull. It is set first so the object is
                ' complete even without a stored colour.
                objProjektArt.MediaColor = Colors.Orange
                objProjektArt.MediaBrush = New SolidColorBrush(Colors.Orange)
                If Not IsDBNull(dataRow.Item("Farbe")) Then
                    ' ColorConverter accepts the formats WPF colour strings use, such as named
                    ' colours or #RRGGBB. Text it cannot parse throws, and the whole result then
                    ' becomes an empty list.
                    objProjektArt.MediaColor = CType(ColorConverter.ConvertFromString(dataRow.Item("Farbe")), Color)
                    objProjektArt.MediaBrush = New SolidColorBrush(objProjektArt.MediaColor)
                End If

                listProjektArten.Add(objProjektArt)
            Next

            Return listProjektArten

        Catch ex As Exception
            Return New List(Of DataObjects.ProjektArt)
        End Try

    End Function

    ''' <summary>
    ''' Returns planning entries in the inclusive date range that point to a standard project
    ''' (StdPrjIndex set), joined with the employee name and the standard project's description.
    ''' Because both joins are INNER, entries without a matching employee or standard project are
    ''' left out. On error, the returned DataSet has no tables, so callers must check Tables.Count
    ''' before using Tables(0).
    ''' </summary>
    Public Shared Function GetDataProjektdatenZeitraumFehlzeiten(ByVal pdatZeitraumVon As Date, ByVal pdatZeitraumBis As Date) As DataSet
        Dim strSql As String = String.Empty
        Try
            Dim ds As New DataSet
            strSql = "SELECT Plan_Projektdaten.Datum, Plan_Projektdaten.Nummer, Plan_Projektdaten.StdPrjIndex, SMitarb_Stammdaten.Name1, Plan_BZP_ProjekteStandard.Bezeichnung " &
                     "FROM Plan_Projektdaten INNER JOIN Plan_BZP_ProjekteStandard ON Plan_Projektdaten.StdPrjIndex = Plan_BZP_ProjekteStandard.StdPrjIndex " &
                     "INNER JOIN SMitarb_Stammdaten ON Plan_Projektdaten.Nummer = SMitarb_Stammdaten.Nummer " &
                     "WHERE (Plan_Projektdaten.Datum >= '" & pdatZeitraumVon.ToString("dd.MM.yyyy") & "' AND Plan_Projektdaten.Datum <= '" & pdatZeitraumBis.ToString("dd.MM.yyyy") & "') " &
                     "AND (NOT (Plan_Projektdaten.StdPrjIndex IS NULL))"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strSql, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            Dim intRecordsAffected As Integer = da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            Return ds

        Catch ex As Exception
            Return New DataSet
        End Try

    End Function

    ' Private Functions
    Private Shared Function GetFeiertageXMLFilePath(ByVal pstrNKZ) As String
        ' The setting is joined to "Feiertage" directly, with no separator added between them.
        Dim strFolderPath As String = AppSettings.WinBZPPathServer & "Feiertage"
        ' Resolves the holiday XML file for a country: the file name ends in the lower-case ISO
        ' code, with "DE" used when no code is found. For example, code "AT" gives
        ' Feiertage.xml.at. If that file does not exist, the .de file is returned without checking
        ' that it exists.
        Dim strNKZ As String = Common.VB.Classes.Laenderkennung.NKZToISOCode(pstrNKZ, False)

        If String.IsNullOrEmpty(strNKZ) Then strNKZ = "DE"

        Dim strXmlFilePath = strFolderPath + "\Feiertage.xml." + strNKZ.ToLower()

        If Not IO.File.Exists(strXmlFilePath) Then strXmlFilePath = strFolderPath + "\Feiertage.xml.de"

        Return strXmlFilePath
    End Function

    ''' <summary>
    ''' Returns the highest phase number among the in-memory AppSettings.ProjektÜbersichtBauphasen
    ''' entries with this PrjNr and the same repair flag. No database is read. Returns 0 when no
    ''' phase matches, and after an error has been shown.
    ''' </summary>
    Public Shared Function GetBauphaseMax(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As Integer
        Try

            Dim iBauphase As Integer = 0
            For Each Bauphase As Bauphase In AppSettings.ProjektÜbersichtBauphasen
                If Bauphase.PrjNr = pstrPrjNr Then
                    ' The two alternatives together amount to Bauphase.Reparatur equalling
                    ' pbolReparatur.
                    If (pbolReparatur And Bauphase.Reparatur = True) Or (Not pbolReparatur And Bauphase.Reparatur = False) Then
                        If Bauphase.Bauphase > iBauphase Then
                            iBauphase = Bauphase.Bauphase
                        End If
                    End If
                End If
            Next

            Return iBauphase

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

        End Try

    End Function


#Region "WinPlaner"
    'WinPlan FahrzeugeMaschinen
    Public Shared Function GetDataFahrzeugeMaschinenWinPlaner() As DataSet
        ' Reads WinPlaner vehicle/machine assignments dated from six months before today onward,
        ' joined with project number, project name and vehicle name. strError holds the SQL text.
        ' On error, the DataSet is returned as far as it was filled.
        Dim datAbDatumBeruecksichtigen As Date = DateAdd(DateInterval.Month, -6, Date.Today)
        Dim strError As String = ""
        Dim ds As New DataSet
        Try

            strError = "SELECT Plan_Projekte.PR_Nummer, Plan_Projekte.Bezeichnung, Plan_Planung_FM.Datum, " &
              "Plan_Fahrzeuge_Maschinen.FM_Index, Plan_Fahrzeuge_Maschinen.Bezeichnung As FahrzeugMaschineBezeichnung " &
              "FROM Plan_Planung_FM INNER JOIN Plan_Projekte ON Plan_Planung_FM.PR_Index = Plan_Projekte.PR_Index " &
              "INNER JOIN Plan_Fahrzeuge_Maschinen ON Plan_Planung_FM.FM_Index = Plan_Fahrzeuge_Maschinen.FM_Index " &
              "WHERE (Plan_Planung_FM.Datum >= CONVERT(DATETIME, '" & datAbDatumBeruecksichtigen.ToString("yyyy-MM-dd") & "', 102))"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strError, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            Return ds

        Catch ex As Exception
            Return ds
        End Try

    End Function

    'WinPlan Mitarbeiter
    Public Shared Function GetDataMitarbeiterWinPlaner() As DataSet
        ' Same pattern as the vehicle query above, for WinPlaner employee assignments, with a
        ' twelve-month window and PR_Index and MA_Nummer added to the columns.
        Dim datAbDatumBeruecksichtigen As Date = DateAdd(DateInterval.Month, -12, Date.Today)
        Dim strError As String = ""
        Dim ds As New DataSet
        Try
            strError = "SELECT Plan_Projekte.PR_Nummer, Plan_Projekte.PR_Index, Plan_Projekte.Bezeichnung, Plan_Planung_Mitarbeiter.Datum, " &
              "Plan_Mitarbeiter.MA_Nummer, Plan_Mitarbeiter.Bezeichnung As MitarbeiterBezeichnung " &
              "FROM Plan_Planung_Mitarbeiter INNER JOIN Plan_Projekte ON Plan_Planung_Mitarbeiter.PR_Index = Plan_Projekte.PR_Index " &
              "INNER JOIN Plan_Mitarbeiter ON Plan_Planung_Mitarbeiter.MA_Index = Plan_Mitarbeiter.MA_Index " &
              "WHERE (Plan_Planung_Mitarbeiter.Datum >= CONVERT(DATETIME, '" & datAbDatumBeruecksichtigen.ToString("yyyy-MM-dd") & "', 102))"

            Dim objConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim objCmd As New SqlCommand(strError, objConnection)
            Dim da As New SqlDataAdapter

            objConnection.Open()
            da.SelectCommand = objCmd
            da.Fill(ds)
            objConnection.Close()
            objConnection = Nothing

            Return ds

        Catch ex As Exception
            Return ds
        End Try
    End Function

    ''' <summary>
    ''' Returns the FM_Index values, as strings, of the WinPlaner assignments for one project number
    ''' within an inclusive date range. It filters the DataSet cached in
    ''' AppSettings.FahrzeugeMaschinenZuordnungWinPlaner, which needs PR_Nummer, Datum and FM_Index
    ''' columns. A machine planned on several days in the range appears once per day. Any error
    ''' yields the values collected so far.
    ''' </summary>
    Public Shared Function GetDataFahrzeugeWinPlanerProjektDatum(ByVal pstrPrjNr As String, ByVal pdatVon As Date, ByVal pdatBis As Date) As List(Of String)
        Dim listFahrzeugMaschineJaNein As New List(Of String)
        Dim ds As DataSet = AppSettings.FahrzeugeMaschinenZuordnungWinPlaner
        'filter on PrjNr (WinPlaner PR_Nummer)
        Dim strSuchbegriff As String = "PR_Nummer = '" & Replace(pstrPrjNr, "'", "''") & "' AND (Datum >= '" & pdatVon & "' AND Datum <= '" & pdatBis & "')"

        Try

            ' An empty first table returns at once. A missing table or DataSet throws and ends in
            ' the catch, which returns the empty list.
            If ds.Tables(0).Rows.Count = 0 Then
                Return listFahrzeugMaschineJaNein
            End If

            Dim rows As DataRow() = ds.Tables(0).Select(strSuchbegriff)

            For Each row As DataRow In rows
                listFahrzeugMaschineJaNein.Add(row("FM_Index"))
            Next

            Return listFahrzeugMaschineJaNein

        Catch ex As Exception
            Return listFahrzeugMaschineJaNein
        End Try

    End Function
#End Region

#End Region


End Class

End Namespace
