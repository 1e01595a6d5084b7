' Read-only loaders for site managers, construction phases, employees, crews, crew assignments and
' wage-hour totals. Most functions open their own SqlConnection from
' AppSettings.ConnectionString_SQLClient, fill a DataSet through a SqlDataAdapter and map the rows
' into data objects. GetDataMitarbeiterWinPlanerProjektDatum reads the cached
' AppSettings.MitarbeiterZuordnungWinPlaner set instead, and GetDataMitarbeiter gets its records
' from PlanBZPData. Several functions join rows against caches that must already be filled:
' AppSettings.Mitarbeiter, AppSettings.Lohnarten and AppSettings.EinstellungenFirma. Errors are
' caught in every function, which then returns an empty list, an empty DataSet or zero, sometimes
' after showing a message box.
Imports System.Data.SqlClient
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common.VB.ExtensionMethods
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports DataObjects
Imports PlanBZPData = CommonPlanBZP.Classes.PlanBZPData

Namespace BZPData
    Partial Public Class ProjektData


#Region "Bauleiter"

        ''' <summary>
        ''' Builds the distinct list of site managers referenced by any project. Each non-empty
        ''' BauleiterPersNr appears once, in order of first appearance, with its name resolved by
        ''' AppSettings.GetBauleiterFromPersNr. For example, project rows with "12", NULL, "12" and
        ''' "7" yield two entries, "12" then "7".
        ''' </summary>
        Public Shared Function GetDataBauleiter() As List(Of DataObjects.Bauleiter)

            Dim myList As New List(Of DataObjects.Bauleiter)

            Dim mySQL As String = "SELECT * FROM Plan_BZP_Projekte"
            Dim myDataSet As New DataSet
            Dim con As SqlConnection = Nothing
            Dim com As SqlCommand
            Dim dA As SqlDataAdapter

            Try

                con = New SqlConnection(AppSettings.ConnectionString_SQLClient)
                com = New SqlCommand(mySQL, con)
                dA = New SqlDataAdapter
                con.Open()
                dA.SelectCommand = com
                dA.Fill(myDataSet)

                For Each row As DataRow In myDataSet.Tables(0).Rows
                    ' DBNull is turned into an empty string so the following check skips projects
                    ' without a site manager.
                    Dim strBauleiterPersNr As String = IIf(IsDBNull(row("BauleiterPersNr")), "", row("BauleiterPersNr"))
                    If Not String.IsNullOrEmpty(strBauleiterPersNr) Then
                        Dim add As Boolean = True

                        'prüfen ob schon vorhanden
                        For Each baul As Bauleiter In myList
                            ' A linear scan of the list found so far keeps each personnel number
                            ' unique.
                            If baul.BauleiterPersNr = strBauleiterPersNr Then
                                add = False
                                Exit For
                            End If
                        Next
                        If add = True Then
                            myList.Add(New Bauleiter With {.Name = AppSettings.GetBauleiterFromPersNr(strBauleiterPersNr),
                                                           .BauleiterPersNr = strBauleiterPersNr})
                        End If
                    End If
                Next

                con.Close()
                con = Nothing

                Return myList

            Catch ex As Exception
                ' Any failure, whether in the database or in the name lookup, returns an empty
                ' list, so callers cannot tell an error from having no data.
                Return New List(Of Bauleiter)
            Finally
                ' On the normal path con has already been set to Nothing, so this only closes a
                ' connection left open by an exception.
                If con IsNot Nothing AndAlso con.State = ConnectionState.Open Then
                    con.Close()
                End If
            End Try

        End Function

#End Region

#Region "Bauphasen (aus SQL-Server)"

        ''' <summary>
        ''' Returns one Bauphase per phase row, with only BZPGUID set and duplicates kept. ToString
        ''' turns a NULL GUID into an empty string.
        ''' </summary>
        Public Shared Function GetDataBauphasenBZPGUID() As List(Of Bauphase)

            Dim myList As New List(Of Bauphase)

            Dim mySQL As String = "SELECT BZPGUID FROM Plan_BZP_Bauphasen"
            Dim myDataSet As New DataSet
            Dim con As SqlConnection
            Dim com As SqlCommand
            Dim dA As SqlDataAdapter

            Try

                con = New SqlConnection(AppSettings.ConnectionString_SQLClient)
                com = New SqlCommand(mySQL, con)
                dA = New SqlDataAdapter
                con.Open()
                dA.SelectCommand = com
                dA.Fill(myDataSet)

                For Each row As DataRow In myDataSet.Tables(0).Rows
                    myList.Add(New Bauphase With {.BZPGUID = row.Item("BZPGUID").ToString()})
                Next

                con.Close()
                con = Nothing

                Return myList

            Catch ex As Exception
                ' Errors are swallowed and give an empty list.
                Return New List(Of Bauphase)
            End Try

        End Function

