' Builds the list of construction phases (Bauphase) for the project overview from SQL Server rows,
' and turns resource numbers into readable text. GetDataProjektÜbersicht reads project rows joined
' to their Bauphasen records. Where a group of rows still lacks a BZPGUID, it gives the group one,
' writes it back and inserts a starter Bauphasen record. It then merges all rows of each BZPGUID
' into one Bauphase with duration, staffing and effort, and widens the first and last dates of the
' matching project in AppSettings.ProjektAuswahl. The tooltip and name helpers fill in employee,
' vehicle and machine names from the master lists held in AppSettings.
Imports CommonPlanBZP.DataObjects
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Windows
Imports CommonPlanBZP.Classes
Imports AppSettings

Namespace BZPData
    Partial Public Class ProjektData

#Region "Public Functions"

        ''' <summary>
        ''' Get Projektdaten zur Darstellung in der ProjektÜbersicht
        ''' </summary>
        ''' <param name="prefstrErrorText">Fehlertext bei Rückgabe von 0</param>
        ''' <returns>Collection mit Bauphasendaten für die Projektübersicht</returns>
        ''' <remarks></remarks>
        Public Shared Function GetDataProjektÜbersicht(ByRef prefstrErrorText As String) As List(Of Bauphase)

            ' The connection is opened only after the Bauphasen GUID list has been read; the
            ' Finally block closes it on both the success and the failure path.
            Dim ObjektSqlConnection As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim strSql As String = String.Empty
            Dim lstBauphasen As New List(Of Bauphase)
            ' The error text is cleared first, so an empty string means success; on failure it
            ' holds the message and the returned list is empty.
            prefstrErrorText = ""

            Try

                '' lese BZPGuid in Tabelle Plan_BZP_Bauphasen
                Dim lstBZPGuidBauphasen As List(Of Bauphase) = GetDataBauphasenBZPGUID()

                ObjektSqlConnection.Open()

                Dim ObjektDataSet As DataSet = New DataSet
                ' Only rows of Typ 0 are read, dated on or after the cut-off date and with PrjNr
                ' other than '99999999'. The LEFT OUTER JOIN keeps project rows without a
                ' Bauphasen record and leaves those columns NULL. ORDER BY Datum supplies the date
                ' order that the begin/end dates and the tooltip headers below depend on.
                strSql = "SELECT Plan_Projektdaten.BZPGUID, Plan_Projektdaten.GUID, Plan_Projektdaten.PrjNr, Plan_Projektdaten.Reparatur, Plan_Projektdaten.Datum, Plan_Projektdaten.Typ, Plan_Projektdaten.Nummer, Plan_BZP_Bauphasen.Bauphase, Plan_BZP_Bauphasen.VorgängerBauphase, Plan_BZP_Bauphasen.MitarbeiterAnzahl, Plan_BZP_Bauphasen.Bezeichnung, Plan_BZP_Bauphasen.Bemerkung, Plan_BZP_Bauphasen.Fremdleistung, Plan_BZP_Bauphasen.PA_Index, Plan_BZP_Bauphasen.KO_Index, Plan_BZP_Bauphasen.UnterbrechungGUID, Plan_BZP_Bauphasen.SamstagArbeit, Plan_BZP_Bauphasen.Verzug, Plan_BZP_Bauphasen.ArbeitsStd, Plan_BZP_Bauphasen.Gerüst FROM Plan_Projektdaten LEFT OUTER JOIN Plan_BZP_Bauphasen ON Plan_Projektdaten.BZPGUID = Plan_BZP_Bauphasen.BZPGUID WHERE (Plan_Projektdaten.PrjNr <> '99999999') AND (Plan_Projektdaten.Datum >= @Stichtag) AND (Plan_Projektdaten.Typ = 0) ORDER BY Plan_Projektdaten.Datum"
                Dim ObjektSqlCommand As SqlCommand = New SqlCommand(strSql, ObjektSqlConnection)
                ' The cut-off date is passed as text in dd.MM.yyyy form, not as a Date value.
                ObjektSqlCommand.Parameters.AddWithValue("@Stichtag", AppSettings.StichtagRückwirkend.ToString("dd.MM.yyyy"))
                Dim SqlDataAdapter As New SqlDataAdapter(ObjektSqlCommand)
                Dim intRecordsAffected As Integer = SqlDataAdapter.Fill(ObjektDataSet)

                Dim intColorPickerIndex As Integer = 0
                ' Each row is either the first one seen for its BZPGUID, which builds a Bauphase,
                ' or a later one that was already merged into that Bauphase and falls into the
                ' empty Else at the end.
                For Each RowView As DataRow In ObjektDataSet.Tables(0).Rows

                    With RowView

                        '' Farbindex zeilenweise fortschreiben
                        intColorPickerIndex += 1
                        ' The color index advances per row read, not per phase. With MaxColorIndex
                        ' 3 and phases starting at rows 1, 2 and 5, the phases get colors 1, 2 and
                        ' 2.
                        If intColorPickerIndex > MaxColorIndex Then intColorPickerIndex = 1

                        '' in der Bauphase schon eingegeben -> diese Daten nehmen
                        Dim strBZPGUID As String = String.Empty

                        ' A BZPGUID counts only when it is neither DBNull nor empty; otherwise the
                        ' row is treated as unassigned below.
                        If Not IsDBNull(RowView("BZPGUID")) Then

                            If Not String.IsNullOrEmpty(RowView("BZPGUID")) Then strBZPGUID = RowView("BZPGUID").ToString

                        End If

                        '' prüfe auf gültigen Bauphasen-Datensatz
                        Dim objBauphase As Bauphase
                        ' Stays empty for rows that already had a BZPGUID. For unassigned rows it
                        ' widens the later merge Select, so rows of the same date, PrjNr and
                        ' Reparatur that still have no BZPGUID join the same phase.
                        Dim strGruppenFilter As String = String.Empty

                        If String.IsNullOrEmpty(strBZPGUID) Then

                            ' Datum, PrjNr and Reparatur are converted without DBNull checks, so
                            ' they must be filled for any row that has no BZPGUID.
                            Dim dtmBZPDatum As Date = CDate(RowView("Datum"))
                            Dim strPrjNr As String = CStr(RowView("PrjNr"))
                            Dim bolReparatur As Boolean = CBool(RowView("Reparatur"))
                            strGruppenFilter = " OR (Datum = '" & dtmBZPDatum.ToString("dd.MM.yyyy") & "' AND PrjNr = '" & strPrjNr & "' AND Reparatur = " & IIf(bolReparatur, "'TRUE'", "'FALSE'") & " AND (BZPGUID IS NULL OR BZPGUID = ''))"

                            '' Index für Datensatz wie bei den anderen suchen (Gruppe Datum und PrjNr)
                            Dim RowViewBauphasen() As DataRow = ObjektDataSet.Tables(0).Select("Datum = '" & dtmBZPDatum.ToString("dd.MM.yyyy") & "' AND PrjNr = '" & strPrjNr & "' AND Reparatur = " & IIf(bolReparatur, "'TRUE'", "'FALSE'") & " AND BZPGUID IS NOT NULL AND BZPGUID <> ''")

                            ' All rows of one date, PrjNr and Reparatur share one BZPGUID. The
                            ' GUID of an already assigned row in that group is reused, and a new
                            ' GUID is created only when none exists.
                            If RowViewBauphasen.Length = 0 Then

                                strBZPGUID = Guid.NewGuid.ToString

                            Else

                                strBZPGUID = CStr(RowViewBauphasen(0).Item("BZPGUID"))

                            End If

                            '' BZPGUID in Projektdaten nachtragen
                            RowView.Item("BZPGUID") = strBZPGUID

                            ' Together with the in-memory write just above, this keeps database
                            ' and DataSet in step. The in-memory value is what lets the next
                            ' unassigned row of the group find this GUID through the Select
                            ' instead of creating another one.
                            Dim ObjektSqlCommand1 As SqlCommand = New SqlCommand("UPDATE Plan_Projektdaten SET BZPGUID = @BZPGUID WHERE GUID = @GUID", ObjektSqlConnection)
                            ObjektSqlCommand1.Parameters.AddWithValue("@BZPGUID", strBZPGUID)
                            ObjektSqlCommand1.Parameters.AddWithValue("@GUID", RowView("GUID").ToString)
                            intRecordsAffected = ObjektSqlCommand1.ExecuteNonQuery()

                            '' wenn es noch keinen Bauphasenindex gibt, einen anlegen
                            '' prüfe auf Existenz in Collection für ungeplante Bauphasen, wenn nicht Insert vornehmen
                            If IsNothing(lstBZPGuidBauphasen.Find(Function(objBp) objBp.BZPGUID = strBZPGUID)) Then

                                ' An insert happens only when the list from
                                ' GetDataBauphasenBZPGUID lacks this BZPGUID. The GUID is added to
                                ' that list afterwards so the other rows of the group do not
                                ' insert again. The label "Planer [yyMMdd-HH:mm]" becomes the
                                ' Bezeichnung of the new record.
                                Dim strBemerkung As String = "Planer [" & DateTime.Today.ToString("yyMMdd") & "-" & DateTime.Now.ToString("HH:mm") & "]"
                                Dim intBauphasenAnzahl As Integer = 1
                                Dim intBauphasenindex As Integer = 1
                                Dim RowViewBauphasenGruppe() As DataRow = ObjektDataSet.Tables(0).Select("PrjNr = '" & strPrjNr.Replace("'", "''") & "' AND Reparatur = " & IIf(bolReparatur, "'TRUE'", "'FALSE'") & " AND Datum = '" & dtmBZPDatum.ToString("dd.MM.yyyy") & "' AND Typ = 0")
                                ' The starter record uses Dauer 1 and takes its Mitarbeiteranzahl
                                ' from the number of rows in the group (same PrjNr, Reparatur,
                                ' date, Typ 0), so Aufwand equals that count. For example, three
                                ' resource rows on one day give Mitarbeiteranzahl 3, Dauer 1,
                                ' Aufwand 3.
                                intBauphasenAnzahl = RowViewBauphasenGruppe.Length
                                Dim strVorgängerBauphasenIndex As String = String.Empty
                                ' Appending twice and then cutting off the last separator gives
                                ' "9999;9999", which is stored as MitarbeiterNachkalk of the new
                                ' record.
                                For i As Integer = 1 To 2
                                    strVorgängerBauphasenIndex &= "9999;"
                                Next
                                strVorgängerBauphasenIndex = strVorgängerBauphasenIndex.Substring(0, strVorgängerBauphasenIndex.Length - 1)

                                ' Bauphase 1, predecessor 0, Verzug 0, PA_Index 0, KO_Index 0 and
                                ' SamstagArbeit FALSE are fixed in the statement. The rows already
                                ' loaded are not reread and still show NULL in these joined
                                ' columns, so the Bauphase built below falls back to matching
                                ' defaults.
                                strSql = "INSERT INTO Plan_BZP_Bauphasen (PrjNr, Bauphase, Bezeichnung, Dauer, Mitarbeiteranzahl, Aufwand, Beginn, VorgängerBauphase, Verzug, MitarbeiterNachkalk, Bemerkung, Reparatur, BZPGUID, PA_Index, SamstagArbeit, KO_Index) VALUES (@PrjNr, 1, @Bezeichnung, @Dauer, @Mitarbeiteranzahl, @Aufwand, @Beginn, 0, 0, @MitarbeiterNachkalk, '', @Reparatur, @BZPGUID, 0, 'FALSE', 0)"
                                Dim ObjektSqlCmd2 As SqlCommand = New SqlCommand(strSql, ObjektSqlConnection)
                                ObjektSqlCmd2.Parameters.AddWithValue("@PrjNr", strPrjNr)
                                ObjektSqlCmd2.Parameters.AddWithValue("@Bezeichnung", strBemerkung)
                                ObjektSqlCmd2.Parameters.AddWithValue("@Dauer", intBauphasenindex)
                                ObjektSqlCmd2.Parameters.AddWithValue("@Mitarbeiteranzahl", intBauphasenAnzahl)
                                ObjektSqlCmd2.Parameters.AddWithValue("@Aufwand", intBauphasenAnzahl * intBauphasenindex)
                                ' Beginn is sent as the culture-formatted string of 1 January
                                ' 2000, the same date that marks an unset project date further
                                ' down.
                                ObjektSqlCmd2.Parameters.AddWithValue("@Beginn", #1/1/2000#.ToString)
                                ObjektSqlCmd2.Parameters.AddWithValue("@MitarbeiterNachkalk", strVorgängerBauphasenIndex)
                                ObjektSqlCmd2.Parameters.AddWithValue("@Reparatur", bolReparatur)
                                ObjektSqlCmd2.Parameters.AddWithValue("@BZPGUID", strBZPGUID)

                                intRecordsAffected = ObjektSqlCmd2.ExecuteNonQuery()

                                '' für Vergleich in lstBZPBauphasen Datensatz zur Liste hinzufügen
                                lstBZPGuidBauphasen.Add(
                                    New Bauphase With {.BZPGUID = strBZPGUID
                                    })

                            End If

                        Else

                            ' Rows that came with a BZPGUID keep it and leave the group filter
                            ' empty, so only rows carrying that exact GUID are merged.
                            strBZPGUID = CStr(RowView.Item("BZPGUID"))

                        End If

                        '' prüfe, ob Bauphase (BZPGUID) schon geladen wurde
                        objBauphase = lstBauphasen.Find(Function(objBp) objBp.BZPGUID = strBZPGUID)
                        ' Only the first row seen for a BZPGUID builds a Bauphase. The current row
                        ' always carries that GUID in memory, so the merge Select returns at least
                        ' one row and the first element read below exists.
                        If IsNothing(objBauphase) Then

                            '' Bauphasendatensatz und Ressourcen-Datensätze zusammenführen
                            Dim RowViewBauphasen() As DataRow = ObjektDataSet.Tables(0).Select("BZPGUID = '" & strBZPGUID & "'" & strGruppenFilter)

                            Dim strTooltip As String = GetResourcenForToolTip(RowViewBauphasen)

                            '' Mitarbeiteranzahl, Dauer und Aufwand bestimmen
                            Dim dtmBauphaseBeginn As Date = CDate(RowViewBauphasen(0).Item("Datum"))
                            ' Begin and end come from the first and last merged rows, so they rely
                            ' on those rows arriving in the query's date order.
                            Dim dtmBauphaseEnde As Date = CDate(RowViewBauphasen(RowViewBauphasen.Length - 1).Item("Datum"))

                            ' Dauer counts working days from begin to end inclusive. The begin day
                            ' counts as 1, and each later day adds 1 unless PlanBZPData.IsFeiertag
                            ' reports a holiday or it is a Sunday; Saturdays add 1 only with
                            ' SamstagArbeit. Friday to Monday without holidays gives 2, or 3 with
                            ' Saturday work.
                            Dim intDauer As Integer = 1
                            Dim dtmDate As Date = dtmBauphaseBeginn

                            ' SamstagArbeit comes from the current row, the first of the phase; a
                            ' NULL from the LEFT JOIN counts as no Saturday work.
                            Dim bolSamstagArbeit As Boolean = CBool(IIf(IsDBNull(RowView("SamstagArbeit")), False, RowView("SamstagArbeit")))

                            Do While dtmDate < dtmBauphaseEnde
                                '' Samstags- und Feiertagsarbeit berücksichtigen
                                dtmDate = DateAdd(DateInterval.Day, 1, dtmDate)

                                Dim resDate As Date = dtmDate
                                Dim strFeiertag As String = ""

                                If Not PlanBZPData.IsFeiertag(resDate, strFeiertag) Then


                                    If Weekday(dtmDate, FirstDayOfWeek.Sunday) = vbSaturday Then

                                        If bolSamstagArbeit Then
                                            intDauer += 1
                                        End If

                                    ElseIf Weekday(dtmDate, FirstDayOfWeek.Sunday) = vbSunday Then

                                    Else
                                        intDauer += 1
                                    End If
                                End If
                            Loop

                            '' Initialisierung MitarbeiterAnzahl und Aufwand
                            Dim intMitarbeiterAnzahl As Integer = 1
                            Dim intAufwand As Integer = 0

                            ' Aufwand starts as the number of merged rows, one unit per resource
                            ' row and day.
                            If RowViewBauphasen.Length > 0 Then intAufwand = RowViewBauphasen.Length
                            Dim strMitarbeiterNachkalk As String = String.Empty

                            '' PrjNr und Reparatur der Bauphase
                            Dim strPrjNr1 As String = CStr(If(IsDBNull(RowView("PrjNr")), String.Empty, RowView("PrjNr")))
                            Dim bolReparatur1 As Boolean = Not IsDBNull(RowView("Reparatur")) AndAlso CBool(RowView("Reparatur"))
                            Dim bolGerüst As Boolean = Not IsDBNull(RowView("Gerüst")) AndAlso CBool(RowView("Gerüst"))

                            ' Staffing is Aufwand divided by Dauer, rounded up, and Aufwand is
                            ' then raised to staffing times Dauer. Five rows over 2 days give 5\2
                            ' = 2, plus one for the remainder, so 3 staff and Aufwand 6. Four rows
                            ' over 2 days stay at 2 staff and Aufwand 4. Dauer is at least 1, so
                            ' no division by zero occurs.
                            intMitarbeiterAnzahl = intAufwand \ intDauer
                            If (intAufwand / intDauer) Mod 1 > 0 Then
                                intMitarbeiterAnzahl += 1
                                ' nimm den ganzzahligen Wert vom Aufwand, Dauer bleibt, Mitarbeiter wird aufgerundet
                                intAufwand = intMitarbeiterAnzahl * intDauer
                            End If

                            Dim strVorgängerBauphaseBezeichnung As String = "-"
                            ' The predecessor's label is taken from a loaded row with the same
                            ' PrjNr and Reparatur whose Bauphase equals the predecessor number. It
                            ' stays "-" when the predecessor is NULL, 0 or not among the loaded
                            ' rows.
                            If Not IsDBNull(RowView("VorgängerBauphase")) Then
                                If RowView("VorgängerBauphase") > 0 Then
                                    Dim RowViewBauphasen1() As DataRow = ObjektDataSet.Tables(0).Select("PrjNr = '" & strPrjNr1.Replace("'", "''") & "' and Reparatur = " & IIf(bolReparatur1, "'TRUE'", "'FALSE'") & " and Bauphase = " & RowView("VorgängerBauphase").ToString)
                                    If RowViewBauphasen1.Count > 0 Then
                                        strVorgängerBauphaseBezeichnung = CStr(RowViewBauphasen1(0)("Bezeichnung"))
                                    End If
                                End If
                            End If

                            Dim strBauphasePrjNr As String = CStr(IIf(IsDBNull(RowView("PrjNr")), String.Empty, RowView("PrjNr")))

                            '' Sonderfall des Projekts
                            Dim objProjektSonderfall = AppSettings.ProjektAuswahl.Find(Function(objPa) objPa.PrjNr = strBauphasePrjNr AndAlso objPa.Reparatur = bolReparatur1)
                            Dim intBauphasenSonderfall As Integer = 0
                            ' Sonderfall comes from the entry in AppSettings.ProjektAuswahl with
                            ' the same PrjNr and Reparatur, and is 0 when there is no such entry.
                            If Not IsNothing(objProjektSonderfall) Then intBauphasenSonderfall = objProjektSonderfall.Sonderfall

                            Dim intVerzugTage As Integer = 0
                            If Not IsDBNull(RowView("Verzug")) Then intVerzugTage = CInt(RowView("Verzug"))

                            '' gesamthaft Bauphasendaten nach einem Merge von Bauphasendaten und Ressourceninfos neu zusammenstellen
                            Dim newBauphase As New Bauphase
                            With newBauphase
                                .PrjNr = strBauphasePrjNr
                                .Reparatur = bolReparatur1

                                ' NULL joined columns get defaults: Bauphase 1, predecessor 0, a
                                ' "Planer [yyMMdd-HH:mm]" label with the current time, an empty
                                ' remark and interruption GUID, no outside work, index values 0
                                ' and 0 working hours.
                                .Bauphase = CInt(IIf(IsDBNull(RowView("Bauphase")), 1, RowView("Bauphase")))
                                .VorgängerBauphase = CInt(IIf(IsDBNull(RowView("VorgängerBauphase")), 0, RowView("VorgängerBauphase")))
                                .Bezeichnung = CStr(IIf(IsDBNull(RowView("Bezeichnung")), "Planer [" & DateTime.Today.ToString("yyMMdd") & "-" & DateTime.Now.ToString("HH:mm") & "]", RowView("Bezeichnung")))
                                .Checked = False
                                .Dauer = intDauer
                                .MitarbeiterAnzahl = intMitarbeiterAnzahl
                                .Aufwand = intAufwand
                                .Beginn = dtmBauphaseBeginn
                                .Ende = dtmBauphaseEnde
                                .VorgängerBauphaseBezeichnung = strVorgängerBauphaseBezeichnung
                                .Verzug = intVerzugTage
                                .ToolTip = strTooltip
                                .Bemerkung = CStr(IIf(IsDBNull(RowView("Bemerkung")), String.Empty, RowView("Bemerkung")))
                                .UnterbrechungGUID = CStr(IIf(IsDBNull(RowView("UnterbrechungGUID")), "", RowView("UnterbrechungGUID")))
                                .ColorIndex = intColorPickerIndex
                                ' URL carries the BZPGUID as well.
                                .URL = strBZPGUID
                                .Fremdleistung = CBool(IIf(IsDBNull(RowView("Fremdleistung")), False, RowView("Fremdleistung")))
                                .SamstagArbeit = bolSamstagArbeit
                                ' MitarbeiterNachkalk is left empty here and is not read from the
                                ' database.
                                .MitarbeiterNachkalk = strMitarbeiterNachkalk
                                .PA_Index = CInt(IIf(IsDBNull(RowView("PA_Index")), 0, RowView("PA_Index")))
                                .Sonderfall = intBauphasenSonderfall
                                .KO_Index = CInt(IIf(IsDBNull(RowView("KO_Index")), 0, RowView("KO_Index")))
                                .BZPGUID = strBZPGUID
                                .Gerüst = bolGerüst
                                .ArbeitsStd = CDbl(IIf(IsDBNull(RowView("ArbeitsStd")), 0, RowView("ArbeitsStd")))
                            End With

                            ' The Bauphase is added before the project dates are touched;
                            ' PrjAktiviert keeps its default when the project is not in
                            ' ProjektAuswahl.
                            lstBauphasen.Add(newBauphase)

                            '' Projekttermine aktualisieren
                            Dim objProjekt = AppSettings.ProjektAuswahl.Find(Function(objPa) objPa.PrjNr = strBauphasePrjNr AndAlso objPa.Reparatur = bolReparatur1)
                            ' Each phase widens the project's overall date range in
                            ' AppSettings.ProjektAuswahl, where 1 January 2000 means a first or
                            ' last date not yet set. Phases are processed in date order, so the
                            ' first phase usually sets BauphaseFirst.
                            If Not IsNothing(objProjekt) Then

                                '' wenn 1.Termin noch nicht bestimmt, gleich Startdatum von Bauphase nehmen
                                If objProjekt.BauphaseFirst = #1/1/2000# Then

                                    objProjekt.BauphaseFirst = dtmBauphaseBeginn

                                Else    ' ansonsten, wenn Startdatum von Bauphase früher war als 1.Termin

                                    If dtmBauphaseBeginn < objProjekt.BauphaseFirst Then

                                        objProjekt.BauphaseFirst = dtmBauphaseBeginn

                                    End If

                                End If

                                '' wenn letzter Termin noch nicht bestimmt, Ende der Bauphase nehmen
                                If objProjekt.BauphaseLast = #1/1/2000# Then

                                    objProjekt.BauphaseLast = dtmBauphaseEnde

                                Else    '' errechne spätestes Auftragsende

                                    ' Once a last date exists, the candidate is the end computed
                                    ' by DateTimeFunctions.DateBauphaseEnde from begin, Dauer and
                                    ' Saturday work, not the last row's date that was used for the
                                    ' first assignment.
                                    Dim dtmAuftragsende As Date = DateTimeFunctions.DateBauphaseEnde(dtmBauphaseBeginn, intDauer, bolSamstagArbeit)

                                    '' wenn dtmAuftragsende größer als l. Termin, neuer l. Termin
                                    If dtmAuftragsende > objProjekt.BauphaseLast Then

                                        objProjekt.BauphaseLast = dtmAuftragsende

                                    End If

                                End If

                                '' Projekt aktiviert
                                newBauphase.PrjAktiviert = objProjekt.Aktiviert
                            End If

                        Else

                        End If

                    End With

                Next

                Return lstBauphasen

            Catch ex As Exception

                ' Any failure, including one in the update or insert statements, yields an empty
                ' list and the message in the error text. Statements already executed stay
                ' applied, since each one runs on its own.
                prefstrErrorText = Common.VB.Classes.ErrorHelper.GetErrMsg(ex, False)

                '' Rückgabedaten löschen
                Return New List(Of Bauphase)

            Finally

                ' The connection is closed only if it is still open, on both the success and the
                ' failure path.
                If ObjektSqlConnection.State = ConnectionState.Open Then

                    ObjektSqlConnection.Close()
                    ObjektSqlConnection = Nothing

                End If

            End Try

        End Function

        ''' <summary>
        ''' Builds multi-line tooltip text from a phase's rows, which must be in ascending date
        ''' order. Each new date opens a header with weekday and dd.MM.yy, followed by one line per
        ''' employee, vehicle or machine.
        ''' </summary>
        Public Shared Function GetResourcenForToolTip(pRows() As DataRow) As String

            Dim strResult As String = String.Empty
            '' Initialisierung: aktuelles Datum
            Dim dtmBpDate As Date = New Date(2000, 1, 1)
            ' dtmVpDate holds the date whose rows with Nummer 9999 have already been counted, so
            ' their count line appears only once per date.
            Dim dtmVpDate As Date = New Date(2000, 1, 1)
            ' When the text passes 1000 characters, "und weitere..." is appended and the remaining
            ' rows are skipped, so the result can run slightly over the limit.
            Dim intMaxMaTooltipLength As Integer = 1000
            Try

                For Each objRow As DataRow In pRows

                    ' The start value of 1 January 2000 means the first row dated later opens the
                    ' first header; a row with the same date as the one before adds no header.
                    If objRow.Item("Datum") > dtmBpDate Then

                        '' neues Datum
                        dtmBpDate = objRow.Item("Datum")
                        strResult &= vbCrLf & DateTimeFunctions.GetWochentag(dtmBpDate, False) & ", " & dtmBpDate.ToString("dd.MM.yy") & ":" & vbCrLf

                    End If

                    If Not IsDBNull(objRow("Typ")) Then

                        ' Rows with DBNull Typ add nothing; other values are matched against the
                        ' ResourceTyp members.
                        Select Case objRow("Typ")

                            '' Mitarbeiter
                            Case ResourceTyp.Mitarbeiter

                                ' Rows with Nummer 9999 are not named. At the first such row of a
                                ' date, every row of that date with Nummer 9999 is counted across
                                ' the whole array, so three of them on one day give a single "3
                                ' Vorplanungsmitarbeiter" line.
                                If objRow("Nummer").ToString() <> "9999" Then

                                    Dim strName As String = GetMitarbeiterNameFromPersNr(CStr(objRow("Nummer")))
                                    strResult &= strName & vbCrLf

                                Else
                                    If dtmBpDate <> dtmVpDate Then
                                        dtmVpDate = dtmBpDate
                                        Dim intVpAnzahl As Integer = 0
                                        For Each objRow1 As DataRow In pRows
                                            If objRow1("Datum") = dtmBpDate AndAlso objRow1("Nummer") = "9999" Then
                                                intVpAnzahl += 1
                                            End If
                                        Next
                                        strResult &= intVpAnzahl.ToString & " Vorplanungsmitarbeiter" & vbCrLf
                                    End If
                                End If

                            '' Fahrzeug
                            Case ResourceTyp.Fahrzeug

                                ' Vehicles and machines are named through the FM_Index column; an
                                ' index missing from the master list adds no line.
                                Dim strFahrzeug As String = GetFahrzeugBezeichnungFromFMIndex(CInt(objRow("FM_Index")))
                                If Not IsNothing(strFahrzeug) Then
                                    strResult &= strFahrzeug & vbCrLf
                                End If

                            Case ResourceTyp.Maschine

                                Dim strMaschine As String = GetMaschineBezeichnungFromFMIndex(CInt(objRow("FM_Index")))
                                If Not IsNothing(strMaschine) Then
                                    strResult &= strMaschine & vbCrLf
                                End If

                        End Select

                    End If

                    If strResult.Length > intMaxMaTooltipLength Then
                        strResult &= vbCrLf & "und weitere..."
                        Exit For
                    End If

                Next

                Return strResult

            Catch ex As Exception

                ' Errors are shown in a message box and an empty tooltip is returned instead of
                ' passing the exception on.
                MessageBox.Show("Fehler: " & ex.Message & " in Modul:DataObjects.GetResourcenForToolTip()",
                     "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

                Return String.Empty

            End Try

        End Function

        ''' <summary>
        ''' Turns a semicolon-separated list of FM indices into one name per line, optionally
        ''' numbered "1. ", "2. " and so on. Entries that are not integers, fall outside both ranges
        ''' or are missing from the master lists are skipped and use up no number; "5;x;999" with
        ''' only 5 known yields a single line numbered 1.
        ''' </summary>
        Public Shared Function GetFahrzeugeMaschinenBezeichnung(pstrFahrzeugeMaschinen As String, Optional pbolNummerierung As Boolean = False) As String

            Dim strResult As String = ""
            Dim intNummer As Integer = 0
            Try
                If pstrFahrzeugeMaschinen.Length > 0 Then

                    Dim StrArray As String() = pstrFahrzeugeMaschinen.Split(";"c)
                    For i As Integer = 0 To StrArray.GetUpperBound(0)

                        Dim strFMIndex = StrArray(i)
                        Dim intFMIndex As Integer
                        If Integer.TryParse(strFMIndex, intFMIndex) Then

                            ' The ranges from PlanBZPData.GetMinFMIndex and GetMaxFMIndex decide
                            ' whether the index is searched in AppSettings.Fahrzeuge or
                            ' AppSettings.Maschinen. The vehicle range is tested first, so an
                            ' index inside both ranges is looked up only as a vehicle.
                            Dim bolFound As Boolean = False

                            '' Es werden Fahrzeug- und Maschinen-Zuweisungen aufgelistet

                            ''  es ist ein Fahrzeugeintrag    
                            If intFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Fahrzeug) And intFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Fahrzeug) Then

                                For Each objFahrzeug In AppSettings.Fahrzeuge

                                    If objFahrzeug.FM_Index = intFMIndex Then

                                        intNummer += 1
                                        If pbolNummerierung Then strResult &= intNummer.ToString & ". "
                                        strResult &= objFahrzeug.Bezeichnung & vbCrLf
                                        bolFound = True
                                        Exit For

                                    End If

                                Next

                            ElseIf intFMIndex >= PlanBZPData.GetMinFMIndex(ResourceTyp.Maschine) And intFMIndex <= PlanBZPData.GetMaxFMIndex(ResourceTyp.Maschine) Then '' es ist ein Maschineneintrag

                                For Each objMaschine In AppSettings.Maschinen

                                    If objMaschine.FM_Index = intFMIndex Then

                                        intNummer += 1
                                        If pbolNummerierung Then strResult &= intNummer.ToString & ". "
                                        strResult &= objMaschine.Bezeichnung & vbCrLf
                                        bolFound = True
                                        Exit For

                                    End If

                                Next

                            End If

                            If Not bolFound Then
                            End If

                        End If

                    Next

                    ' Trimming CR/LF removes the line break after the last name. An empty input
                    ' string skips the loop and returns "".
                    strResult = strResult.Trim(vbCrLf.ToCharArray())

                End If

                Return strResult

            Catch ex As Exception

                ' Errors are shown to the user and an empty string is returned.
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

                Return ""

            End Try

        End Function

        '' Mitarbeitername
        Public Shared Function GetMitarbeiterNameFromPersNr(pstrPersNr As String) As String

            ' Returns Name1 of the first entry in AppSettings.Mitarbeiter whose Nummer matches.
            ' When none matches it returns an "unbekannter Mitarbeiter" text with the number, and
            ' after an error it returns an empty string.
            Try

                '' Lambda: Liste nach Mitarbeiter durchsuchen
                Dim objMitarbeiter = AppSettings.Mitarbeiter.Find(Function(objMa) CBool(objMa.Nummer = pstrPersNr))
                If Not IsNothing(objMitarbeiter) Then

                    Return objMitarbeiter.Name1

                Else
                    Return "unbekannter Mitarbeiter mit Nummer: " & pstrPersNr

                End If

            Catch ex As Exception

                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

                Return String.Empty

            End Try

        End Function

        ''' <summary>
        ''' Rückgabe der höchsten RecordNr der Mitarbeiter-Stammdaten
        ''' </summary>
        Public Shared Function GetNewRecordNrMitarbeiter() As Long

            Dim ObjektDataSet As DataSet = New DataSet
            Dim strSql As String = ""

            ' MAX without GROUP BY always yields one row, with NULL for an empty table. CLng of
            ' that NULL fails and the Catch returns 0, so 0 stands for both an empty table and a
            ' database error. The value returned is the current maximum itself, not incremented.
            strSql = "SELECT MAX(RecordNr) as RecordNrMax FROM SMitarb_Stammdaten"
            Dim ObjektSqlConnection As SqlConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)

            Try

                Dim ObjektSqlCommand As SqlCommand = New SqlCommand(strSql, ObjektSqlConnection)

                Dim SqlDataAdapter As SqlDataAdapter = New SqlDataAdapter()
                ObjektSqlConnection.Open()
                SqlDataAdapter.SelectCommand = ObjektSqlCommand
                SqlDataAdapter.Fill(ObjektDataSet)
                ' The connection is closed and released before the result is read, so the Catch
                ' disposes it only when the failure happened earlier.
                ObjektSqlConnection.Close()
                ObjektSqlConnection = Nothing

                If ObjektDataSet.Tables(0).Rows.Count > 0 Then

                    Return CLng(ObjektDataSet.Tables(0).Rows(0).Item("RecordNrMax"))

                Else
                    Return 0

                End If

            Catch EX As Exception

                If ObjektSqlConnection IsNot Nothing Then ObjektSqlConnection.Dispose()
                Return 0

            End Try


        End Function

        ''' <summary>
        ''' Returns the Bezeichnung of the first vehicle in AppSettings.Fahrzeuge with the given FM
        ''' index. It returns Nothing when none matches or an error was shown, so callers check for
        ''' Nothing, as the tooltip code does.
        ''' </summary>
        Public Shared Function GetFahrzeugBezeichnungFromFMIndex(pintFMIndex As Integer) As String

            Try

                For Each objFahrzeug In AppSettings.Fahrzeuge

                    If objFahrzeug.FM_Index = pintFMIndex Then

                        Return objFahrzeug.Bezeichnung

                    End If

                Next

                Return Nothing

            Catch ex As Exception

                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)

                Return Nothing

            End Try

        End Function

#End Region


    End Class

End Namespace
