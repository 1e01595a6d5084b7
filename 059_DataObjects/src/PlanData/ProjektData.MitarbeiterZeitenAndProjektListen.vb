' Loads the data behind the employee time and project views from SQL Server and turns it into
' objects or lists for the UI: booked wage entries, a yearly overview of planned days,
' clock-in/out rows, notes for a day, project keys for the current site manager, and the distinct
' dates of a project. Each method opens its own connection from
' AppSettings.ConnectionString_SQLClient, fills a DataSet through a SqlDataAdapter and closes the
' connection before returning. Lookups against AppSettings.Mitarbeiter and AppSettings.Lohnarten
' assume those lists are already loaded. GetDataProjektAuswahlStandard also writes: it inserts
' default standard projects whose index is missing from the table.
Imports System.Data.SqlClient
Imports DataObjects
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.GridView
Imports Telerik.Windows.Data
Imports System.Globalization.CultureInfo
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace PlanData
Partial Public Class ProjektData

#Region "Cleaning - Aufräumen"

#End Region

#Region "Methoden"


    ''' <summary>
    ''' Builds one DataObjectLohnwertErfassung per Nachka_Lohnwerte row in the date range,
    ''' optionally filtered by project and employee. Each entry sums the up to ten hour columns into
    ''' its totals. On any exception it puts the message into prefstrErrMsg and returns an empty
    ''' list, never Nothing, so callers can tell failure only from the message.
    ''' </summary>
    Public Shared Function GetDataLohnwerteKomfort(ByVal pstrPrjNr As String,
                                                   ByVal pdatZeitraumVon As Date,
                                                   ByVal pdatZeitraumBis As Date,
                                                   ByVal pstrNummer As String,
                                                   ByRef prefstrErrMsg As String) As List(Of DataObjectLohnwertErfassung)

        ' Cleared first so that a successful call always leaves an empty message behind.
        prefstrErrMsg = ""

        Try

            ' *** Datensätze aus Nachka_Lohnwerte selektieren
            Dim strSQLStatement As String =
                "SELECT * FROM Nachka_Lohnwerte " &
                "WHERE (Datum >= '" & pdatZeitraumVon.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatZeitraumBis.ToString("dd.MM.yyyy") & "')"

            ' VB string comparison treats Nothing like an empty string, so a Nothing project
            ' number adds no filter here and no parameter further down.
            If pstrPrjNr <> String.Empty Then
                strSQLStatement = strSQLStatement & " AND (PrjNr = @PrjNr)"
            End If

            ' Same rule as for the project: an empty or Nothing number means every employee.
            If CStr(pstrNummer) <> String.Empty Then

                ' The number is turned into the employee's record number because Nachka_Lohnwerte
                ' stores only MitarbeiterRecNr.
                Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(p) p.Nummer = pstrNummer)

                If Not IsNothing(objMitarbeiter) Then
                    ' If the number matches no loaded employee, no filter is added at all, so
                    ' every employee's rows in the range are returned.
                    strSQLStatement = strSQLStatement & " AND (MitarbeiterRecNr = " & objMitarbeiter.RecordNr.ToString & ")"
                End If

            End If

            ' *** Test ob in der Tabelle 'Plan_BZP_ProjekteStandard' Einträge vorhanden sind
            Dim strErrorText As String = ""  ' Fehlertext

            GetDataProjektAuswahl(strErrorText, False, False)

            ' *** DB-Abfrage ausführen
            Dim dtaLohnWerte As New DataSet
            Dim objCsB As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCsB
            Dim objCmd As New SqlCommand(strSQLStatement, objCsB)

            ' Must match the check that appended "@PrjNr" to the statement; the command fails if
            ' the placeholder is in the text without a parameter.
            If pstrPrjNr <> String.Empty Then
                objCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
            End If

            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCsB.Open()

            ' DataAdapter füllen
            sqlAdapter.SelectCommand = objCmd
            sqlAdapter.Fill(dtaLohnWerte)

            objCsB.Close()
            objCsB = Nothing
            End Using

            Dim listLohnwertErfassung As List(Of DataObjectLohnwertErfassung) = New List(Of DataObjectLohnwertErfassung)

            ' The adapter fills a single table, so Tables(0) holds all selected rows; an empty
            ' range just gives an empty list.
            For Each objRow As DataRow In dtaLohnWerte.Tables(0).Rows

                Dim MANr As Integer
                MANr = DataAccess.CInt(objRow("MitarbeiterRecNr"))
                Dim objMitarbeiter As DataObjectMitarbeiter = AppSettings.Mitarbeiter.Find(Function(p) p.RecordNr = MANr)

                ' Rows whose MitarbeiterRecNr has no match in AppSettings.Mitarbeiter are silently
                ' left out of the result.
                If Not IsNothing(objMitarbeiter) Then
                    'Der Mitarbeiter muss im Root - Access vorhanden sein
                    Dim strPrjNr As String = DataAccess.CStr(objRow("PrjNr"))
                    ' A new GUID is made on every load, so the same database row gets a different
                    ' GUID each time this method runs.
                    Dim guid_Process_unique_Number As Guid = Guid.NewGuid
                    Dim guidUniqueNumberString As String = guid_Process_unique_Number.ToString
                    Dim bolImpoZeitApp As Boolean = DataAccess.CBool(objRow("ImpoZeitApp"))
                    Dim visibilityKommtGeht As Windows.Visibility

                    ' Only entries imported from the time app (ImpoZeitApp) show their clock-in
                    ' and clock-out columns.
                    If bolImpoZeitApp Then
                        visibilityKommtGeht = Windows.Visibility.Visible
                    Else
                        visibilityKommtGeht = Windows.Visibility.Collapsed
                    End If

                    ' The totals start at zero and a fresh set of Lohnart instances is attached;
                    ' the loop below adds hours into these instances.
                    Dim objDataLohnwertErfassung As DataObjectLohnwertErfassung = New DataObjectLohnwertErfassung With {.Changed = False,
                        .PrjNr = DataAccess.CStr(objRow("PrjNr")),
                        .ListIndexProjekt = 0,
                        .Datum = If(DataAccess.CDate(objRow("Datum")), New Date(2000, 1, 1)),
                        .RecordNr = DataAccess.CInt(objRow("RecordNr")),
                        .MitarbeiterRecNr = MANr,
                        .MA_Nummer = objMitarbeiter.Nummer,
                        .StundenLohnartVerbucht = DataObjectLohnart.GetNewLohnartenInstance(False, False),
                        .StundenGesamt = 0,
                        .StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(0),
                        .Reparatur = DataAccess.CBool(objRow("Reparatur")),
                        .GUID = guidUniqueNumberString,
                        .Tätigkeit = DataAccess.CStr(objRow("Taetigkeit2")),
                        .ZeitKommt = DataAccess.CDate(objRow("ZeitKommt")),
                        .ZeitGeht = DataAccess.CDate(objRow("ZeitGeht")),
                        .KommtGehtVisibility = visibilityKommtGeht,
                        .ImpoZeitApp = bolImpoZeitApp}

                    ' Counts non-zero hour columns, not matched Lohnarten; a value booked on an
                    ' unknown Lohnart still counts here but adds nothing to the totals.
                    Dim intCountLohnarten As Integer = 0

                    ' The row is expected to have the column pairs Stunden_1/LohnartRecNr_1
                    ' through Stunden_10/LohnartRecNr_10; a missing column throws and ends the
                    ' whole load through the Catch.
                    For i As Integer = 1 To 10
                        ' The value is read as Double and then narrowed to Single, so totals are
                        ' summed in single precision.
                        Dim testCND As Single = CSng(DataAccess.CDbl(objRow("Stunden_" & i.ToString)))

                        If testCND <> 0 Then

                            intCountLohnarten = intCountLohnarten + 1

                            Dim NrLohnart As Integer = DataAccess.CInt(objRow("LohnartRecNr_" & i.ToString))
                            Dim objLohnartLoop As DataObjectLohnart = objDataLohnwertErfassung.StundenLohnartVerbucht.Find(Function(p) p.RecordNr = NrLohnart)

                            ' Example: Stunden_1 = 2.5 on Lohnart 7 and Stunden_2 = 1.5 on Lohnart
                            ' 9, the rest 0. Both are found, so StundenGesamt becomes 4,
                            ' StundenGesamtHHMM shows 04:00, and the count becomes 2.
                            If Not IsNothing(objLohnartLoop) Then
                                objLohnartLoop.Stunden = objLohnartLoop.Stunden + testCND
                                ' Builds a readable list such as "<Bezeichnung> (2.50)
                                ' <Bezeichnung> (1.50) ". The number is formatted in the current
                                ' culture, so a comma may replace the dot.
                                objDataLohnwertErfassung.LohnartenInfo = objDataLohnwertErfassung.LohnartenInfo & objLohnartLoop.Bezeichnung & " (" & testCND.ToString("0.00") & ") "
                                objDataLohnwertErfassung.StundenGesamt = objDataLohnwertErfassung.StundenGesamt + testCND
                                objDataLohnwertErfassung.StundenGesamtHHMM = DateTimeFunctions.ConvertHoursToHHMMDate(objDataLohnwertErfassung.StundenGesamt)
                            End If

                        End If

                    Next

                    ' With hours on more than one Lohnart, a single total could not be split back
                    ' across them, so direct editing of the total is turned off and ZusatzInfo
                    ' points the user to the Lohnarten column.
                    If intCountLohnarten > 1 Then
                        objDataLohnwertErfassung.StdGesamtIsEnabled = False
                        objDataLohnwertErfassung.ZusatzInfo = "Sie können den Wert in den Spalten 'Std. (HH:MM)' bzw. 'Std. (dez.)' nicht direkt bearbeiten da Buchungen auf mehrere Lohnarten vorgenommen wurden." & vbNewLine &
                                                               "Per Doppelklick auf die Spalte 'Lohnarten' können Sie die Werte verändern."
                    Else
                        objDataLohnwertErfassung.StdGesamtIsEnabled = True
                    End If

                    ' Entries for project number 99999999 keep the total locked even when only one
                    ' Lohnart was booked.
                    If strPrjNr = "99999999" Then
                        objDataLohnwertErfassung.StdGesamtIsEnabled = False
                    End If

                    listLohnwertErfassung.Add(objDataLohnwertErfassung)

                End If

            Next

            Return listLohnwertErfassung

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
            Return New List(Of DataObjectLohnwertErfassung)

        End Try

    End Function


    ''' <summary>
    ''' Datensätze eines Projektes selektieren.
    ''' </summary>
    ''' <param name="pdatZeitraumVon"></param>
    ''' <param name="pdatZeitraumBis"></param>
    ''' <param name="pbolInklProjekte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataMitarbeiterJahresÜbersicht(ByVal pdatZeitraumVon As Date, ByVal pdatZeitraumBis As Date, ByVal pbolInklProjekte As Boolean) As DataSet

        ' Returns the planned days with type 0 in the range, joined to the employee name and
        ' sorted by name.
        Try
            ' The dates are written into the statement as text in day.month.year form, so the
            ' server has to read them in that order.
            Dim strSQLStatement As String = "SELECT Plan_Projektdaten.Nummer, Plan_Projektdaten.Datum, Plan_Projektdaten.Typ, Plan_Projektdaten.StdPrjIndex, " &
                                            "Plan_Projektdaten.PrjNr, SMitarb_Stammdaten.Name1 " &
                                            "FROM Plan_Projektdaten " &
                                            "INNER JOIN SMitarb_Stammdaten ON Plan_Projektdaten.Nummer = SMitarb_Stammdaten.Nummer " &
                                            "WHERE (Plan_Projektdaten.Typ = 0) AND " &
                                                  "(Plan_Projektdaten.Datum >= '" & pdatZeitraumVon.ToString("dd.MM.yyyy") & "' AND " &
                                                   "Plan_Projektdaten.Datum <= '" & pdatZeitraumBis.ToString("dd.MM.yyyy") & "') "

            ' Without projects only rows with StdPrjIndex 1000 or higher remain, the range that
            ' the default standard entries in GetDataProjektAuswahlStandard use (1000 to 1004).
            If pbolInklProjekte = False Then
                strSQLStatement = strSQLStatement & "AND (Plan_Projektdaten.StdPrjIndex >= 1000) "
            End If

            strSQLStatement = strSQLStatement & "ORDER BY SMitarb_Stammdaten.Name1"

            Dim dtaReturn As New DataSet
            Dim objCn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCn
            Dim objCmd As New SqlCommand(strSQLStatement, objCn)
            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCn.Open()
            sqlAdapter.SelectCommand = objCmd
            sqlAdapter.Fill(dtaReturn)

            objCn.Close()
            objCn = Nothing
            End Using

            Return dtaReturn

        Catch ex As Exception
            ' Failures return a DataSet without tables and no message of their own; the
            ' caller's read of Tables(0) then fails and shows an error.
            Return New DataSet

        End Try

    End Function


    ''' <summary>
    ''' Returns all wage rows of one project, repair flag and day that have both a clock-in and a
    ''' clock-out time. On failure it shows the error to the user and returns Nothing, so callers
    ''' must check for Nothing.
    ''' </summary>
    Public Shared Function GetDataMitarbeiterKommtGehtPausenZeiten(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pdatDatum As Date) As DataSet

        ' *** Datensätze aus Stundenrückmeldungen selektieren
        Try
            Dim objCn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCn
            ' Here the connection is opened before the statement is built; the Using block closes
            ' it on every path, the early Return included.
            objCn.Open()

            Dim dtaMaKom As New DataSet

            ' *** DB-Abfrage zusammenstellen
            Dim strSQLStatement As String = "SELECT * FROM Nachka_Lohnwerte " &
                                            "WHERE (PrjNr = @PrjNr) AND " &
                                                  "(Reparatur = '" & pbolReparatur.ToString() & "') AND " &
                                                  "(Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "') AND " &
                                                  "(ZeitKommt IS NOT NULL AND ZeitGeht IS NOT NULL)"

            ' Reparatur is compared with Boolean.ToString, that is the text 'True' or 'False',
            ' while only the project number goes in as a parameter.
            Dim objCmd As New SqlCommand(strSQLStatement, objCn)
            objCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr.ToString())
            Dim sqlAdapter As New SqlClient.SqlDataAdapter(objCmd) With {.SelectCommand = objCmd}
            sqlAdapter.Fill(dtaMaKom)

            objCn.Close()
            objCn = Nothing

            Return dtaMaKom
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Like GetDataMitarbeiterKommtGehtPausenZeiten but for one employee record, without the time
    ''' filter, and with the employee's Nummer added as MitarbeiterNummer through the join on
    ''' RecordNr. Errors are shown and give Nothing.
    ''' </summary>
    Public Shared Function GetDataMitarbeiterNachkalkulation(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pdatDatum As Date, ByVal pintMitarbeiterRecNr As Integer) As DataSet

        Try
            Dim objCn As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCn
            objCn.Open()

            Dim dtaMaNach As New DataSet
            ' Because of the INNER JOIN, rows whose MitarbeiterRecNr has no master record are not
            ' returned.
            Dim strSQLStatement As String = "SELECT Nachka_Lohnwerte.*, SMitarb_Stammdaten.Nummer as MitarbeiterNummer FROM Nachka_Lohnwerte " &
                                            "INNER JOIN SMitarb_Stammdaten ON Nachka_Lohnwerte.MitarbeiterRecNr = SMitarb_Stammdaten.RecordNr " &
                                            "WHERE (PrjNr = @PrjNr) AND " &
                                                  "(Reparatur = '" & pbolReparatur.ToString() & "') AND " &
                                                  "(Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "') AND " &
                                                  "(MitarbeiterRecNr = " & pintMitarbeiterRecNr.ToString() & ")"

            Dim objCmd As New SqlCommand(strSQLStatement, objCn)
            objCmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr.ToString())
            Dim sqlAdapter As New SqlClient.SqlDataAdapter(objCmd) With {.SelectCommand = objCmd}
            sqlAdapter.Fill(dtaMaNach)

            objCn.Close()
            objCn = Nothing

            Return dtaMaNach
            End Using

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' Returns the note text of the first Plan_Notizen row for the day, or an empty string when
    ''' there is no row.
    ''' </summary>
    Public Shared Function GetDataNotizen(ByVal pdatDatum As Date) As String

        Try
            Dim strReturn As String = String.Empty

            Dim dtaMaKom As New DataSet

            ' *** DB-Abfrage zusammenstellen
            Dim strSQLStatement As String =
                "SELECT * FROM Plan_Notizen " &
                "WHERE Datum = '" & pdatDatum.ToString("dd.MM.yyyy") & "'"

            ' *** DB-Abfrage ausführen
            Dim objCsB As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCsB
            Dim objCmd As New SqlCommand(strSQLStatement, objCsB)
            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCsB.Open()

            ' DataAdapter füllen
            sqlAdapter.SelectCommand = objCmd
            sqlAdapter.Fill(dtaMaKom)

            objCsB.Close()
            objCsB = Nothing
            End Using

            ' If several rows exist for the day, only the first one the server returns is used.
            If dtaMaKom.Tables(0).Rows.Count > 0 Then
                ' CStr throws on a DBNull note; the Catch below turns that into an empty string as
                ' well.
                strReturn = CStr(dtaMaKom.Tables(0).Rows(0).Item("Notizen"))
            End If

            Return strReturn

        Catch ex As Exception
            ' A failed query and an empty note look the same to the caller.
            Return String.Empty

        End Try

    End Function

    ''' <summary>
    ''' Gibt eine Liste bestehend aus Projekte-Kombinationen zurück:
    ''' "Reparatur<PrjNr>"
    ''' "Personalleitung<PrjNr>"
    ''' Die Daten stammen aus Plan_Projektdaten für einen bestimmten Bauleiter und einen bestimmten Tag.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataPrjRepNrListProjekteBauleiter() As List(Of String)

        ' Uses the global AppSettings.SelectedDate and AppSettings.BauleiterNummer, not
        ' parameters, so these must be set before the call.
        Try
            Dim plistReturn As List(Of String) = New List(Of String)
            Dim datSetProjekte As DataSet = New DataSet

            ' *** DB-Abfrage zusammenstellen
            Dim strSQLStatement As String = "SELECT * FROM Plan_ProjektDaten WHERE " &
                "(Datum = '" & AppSettings.SelectedDate.ToString("dd.MM.yyyy") & "') AND " &
                "(Nummer = @Nummer)"

            ' *** DB-Abfrage ausführen
            Dim objCsB As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCsB
            Dim objCmd As New SqlCommand(strSQLStatement, objCsB)
            ' A Nothing site manager number is sent as an empty string instead, which then matches
            ' only rows with an empty Nummer.
            objCmd.Parameters.AddWithValue("@Nummer", If(AppSettings.BauleiterNummer, String.Empty))
            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCsB.Open()

            ' DataAdapter füllen
            sqlAdapter.SelectCommand = objCmd
            sqlAdapter.Fill(datSetProjekte)

            objCsB.Close()
            objCsB = Nothing
            End Using

            ' Each key is "R" for a repair row or "P" otherwise, followed by the project number;
            ' for example repair project 4711 gives "R4711".
            For Each objDataRow As DataRow In datSetProjekte.Tables(0).Rows

                Dim strPrjNummer As String = DataAccess.CStr(objDataRow("PrjNr"))
                Dim strRep As String = If(DataAccess.CBool(objDataRow("Reparatur")), "R", "P")
                Dim strPrjRepNr As String = strRep & strPrjNummer

                ' Several rows for the same project and flag give only one key, and the list keeps
                ' the order in which the keys first appear.
                If plistReturn.IndexOf(strPrjRepNr) < 0 Then
                    plistReturn.Add(strPrjRepNr)
                End If
            Next

            Return plistReturn

        Catch ex As Exception
            Return New List(Of String)
        End Try

    End Function

    ''' <summary>
    ''' Holt alle Plan_BZP_ProjekteStandard aus der Datenbank.
    ''' Wenn die StandardProjekte nicht alle vorhanden sind, dann werden sie erzeugt.
    ''' </summary>
    ''' <param name="pstrErrorText"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataProjektAuswahlStandard(ByRef pstrErrorText As String) As List(Of DataObjectProjektStandard)

        ' Reads all standard projects, resolves their Lohnart, and adds the default entries 1000
        ' to 1004 to the table and the list when missing. Returns Nothing and sets pstrErrorText
        ' on error.
        Dim listReturn As List(Of DataObjectProjektStandard) = New List(Of DataObjectProjektStandard)

        ' The sort puts fixed entries first and orders each group by name; entries inserted
        ' further down are appended after this sorted part.
        Dim strSQLStatement As String = "SELECT * FROM Plan_BZP_ProjekteStandard ORDER BY Fix Desc, Bezeichnung asc"
        Dim datReturn As DataSet = New DataSet

        Try

            Dim objCsB As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCsB
            Dim objCmd As New SqlCommand(strSQLStatement, objCsB)
            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCsB.Open()

            ' DataAdapter füllen
            sqlAdapter.SelectCommand = objCmd
            sqlAdapter.Fill(datReturn)

            ' The direct CInt, CStr and CBool conversions below throw on a DBNull value, which
            ' ends the method with Nothing, not with a partial list.
            For Each objDR As DataRow In datReturn.Tables(0).Rows

                ' A NULL LA_Nummer becomes an empty string, which skips the search and leaves the
                ' index at -1.
                Dim strLohnArtNr As String = CStr(IIf(IsDBNull(objDR("LA_Nummer")), String.Empty, objDR("LA_Nummer")))
                Dim lohnArtIndex As Integer = -1

                If Not String.IsNullOrEmpty(strLohnArtNr) Then

                    ' The position in AppSettings.Lohnarten becomes LohnartSelectedIndex, so the
                    ' same list instance is given to each entry. -1 means no match.
                    For i = 0 To AppSettings.Lohnarten.Count - 1

                        If AppSettings.Lohnarten(i).Nummer = strLohnArtNr Then
                            lohnArtIndex = i
                            Exit For
                        End If

                    Next

                End If


                Dim projektStdReturn As DataObjectProjektStandard = New DataObjectProjektStandard() With {
                    .StdPrjIndex = CInt(objDR("StdPrjIndex")),
                    .Bezeichnung = CStr(objDR("Bezeichnung")),
                    .KurzBezeichnung = CStr(objDR("KurzBezeichnung")),
                    .GültigMitarbeiter = CBool(objDR("GültigMitarbeiter")),
                    .GültigFahrzeugGerät = CBool(objDR("GültigFahrzeugGerät")),
                    .Fix = CBool(objDR("Fix")),
                    .LA_Nummer = strLohnArtNr,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = lohnArtIndex
                    }

                listReturn.Add(projektStdReturn)

            Next

            ' ZUSÄTZLICHE StandardProjekte HINZUFÜGEN, 
            ' FALLS Datensatz nicht vorhanden ist (Wird nur beim Start einer neuen Installation der App benötigt)
            Dim listStandardProjekteFix As New List(Of DataObjectProjektStandard) From {
                   New DataObjectProjektStandard With {.StdPrjIndex = "1000",
                    .Bezeichnung = "Krankheit",
                    .KurzBezeichnung = "KR",
                    .GültigMitarbeiter = True,
                    .GültigFahrzeugGerät = False,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = 0},
                    New DataObjectProjektStandard With {.StdPrjIndex = "1001",
                    .Bezeichnung = "Urlaub",
                    .KurzBezeichnung = "URL",
                    .GültigMitarbeiter = True,
                    .GültigFahrzeugGerät = False,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = 0},
                    New DataObjectProjektStandard With {.StdPrjIndex = "1002",
                    .Bezeichnung = "Unentschuldigt",
                    .KurzBezeichnung = "UN",
                    .GültigMitarbeiter = True,
                    .GültigFahrzeugGerät = False,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = 0},
                    New DataObjectProjektStandard With {.StdPrjIndex = "1003",
                    .Bezeichnung = "Schule",
                    .KurzBezeichnung = "SCH",
                    .GültigMitarbeiter = True,
                    .GültigFahrzeugGerät = False,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = 0},
                    New DataObjectProjektStandard With {.StdPrjIndex = "1004",
                    .Bezeichnung = "Instandsetzung",
                    .KurzBezeichnung = "IS",
                    .GültigMitarbeiter = False,
                    .GültigFahrzeugGerät = True,
                    .Lohnarten = AppSettings.Lohnarten,
                    .LohnartSelectedIndex = 0}
                    }

            ' The connection is still open from the read, and the inserts reuse it, so this loop
            ' has to stay inside the Using block and after the Fill.
            For Each objStdPrj As DataObjectProjektStandard In listStandardProjekteFix
                ' Matching is by StdPrjIndex only: an existing row 1001 named differently still
                ' counts as present and is left unchanged.
                If (IsNothing(listReturn.Find(Function(p) p.StdPrjIndex = objStdPrj.StdPrjIndex))) Then
                    ' Inserted rows always get Fix TRUE and no LA_Nummer, while the object added
                    ' to the list carries LohnartSelectedIndex 0, not -1.
                    Dim test As String = "INSERT INTO Plan_BZP_ProjekteStandard (StdPrjIndex, Bezeichnung, KurzBezeichnung, GültigMitarbeiter, GültigFahrzeugGerät, Fix) VALUES (" &
                                         objStdPrj.StdPrjIndex.ToString() & ", '" &
                                         objStdPrj.Bezeichnung & "', '" &
                                         objStdPrj.KurzBezeichnung & "', '" &
                                         IIf(objStdPrj.GültigMitarbeiter, "TRUE", "FALSE") & "', '" &
                                         IIf(objStdPrj.GültigFahrzeugGerät, "TRUE", "FALSE") & "', " &
                                         "'TRUE')"

                    Dim objCmd1 As New SqlCommand(test, objCsB)
                    objCmd1.ExecuteNonQuery()
                    ' An entry added here is not read back from the table, so its values come from
                    ' the default object.
                    listReturn.Add(objStdPrj)
                End If
            Next

            objCsB.Close()
            objCsB = Nothing
            End Using

            Return listReturn

        Catch ex As Exception
            ' Any failure, a failed insert among them, gives Nothing, not the list read so far;
            ' callers must check for Nothing.
            pstrErrorText = ex.Message
            Return Nothing

        End Try

    End Function


    ''' <summary>
    ''' 5. Übernahme der Projektdaten (nur PrjNr und Reparatur) aus der selektionierten Projektdaten.
    ''' </summary>
    ''' <param name="pstrPrjNr"></param>
    ''' <param name="pbolReparatur"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetDataProjektListDatum(ByRef pstrErrorText As String, ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As DataSet

        ' Returns every distinct planned date of one project and repair flag, newest first.
        Dim strSQLSelect As String = "SELECT DISTINCT Datum FROM Plan_Projektdaten " &
            "WHERE PrjNr = @PrjNr AND " &
            "Reparatur = " & IIf(pbolReparatur, "'TRUE'", "'FALSE'") & " " &
            "ORDER BY Datum DESC"
        Dim datProjekte As New DataSet

        Try
            ' *** DB-Abfrage ausführen
            Dim objCsB As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Using objCsB
            Dim objCmdSelect As New SqlCommand(strSQLSelect, objCsB)
            ' A Nothing project number is sent as an empty string, which then matches only rows
            ' with an empty PrjNr.
            objCmdSelect.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            Dim sqlAdapter As New SqlClient.SqlDataAdapter
            objCsB.Open()

            ' DataAdapter füllen
            sqlAdapter.SelectCommand = objCmdSelect
            sqlAdapter.Fill(datProjekte)

            objCsB.Close()
            objCsB = Nothing
            End Using

            Return datProjekte

        Catch ex As Exception
            ' Unlike the message-box methods above, errors go back only through pstrErrorText
            ' together with a Nothing result.
            pstrErrorText = ex.Message
            Return Nothing

        End Try

    End Function


#End Region

#Region "Collections"


#End Region

#Region "Dependency Properties"


#End Region

#Region "Eventhandler"


#End Region

End Class
End Namespace