#End Region

#Region "Mitarbeiter (Stammdaten aus SQL-Server)"

        ''' <summary>
        ''' Takes the employee records from PlanBZPData.GetDataMitarbeiter, passing both flags
        ''' through unchanged. Each record is copied into a Mitarbeiter through MapFrom and then
        ''' given a display colour.
        ''' </summary>
        Public Shared Function GetDataMitarbeiter(Optional pbolAktiv As Boolean = True,
                                                  Optional pbolCheckEinAustritt As Boolean = True) As List(Of DataObjects.Mitarbeiter)

            Try

                Dim myList As New List(Of Mitarbeiter)


                '*** aktuell in VelveLor aktiv eingestellte Mitarbeiter nutzen
                Dim myDOs As List(Of DataObjectMitarbeiterVelvelor) = PlanBZPData.GetDataMitarbeiter(pbolAktiv, pbolCheckEinAustritt)

                ' Only an empty source result informs the user; the info box is shown before the
                ' empty list is returned.
                If myDOs.Count = 0 Then
                    MessageBox.Show("Es liegen keine Mitarbeiter vor, bzw. die Mitarbeiter wurden in VelveLor (unter: Stammdaten - Mitarbeiterverwaltung) nicht für den WinPlaner aktiviert.",
                                    "Einlesen der Mitarbeiter-Stammdaten...", MessageBoxButton.OK, MessageBoxImage.Information)

                    Return myList
                End If


                For Each myDO As DataObjectMitarbeiterVelvelor In myDOs

                    Dim myMA As New Mitarbeiter
                    myMA.MapFrom(myDO)

                    Dim strTempColor As String = ""
                    ' If the company settings are not loaded, no lookup happens. If Nummer has no
                    ' entry, TryGetValue sets strTempColor to Nothing. In both cases the next line
                    ' falls back to "Transparent".
                    If Not IsNothing(AppSettings.EinstellungenFirma) Then
                        AppSettings.EinstellungenFirma.BauleiterFarben.TryGetValue(myMA.Nummer, strTempColor)
                    End If

                    If String.IsNullOrEmpty(strTempColor) Then strTempColor = "Transparent"
                    myMA.Farbe = strTempColor

                    myList.Add(myMA)
                Next

                Return myList

            Catch ex As Exception
                ' Exceptions, including ones from MapFrom, return an empty list without any
                ' message.
                Return New List(Of Mitarbeiter)
            Finally

            End Try

        End Function

#End Region

#Region "Kolonnen-Mitarbeiter zuordnungen"

        ''' <summary>
        ''' Produces one entry per crew/member join row, ordered by crew name. Rows whose Nummer is
        ''' not found in AppSettings.Mitarbeiter are dropped, so the result depends on that cache
        ''' being filled first. Name1 is taken from the cached employee, not from the database.
        ''' </summary>
        Public Shared Function GetDataKolonnenMitarbeiter() As List(Of DataObjects.KolonneMitarbeiter)

            Dim myList As New List(Of DataObjects.KolonneMitarbeiter)

            Dim myDataSet As New DataSet
            Dim strSQL As String = "SELECT Plan_KOLONNE.KO_INDEX, Plan_KOLONNE.BEZEICHNUNG, Plan_KOLONNE.KURZBEZEICHNUNG, Plan_KOLONNE_MITARBEITER.Nummer FROM Plan_KOLONNE " &
                                   "INNER JOIN Plan_KOLONNE_MITARBEITER ON Plan_KOLONNE.KO_INDEX = Plan_KOLONNE_MITARBEITER.KO_INDEX order by BEZEICHNUNG"

            Try

                Dim con As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim com As New SqlCommand(strSQL, con)
                Dim dA As New SqlDataAdapter
                con.Open()
                dA.SelectCommand = com
                dA.Fill(myDataSet)

                For Each row As DataRow In myDataSet.Tables(0).Rows
                    ' Linear search of the cached employees for every row. Nummer is compared to
                    ' the raw column value.
                    Dim myMA As Mitarbeiter = AppSettings.Mitarbeiter.Find(Function(ma) ma.Nummer = row.Item("Nummer"))
                    If Not IsNothing(myMA) Then
                        ' NULL columns fall back to 0 or an empty string. IIf evaluates both
                        ' branches, which is harmless here because neither has side effects.
                        myList.Add(New DataObjects.KolonneMitarbeiter With {.KO_Index = IIf(IsDBNull(row("KO_INDEX")), 0, row("KO_INDEX")),
                                                                .Bezeichnung = IIf(IsDBNull(row("BEZEICHNUNG")), "", row("BEZEICHNUNG")),
                                                                .KurzBezeichnung = IIf(IsDBNull(row("KURZBEZEICHNUNG")), "", row("KURZBEZEICHNUNG")),
                                                                .Nummer = IIf(IsDBNull(row("Nummer")), "", row("Nummer")),
                                                                .Name1 = myMA.Name1})
                    End If
                Next

                con.Close()
                con = Nothing

                Return myList

            Catch ex As Exception
                Return New List(Of DataObjects.KolonneMitarbeiter)
            End Try

        End Function

#End Region

#Region "Kolonnen"

        ''' <summary>
        '''  Lesen der Kolonnen aus der Tabelle Plan_Kolonne/Plan_Kolonne_Mitarbeiter
        ''' </summary>
        ''' <param name="pbolVorauswahlKeine">Wenn TRUE, wird als erster Eintrag 'keine Kolonne' in die Liste aufgenommen.</param>
        Public Shared Function GetDataKolonnen(pbolVorauswahlKeine As Boolean) As List(Of Kolonne)

            ' Loads three tables over one connection and then joins them in memory. For every
            ' crew, the full list of active employees is rebuilt as new Mitarbeiter objects, each
            ' marked Checked when assigned to that crew. With 5 crews and 40 active employees,
            ' this creates 200 objects.
            Try

                Dim tmpMedienColour As Windows.Media.Color
                Dim tmpMedianBrush As Windows.Media.Brush


                Dim myList As New List(Of Kolonne)

                Dim myDataSet As New DataSet
                Dim myMADataset As New DataSet
                Dim myKolMADataset As New DataSet

                Dim con As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                Dim comKolonnen As SqlCommand = New SqlCommand("SELECT * FROM Plan_Kolonne ORDER BY Bezeichnung", con)
                Dim comMA As SqlCommand = New SqlCommand("SELECT * FROM SMitarb_Stammdaten WHERE Aktiv = 'TRUE' ORDER BY Name1", con)
                Dim comKolMA As SqlCommand = New SqlCommand("SELECT * FROM Plan_Kolonne_Mitarbeiter", con)

                Dim daKolonne As New SqlDataAdapter(comKolonnen)
                Dim daMA As New SqlDataAdapter(comMA)
                Dim daKolMA As New SqlDataAdapter(comKolMA)

                con.Open()
                ' The inner Finally closes the connection even when one of the fills throws; the
                ' outer Catch then reports the error.
                Try
                    daKolonne.Fill(myDataSet)
                    daMA.Fill(myMADataset)
                    daKolMA.Fill(myKolMADataset)
                Finally
                    con.Close()
                End Try
                con = Nothing


                ' The optional "keine" placeholder comes first, with KO_Index 0, transparent
                ' colours and no members, so a selection can mean no crew.
                If pbolVorauswahlKeine Then
                    tmpMedienColour = Windows.Media.Colors.Transparent
                    tmpMedianBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Transparent)
                    myList.Add(New Kolonne With {.KO_Index = 0,
                                                 .Bezeichnung = "keine",
                                                 .KurzBezeichnung = "",
                                                 .Mitarbeiter = New List(Of Mitarbeiter),
                                                 .MediaColor = tmpMedienColour,
                                                 .MediaBrush = tmpMedianBrush})
                End If

                For Each row As DataRow In myDataSet.Tables(0).Rows
                    Dim intKoIndex As Integer = row.Item("KO_Index")

                    '*** Mitarbeiter zur Kolonne ermitteln...
                    Dim myMitarbeiterList As New List(Of Mitarbeiter)
                    For Each rowMA As DataRow In myMADataset.Tables(0).Rows

                        ' Missing entry or exit dates stay as empty Nullable values rather than a
                        ' default date.
                        Dim tmpEintrittDate As Date? = New Date?
                        Dim tmpAustrittDate As Date? = New Date?

                        If rowMA.Item("DatumEintritt") IsNot DBNull.Value Then tmpEintrittDate = Convert.ToDateTime(rowMA.Item("DatumEintritt"))
                        If rowMA.Item("DatumAustritt") IsNot DBNull.Value Then tmpAustrittDate = Convert.ToDateTime(rowMA.Item("DatumAustritt"))

                        Dim myMA As New Mitarbeiter With {.Name1 = rowMA.Item("Name1"),
                                                          .Nummer = rowMA.Item("Nummer"),
                                                          .DatumEintritt = tmpEintrittDate,
                                                          .DatumAustritt = tmpAustrittDate}

                        ' Looks up the assignment row for this crew and employee in the cached
                        ' assignment table. For KO_Index 3 and Nummer "105" the filter is:
                        ' KO_Index = 3 AND Nummer = '105'.
                        Dim rows() As DataRow = myKolMADataset.Tables(0).Select("KO_Index = " & intKoIndex.ToString() & " AND Nummer = '" + rowMA.Item("Nummer") + "'")
                        If rows.Length > 0 Then
                            myMA.Checked = True
                        Else
                            myMA.Checked = False
                        End If

                        myMitarbeiterList.Add(myMA)
                    Next

                    ' Orange is used when Farbe is NULL. Otherwise the stored text is parsed by
                    ' ColorConverter, and text it cannot parse throws into the Catch below, which
                    ' discards all crews.
                    tmpMedienColour = Windows.Media.Colors.Orange
                    tmpMedianBrush = New Windows.Media.SolidColorBrush(Windows.Media.Colors.Orange)
                    If Not IsDBNull(row.Item("Farbe")) Then
                        tmpMedienColour = Windows.Media.ColorConverter.ConvertFromString(row.Item("Farbe"))
                        tmpMedianBrush = New Windows.Media.SolidColorBrush(tmpMedienColour)
                    End If

                    myList.Add(New Kolonne With {.KO_Index = row.Item("KO_Index"),
                                                 .Bezeichnung = row.Item("Bezeichnung"),
                                                 .KurzBezeichnung = row.Item("Kurzbezeichnung"),
                                                 .Mitarbeiter = myMitarbeiterList,
                                                 .MediaColor = tmpMedienColour,
                                                 .MediaBrush = tmpMedianBrush})
                Next


                Return myList

            Catch ex As Exception
                ' Unlike most loaders here, the error is shown to the user through CdMsgBox before
                ' the empty list is returned.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
                Return New List(Of Kolonne)
            End Try

        End Function

#End Region

#Region "Zusätzliche Mitarbeiter (aus der VelveLor MitarbeiterZuordnung)"

        ''' <summary>
        ''' Reads no database: it filters the cached assignment DataSet for one project number and
        ''' an inclusive date range. It returns each matching MA_Nummer once, in first-seen order.
        ''' </summary>
        Public Shared Function GetDataMitarbeiterWinPlanerProjektDatum(pstrPrjNr As String, pdatVon As Date, pdatBis As Date) As List(Of String)

            Dim myList As New List(Of String)
            Dim myData As System.Data.DataSet = AppSettings.MitarbeiterZuordnungWinPlaner


            Dim strFilter As String
            ' Both date bounds are inclusive, and the dates are inserted into the filter as text.
            strFilter = "PR_Nummer = '" & pstrPrjNr & "' AND (Datum >= '" & pdatVon & "' AND Datum <= '" & pdatBis & "')"

            Try


                ' An empty table returns at once without filtering.
                If myData.Tables(0).Rows.Count = 0 Then
                    '*** VelveLor nicht angebunden, daher leer zurückliefern
                    Return myList
                End If

                Dim rows() As DataRow = myData.Tables(0).Select(strFilter)

                For Each row As DataRow In rows
                    ' IndexOf keeps the list distinct. Rows for A, B, A give [A, B].
                    If myList.IndexOf(row("MA_Nummer")) < 0 Then
                        myList.Add(row("MA_Nummer"))
                    End If
                Next

                Return myList

            Catch ex As Exception
                ' On an exception the list collected so far is returned, which may be empty or
                ' partial.
                Return myList
            End Try

        End Function

#End Region

#Region "Lesen der aktuellen Lohnwerte aus der Nachkalkulation (=BZP-Daten)"

        ''' <summary>
        ''' Sums every positive hour value in the numbered Stunden_1 to Stunden_MaxColorIndex
        ''' columns over all wage rows of one project with the given repair flag. If pDatList is
        ''' supplied, it also collects each distinct row date as dd.MM.yyyy. Because the rows are
        ''' ordered by Datum, the dates are added in ascending order.
        ''' </summary>
        Public Shared Function GetDataNachkalkulation(ByRef pstrPrjNr As String, pbolReparatur As Boolean, Optional pbolStundenNichtRechnen As Boolean = False, Optional ByRef pDatList As List(Of String) = Nothing) As Double

            Try

                Dim total As Double = 0

                Dim con As New SqlConnection(AppSettings.ConnectionString_SQLClient)
                ' The repair flag is written as a 'TRUE' or 'FALSE' literal. The project number is
                ' passed as a parameter, with Nothing sent as an empty string.
                Dim strSQL As String = "SELECT * FROM Nachka_Lohnwerte WHERE PrjNr = @PrjNr AND Reparatur = " + IIf(pbolReparatur = True, "'TRUE'", "'FALSE'") + " ORDER BY Datum"
                Dim com As SqlCommand = New SqlCommand(strSQL, con)
                com.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))

                Dim dA As New SqlDataAdapter
                con.Open()

                dA.SelectCommand = com

                Dim myDataSet As New DataSet
                Dim iRowsZaehler As Integer
                Try
                    iRowsZaehler = dA.Fill(myDataSet)
                Finally
                    con.Close()
                End Try
                con = Nothing

                If iRowsZaehler > 0 Then
                    For Each row As DataRow In myDataSet.Tables(0).Rows

                        If Not IsNothing(pDatList) Then
                            Dim tmpDat = CType(row.Item("Datum"), Date).ToString("dd.MM.yyyy")
                            ' List.Find returns Nothing for a string that is absent, so each date
                            ' is added only once.
                            If IsNothing(pDatList.Find(Function(x) x = tmpDat)) Then
                                pDatList.Add(tmpDat)
                            End If
                        End If

                        ' Each slot i has a Stunden_i column and a LohnartRecNr_i column. NULL and
                        ' non-positive hours are skipped.
                        For i As Integer = 1 To MaxColorIndex
                            If Not IsDBNull(row.Item("Stunden_" & i.ToString())) Then
                                If row.Item("Stunden_" & i.ToString()) > 0 Then

                                    Dim tmpStd As Single = CType(row.Item("Stunden_" & i.ToString()), Single)

                                    ' With the flag set, hours whose wage type is marked
                                    ' StundenNichtRechnen count as zero. For a row with Stunden_1
                                    ' = 8 and Stunden_2 = 2, where slot 2's wage type is marked,
                                    ' the row adds 8 with the flag and 10 without it. A wage type
                                    ' missing from AppSettings.Lohnarten is still counted.
                                    If pbolStundenNichtRechnen Then
                                        Dim LAJRecNr As Integer = row.Item("LohnartRecNr_" & i.ToString())
                                        Dim myLA As DataObjects.Lohnart = AppSettings.Lohnarten.Find(Function(la) la.RecordNr = LAJRecNr)
                                        If Not IsNothing(myLA) Then
                                            If myLA.StundenNichtRechnen Then
                                                tmpStd = 0
                                            End If
                                        End If
                                    End If


                                    total = total + tmpStd
                                End If
                            End If
                        Next
                    Next

                End If

                Return total

            Catch ex As Exception
                ' After the error is shown, execution reaches End Function, so the function
                ' returns the Double default of 0.
                CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            End Try

        End Function

        ''' <summary>
        ''' Counts wage rows that match the planned work days of one construction phase. First it
        ''' reads the distinct Datum/Nummer pairs planned for the BZPGUID, excluding Nummer '9999'.
        ''' It then maps each Nummer to a RecordNr through AppSettings.Mitarbeiter and queries
        ''' Nachka_Lohnwerte with one OR clause per pair. If no pairs are found, it falls through
        ''' and returns 0.
        ''' </summary>
        Public Shared Function GetDataNachkalkulationFromBZPGuid(pstrBZPGUID As String, pstrPrjNr As String) As Integer

            Dim con As New SqlConnection(AppSettings.ConnectionString_SQLClient)

            Try

                Dim strSQL As String = "SELECT DISTINCT Datum, Nummer FROM Plan_Projektdaten WHERE BZPGUID = @BZPGUID AND Nummer <> '9999'"
                Dim com As SqlCommand = New SqlCommand(strSQL, con)
                com.Parameters.AddWithValue("@BZPGUID", If(pstrBZPGUID, String.Empty))

                Dim dA As New SqlDataAdapter
                con.Open()

                dA.SelectCommand = com

                Dim myDataSet As New DataSet
                Dim iRowsZaehler As Integer = dA.Fill(myDataSet)

                If iRowsZaehler > 0 Then
                    Dim strFilter As String = String.Empty

                    For Each row As DataRow In myDataSet.Tables(0).Rows
                        Dim myMA As Mitarbeiter = AppSettings.Mitarbeiter.Find(Function(ma) ma.Nummer = row("Nummer"))
                        If Not IsNothing(myMA) Then
                            Dim intMa As Integer = myMA.RecordNr
                            ' Each clause requires a matching date, employee and project, with
                            ' Stunden_1 > 0. Planned employees that are not in the cache add no
                            ' clause.
                            strFilter = strFilter & "(Datum = '" & CType(row.Item("Datum"), Date).ToString("dd.MM.yyyy") & "' AND MitarbeiterRecNr = " & intMa.ToString() & " AND PrjNr = @PrjNr AND Stunden_1 > 0) OR "
                        End If
                    Next

                    If strFilter.Length > 0 Then
                        ' Removes the trailing "OR " (three characters). "(a) OR (b) OR " becomes
                        ' "(a) OR (b) " and leaves a harmless space.
                        strFilter = strFilter.Substring(0, strFilter.Length - 3)
                    End If
                    ' If none of the planned employees are known, there is nothing to query.
                    If strFilter.Length = 0 Then Return 0

                    'SQL-Statement für Lohnwerte-Tabelle
                    Dim strSQLNK As String = "SELECT MitarbeiterRecNr FROM Nachka_Lohnwerte where " & strFilter
                    ' The second query reuses the connection, which is still open from the first
                    ' fill; the Finally closes it.
                    Dim com2 As SqlCommand = New SqlCommand(strSQLNK, con)
                    com2.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                    dA.SelectCommand = com2
                    ' Fill returns the number of rows the second query added, which is the count
                    ' returned to the caller. The rows themselves are not used further.
                    iRowsZaehler = dA.Fill(myDataSet)
                    Return iRowsZaehler
                End If


            Catch ex As Exception
                Windows.MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinBZP.ProjektData.GetDataNachkalkulationFromBZPGuid()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                ' Errors show a message box and count as zero matches.
                Return 0
            Finally
                If con.State = ConnectionState.Open Then
                    con.Close()
                    con = Nothing
                End If
            End Try

        End Function

#End Region

#Region "Bauphasen-GUIDs (aus SQL-Server)"

        ''' <summary>
        ''' Runs the same query as GetDataBauphasenBZPGUID but returns the raw DataSet. After an
        ''' error, the returned empty DataSet has no tables, so callers that index Tables(0) must
        ''' check Tables.Count first.
        ''' </summary>
        Public Shared Function GetBZPGUIDBauphasen() As DataSet

            Dim myDataSet As New DataSet
            Dim con As New SqlConnection(AppSettings.ConnectionString_SQLClient)

            Try

                Dim strSQL As String = "SELECT BZPGUID FROM Plan_BZP_Bauphasen"
                Dim com As SqlCommand = New SqlCommand(strSQL, con)

                Dim dA As New SqlDataAdapter
                con.Open()

                dA.SelectCommand = com

                Dim iRowsZaehler As Integer = dA.Fill(myDataSet)
                Return myDataSet

            Catch ex As Exception
                Windows.MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinBZP.ProjektData.GetBZPGUIDBauphasen()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                Return New DataSet
            Finally
                ' Closes the connection on both the success and error paths, because the Return
                ' inside Try still runs this Finally.
                If con.State = ConnectionState.Open Then
                    con.Close()
                    con = Nothing
                End If
            End Try

        End Function

#End Region

    End Class
End Namespace
