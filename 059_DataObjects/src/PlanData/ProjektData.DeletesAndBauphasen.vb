' Deletes planning, wage and master data from the SQL Server planning tables and reads a few
' lookup sets, with each method opening its own SqlConnection from
' AppSettings.ConnectionString_SQLClient and closing it when done. The cascading deletes
' (DeleteMitarbeiter, DeleteProjekt, DeleteStandardProjekt) run several ExecuteNonQuery calls one
' after another on that one connection, and each statement takes effect on its own, so a failure
' partway leaves the earlier deletes applied. DeleteProjekt first calls
' PlanBZPData.GetDataLohnwerteZeitraum and refuses to delete while Lohnwerte are booked. Lookups
' resolve employees and standard projects against the in-memory lists AppSettings.Mitarbeiter and
' AppSettings.ProjektListStandard. Errors surface differently per method: a CdMsgBox dialog, a
' MessageBox, a Nothing or empty result, or text in a ByRef argument.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports Telerik.Windows.Controls
Imports Common.VB
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports CommonPlanBZP.Classes

Imports DataObjects

Namespace PlanData

Partial Public Class ProjektData


#Region "Select and Get-Functions"

    ''' <summary>
    ''' Removes Nachka_Lohnwerte rows for one project and Reparatur flag whose Datum lies inside the
    ''' inclusive range from pdatStichtagVon to pdatStichtagBis. It returns the number of rows
    ''' deleted. If pstrNummer is non-empty but matches no entry in AppSettings.Mitarbeiter, the
    ''' employee filter is left off and rows of every employee in the range are deleted.
    ''' </summary>
    Public Shared Function DeleteLohnwerteMitarbeiterProjektDatumSelektiv(ByVal pstrNummer As String, pstrPrjNr As String, pbolReparatur As Boolean, pdatStichtagVon As Date, pdatStichtagBis As Date) As Integer
        Dim datareturn As Integer = 0
        Try
            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()
            ' Reparatur is compared with the literal text 'TRUE' or 'FALSE'. Both date bounds are
            ' written as dd.MM.yyyy text, so SQL Server has to read them in that day-first form.
            ' The statement ends with a space so that an appended AND clause joins cleanly.
            Dim strSQL As String = "DELETE FROM Nachka_Lohnwerte WHERE (PrjNr = @PrjNr AND Reparatur = " & IIf(pbolReparatur, "'TRUE'", "'FALSE'") & ") AND ((Datum >= '" & pdatStichtagVon.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatStichtagBis.ToString("dd.MM.yyyy") & "')) "

            If Not pstrNummer = String.Empty Then
                Dim objMitarbeiter As DataObjectMitarbeiter =
                    AppSettings.Mitarbeiter.Find(Function(be) be.Nummer = pstrNummer)

                If Not IsNothing(objMitarbeiter) Then
                    ' The filter uses the employee's RecordNr from the cached list, not the Nummer
                    ' that was passed in, so the number must resolve through
                    ' AppSettings.Mitarbeiter first.
                    strSQL = strSQL & "AND (MitarbeiterRecNr = " & objMitarbeiter.RecordNr.ToString() & ")"
                End If
            End If

            Dim myCommand As New SqlCommand(strSQL, myConnection)
            ' Coalescing Nothing to an empty string always gives the parameter a value, so a
            ' missing project number matches only rows whose PrjNr is empty.
            myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            datareturn = myCommand.ExecuteNonQuery()

            myConnection.Close()
            myConnection = Nothing
            Return datareturn
        Catch ex As Exception
            ' Because datareturn is still 0 here, callers get the same result for a failed delete
            ' as for a delete that matched nothing.
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
            Return datareturn
        End Try
    End Function

    ''' <summary>
    ''' Removes one employee everywhere they are referenced. The steps delete the master row in
    ''' SMitarb_Stammdaten, then delete all Plan_Projektdaten entries with that Nummer, then clear
    ''' the employee as driver. Nothing is returned, and errors are only shown in a dialog.
    ''' </summary>
    Public Shared Sub DeleteMitarbeiter(ByVal pstrNummer As String)
        Try

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()
            Dim strSQL As String = "DELETE FROM SMitarb_Stammdaten WHERE Nummer = @Nummer"
            Dim myCommand As New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim datareturn As Integer = myCommand.ExecuteNonQuery()

            strSQL = "DELETE FROM Plan_Projektdaten WHERE Nummer = @Nummer"
            myCommand = New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            datareturn = myCommand.ExecuteNonQuery()

            ' Vehicles and machines are kept and only lose their driver, so
            ' GetDataFahrzeugeMaschinen afterwards maps them to FahrerIndex 0, the "[kein Fahrer]"
            ' entry.
            Dim strSQL1 As String = "UPDATE Plan_Fahrzeuge_Maschinen SET FahrerNummer = NULL where FahrerNummer = @Nummer"
            myCommand = New SqlCommand(strSQL1, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            datareturn = myCommand.ExecuteNonQuery()

            myConnection.Close()
            myConnection = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Sub DeletePrjDatenByGUIDs(ByVal pstrGUIDList As List(Of String))
        Try

            Dim strSQL As String = "DELETE FROM Plan_Projektdaten WHERE ("
            Dim lstParameter As New List(Of SqlParameter)
            For Each GUID As String In pstrGUIDList
                ' lstParameter.Count grows by one each pass, which gives every GUID a distinct
                ' parameter name.
                Dim strParameter As String = "@GUID" & lstParameter.Count.ToString
                strSQL = strSQL & "GUID = " & strParameter & " OR "
                lstParameter.Add(New SqlParameter(strParameter, If(GUID, String.Empty)))
            Next

            ' Cuts the last four characters, the trailing " OR ", and closes the parenthesis. This
            ' relies on the loop having appended at least one term.
            strSQL = strSQL.Substring(0, strSQL.Length - 4) & ")"

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()
            Dim myCommand As New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddRange(lstParameter.ToArray)
            Dim datareturn As Integer = myCommand.ExecuteNonQuery()
            myConnection.Close()
            myConnection = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the deletes ran. It returns False if reading Lohnwerte failed, if any
    ''' Lohnwerte are booked, or on an exception. Without pdatStichtag the whole project is removed.
    ''' With a Stichtag, only that day's Projektdaten, ZUSATZ_INFO and ProjektStart rows are
    ''' removed, and Plan_BZP_Projekte and Plan_BZP_Bauphasen are left untouched.
    ''' </summary>
    Public Shared Function DeleteProjekt(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, Optional ByVal pdatStichtag As Date? = Nothing) As Boolean
        Try
            Dim strError As String = ""
            ' pdatStichtag is passed as both the start and the end bound of the Lohnwerte lookup.
            Dim dataLohnwerteZeitraum As DataSet = PlanBZPData.GetDataLohnwerteZeitraum(pdatStichtag, pdatStichtag, strError, pstrPrjNr, pbolReparatur, Nothing)
            If Not String.IsNullOrEmpty(strError) Then
                Dim msg1 As String = "Fehler beim Einlesen der Lohnwerte."
                CdMsgBox.ShowMsg(msg1, "Fehlermeldung", msg1 + vbNewLine + vbNewLine + strError,
                                         "Details", Windows.MessageBoxButton.OK,
                                         Windows.MessageBoxImage.Error, Windows.MessageBoxResult.None)
                Return False
            End If

            Dim lstDates As New List(Of Date)
            For Each row As DataRow In dataLohnwerteZeitraum.Tables(0).Rows
                Dim datDate As Date? = DataAccess.CDate(row("Datum"))
                If datDate.HasValue Then
                    lstDates.Add(datDate.Value)
                End If
            Next

            ' Duplicates are removed and the dates sorted ascending, so the message lists each
            ' booked day once, in chronological order.
            lstDates = (From dat In lstDates.Distinct Order By dat Ascending Select dat).ToList

            ' Any booked date blocks the delete, and the user is told to remove the Lohnwerte in
            ' the Nachkalkulation first.
            If lstDates.Count > 0 Then
                Dim msg As String = "Auf das Projekt: " & pstrPrjNr & " wurden " & If(pdatStichtag.HasValue, "am " & pdatStichtag.Value.ToString("dd.MM.yyyy"), "an folgenden Tagen") & " Lohnwerte in der Nachkalkulation verbucht" & If(pdatStichtag.HasValue, ".", ":") & vbNewLine
                ' With a Stichtag the message names only that day. Without one it lists the booked
                ' days.
                If Not pdatStichtag.HasValue Then
                    For iCnt = 0 To lstDates.Count - 1
                        ' At most ten dates are listed. With 13 dates, indices 0 to 9 are printed,
                        ' then at iCnt 10 the "und an weiteren Tagen..." line is added and the
                        ' loop ends. With exactly 10 dates, no such line appears.
                        If iCnt >= 10 Then
                            msg = msg & "und an weiteren Tagen..." & vbNewLine
                            Exit For
                        Else
                            msg = msg & lstDates(iCnt).ToString("dd.MM.yyyy") & vbNewLine
                        End If
                    Next
                End If
                msg = msg & "Löschen Sie zunächst die Lohnwerte in der Nachkalkulation."

                Windows.MessageBox.Show(msg, "Prüfe Daten aus der Nachkalkulation...", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Information)
                Return False
            End If

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            If pdatStichtag Is Nothing Then

                ' Plan_BZP_Projekte, Plan_Projektdaten and Plan_BZP_Bauphasen are filtered by
                ' Reparatur, written by Boolean.ToString as 'True' or 'False'. Plan_ZUSATZ_INFO
                ' and Plan_ProjektStart below match on PrjNr alone, so their rows go for both
                ' Reparatur values of that number.
                Dim strSQL As String = "DELETE FROM Plan_BZP_Projekte WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "'"
                Dim myCommand As New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                Dim datareturn As Integer = myCommand.ExecuteNonQuery()

                strSQL = "DELETE FROM Plan_Projektdaten WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "'"
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()

                strSQL = "DELETE FROM Plan_BZP_Bauphasen WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "'"
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()

                strSQL = "DELETE FROM Plan_ZUSATZ_INFO WHERE PrjNr = @PrjNr"
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()

                strSQL = "DELETE FROM Plan_ProjektStart WHERE PrjNr = @PrjNr"
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()
            Else
                'Projektdaten des Stichtags
                Dim strSQL As String = "DELETE FROM Plan_Projektdaten WHERE PrjNr = @PrjNr AND Reparatur = '" & pbolReparatur.ToString & "' AND Datum = '" & pdatStichtag.Value.ToString("dd.MM.yyyy") & "'"
                Dim myCommand As New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                Dim datareturn As Integer = myCommand.ExecuteNonQuery()

                'Zusatzinfos
                strSQL = "DELETE FROM Plan_ZUSATZ_INFO WHERE PrjNr = @PrjNr AND Datum = '" & pdatStichtag.Value.ToString("dd.MM.yyyy") & "'"
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()

                'PrjStart
                strSQL = "DELETE FROM Plan_ProjektStart WHERE PrjNr = @PrjNr AND DatumZeit >= '" & pdatStichtag.Value.ToString("dd.MM.yyyy") & "' AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatStichtag.Value).ToString & "'"
                ' The ProjektStart filter spans from the Stichtag up to, but not including, the
                ' following day. This catches entries at any time of day on the Stichtag, because
                ' DatumZeit carries a time.
                myCommand = New SqlCommand(strSQL, myConnection)
                myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
                datareturn = myCommand.ExecuteNonQuery()
            End If

            myConnection.Close()
            myConnection = Nothing
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes a standard project definition together with every Plan_Projektdaten row that carries
    ''' its StdPrjIndex, whatever their PrjNr.
    ''' </summary>
    Public Shared Sub DeleteStandardProjekt(ByVal pintStdPrjIndex As Integer)
        Try

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            Dim strSQL As String = "DELETE FROM Plan_BZP_ProjekteStandard WHERE StdPrjIndex = " & pintStdPrjIndex.ToString
            Dim myCommand As New SqlCommand(strSQL, myConnection)
            Dim datareturn As Integer = myCommand.ExecuteNonQuery()

            strSQL = "DELETE FROM Plan_Projektdaten WHERE StdPrjIndex = " & pintStdPrjIndex.ToString
            myCommand = New SqlCommand(strSQL, myConnection)
            datareturn = myCommand.ExecuteNonQuery()

            myConnection.Close()
            myConnection = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the planned entries of one resource within the inclusive date range, restricted to
    ''' the standard project pStdPrjIndex and to PrjNr '99999999'.
    ''' </summary>
    Public Shared Sub DeleteStdPrjResourceZeitraum(ByVal pstrNummer As String, ByVal pintFMIndex As Integer, ByVal pStdPrjIndex As Integer, pdatStichtagVon As Date, pdatStichtagBis As Date)
        Try
            'PrjNr = 99999999 = verplante Ressourcen bzw. nicht zuordbar zu vorhandenen Projekten
            Dim strSQL As String = "DELETE FROM Plan_Projektdaten WHERE PrjNr = '99999999' "

            'Personen können mehrmals im Geschäftsjahr auftauchen. Es wird daher immer nach der Personalnummer
            'und nicht nach FM_Index gesucht.
            If pintFMIndex > 0 Then
                ' A positive pintFMIndex selects a vehicle or machine by FM_Index. A value of 0 or
                ' below falls back to matching the Nummer.
                strSQL = strSQL & "AND FM_Index = " & pintFMIndex.ToString
            Else
                strSQL = strSQL & "AND Nummer = @Nummer"
            End If

            strSQL = strSQL & " AND (Datum >= '" & pdatStichtagVon.ToString("dd.MM.yyyy") & "'" &
                " AND Datum <= '" & pdatStichtagBis.ToString("dd.MM.yyyy") & "')" &
                " AND StdPrjIndex = " & pStdPrjIndex.ToString

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()
            Dim myCommand As New SqlCommand(strSQL, myConnection)
            ' @Nummer is added in both branches. In the FM_Index branch the SQL does not reference
            ' it.
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim datareturn As Integer = myCommand.ExecuteNonQuery()
            myConnection.Close()
            myConnection = Nothing
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes an employee's entries in the inclusive date range that belong to the standard
    ''' project whose Bezeichnung is exactly "Schule" in AppSettings.ProjektListStandard. If no such
    ''' entry exists, objStdProjekt is Nothing, reading StdPrjIndex throws, and the Catch shows the
    ''' error without deleting anything.
    ''' </summary>
    Public Shared Sub DeleteUnterrichtTagesplanung(ByVal pstrNummer As String, pdatStichtagVon As Date, pdatStichtagBis As Date)
        Try

            Dim objStdProjekt As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.Bezeichnung = "Schule")
            Dim strSQL As String = "DELETE FROM Plan_Projektdaten WHERE Nummer = @Nummer AND (Datum >= '" & pdatStichtagVon.ToString("dd.MM.yyyy") & "' AND Datum <= '" & pdatStichtagBis.ToString("dd.MM.yyyy") & "') AND StdPrjIndex = " & objStdProjekt.StdPrjIndex.ToString
            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()
            Dim myCommand As New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim datareturn As Integer = myCommand.ExecuteNonQuery()
            myConnection.Close()
            myConnection = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Public Shared Function GetAdressdatenProjektVelveLor(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) As DataSet
        Dim myConnection As SqlConnection
        Try
            Dim myDatenset As New DataSet
            myConnection = New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim strSQL As String = "SELECT HName1, HStraße, HPLZ, HOrt, BAdresse FROM " &
                IIf(pbolReparatur, "Repara_Vormaske", "Projek_Vormaske") & " WHERE " & IIf(pbolReparatur, "RepNr", "PrjNr") & " = @PrjNr"

            Dim myCommand As New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            Dim myAdapter As New SqlDataAdapter

            myConnection.Open()
            myAdapter.SelectCommand = myCommand
            myAdapter.Fill(myDatenset)

            myConnection.Close()
            myConnection = Nothing
            Return myDatenset
        Catch ex As Exception
            ' The connection is closed here only when it was already open at the moment of
            ' failure. Callers must expect Nothing as the result.
            If myConnection.State = ConnectionState.Open Then
                myConnection.Close()
                myConnection = Nothing
            End If
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads every BZPGUID in Plan_BZP_Bauphasen. On error it shows a message and returns a DataSet
    ''' with no tables at all, so a caller reading Tables(0) must check Tables.Count. The Finally
    ''' block closes the connection on both paths.
    ''' </summary>
    Public Shared Function GetBZPGUIDBauphasen() As DataSet
        Dim myDatenset As New DataSet
        Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Try

            Dim strSQL As String = "SELECT BZPGUID FROM Plan_BZP_Bauphasen"

            Dim myCommand As New SqlCommand(strSQL, myConnection)
            Dim myAdapter As New SqlDataAdapter

            myConnection.Open()
            myAdapter.SelectCommand = myCommand
            myAdapter.Fill(myDatenset)
            Return myDatenset
        Catch ex As Exception
            Windows.MessageBox.Show("Fehler: " & ex.Message & " in Modul:WinBZP.ProjektData.GetBZPGUIDBauphasen()", "Fehlermeldung...", Windows.MessageBoxButton.OK, Windows.MessageBoxImage.Error)
            Return New DataSet
        Finally
            If myConnection.State = ConnectionState.Open Then
                myConnection.Close()
                myConnection = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Opens a connection only to report the database name, data source, server version and
    ''' workstation id through the ByRef arguments. There is no Try, so a failing Open reaches the
    ''' caller, and the function returns no value of its own.
    ''' </summary>
    Public Shared Function GetConnectionInfos(ByRef pstrDatabase As String, ByRef pstrDataSource As String, ByRef pstrServerVersion As String, ByRef pstrWorkstation As String)
        Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        myConnection.Open()
        pstrDatabase = myConnection.Database
        pstrDataSource = myConnection.DataSource
        pstrServerVersion = myConnection.ServerVersion
        pstrWorkstation = myConnection.WorkstationId
        myConnection.Close()
        myConnection = Nothing
    End Function

    ''' <summary>
    ''' Reads the employee's PrjNr '99999999' entries from 01.01. to 31.12. of pintJahr and returns
    ''' each entry's Datum and StdPrjIndex. A pintStdPrjIndex of 0 or below includes all standard
    ''' projects. On error it returns Nothing and puts the message into pstrErrorText, which is left
    ''' unchanged on success.
    ''' </summary>
    Public Shared Function GetDataAuswertungFehlzeitenJahresübersicht(ByVal pstrNummer As String, ByVal pintStdPrjIndex As Integer, pintJahr As Integer, ByRef pstrErrorText As String) As List(Of DataObjectAuswertungAbwesenheitJahresübersicht)
        Dim myDataset As New DataSet
        Dim lstData As New List(Of DataObjectAuswertungAbwesenheitJahresübersicht)
        Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
        Dim strSQL As String
        Dim myCommand As SqlCommand
        Try

            'Ressource
            'PrjNr = 99999999 = verplante Ressourcen bzw. nicht zuordbar zu vorhandenen Projekten
            strSQL = "SELECT * FROM Plan_Projektdaten" &
                        " WHERE PrjNr = '99999999' AND Nummer = @Nummer" &
                        " AND (Datum >= '01.01." & pintJahr.ToString() & "' AND Datum <= '31.12." & pintJahr.ToString() & "')"

            If pintStdPrjIndex > 0 Then
                strSQL = strSQL & " AND StdPrjIndex = " & pintStdPrjIndex.ToString()
            End If

            myCommand = New SqlCommand(strSQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            Dim myAdapter As New SqlDataAdapter

            myConnection.Open()
            myAdapter.SelectCommand = myCommand
            myAdapter.Fill(myDataset)
            myConnection.Close()
            myConnection = Nothing

            ' CDate throws on a null Datum, which sends the whole call into the Catch, so one bad
            ' row makes the result Nothing.
            For Each row As DataRow In myDataset.Tables(0).Rows
                lstData.Add(
                    New DataObjectAuswertungAbwesenheitJahresübersicht() With
                    {
                           .Datum = CDate(row("Datum")), .StdPrjIndex = DataAccess.CInt(row("StdPrjIndex"))
                        })
            Next

            Return lstData
        Catch ex As Exception
            pstrErrorText = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Loads the whole Plan_BZP_Bauphasen table once and then looks up each requested BZPGUID in
    ''' memory. The result follows the order of the input list, skips GUIDs that are not found and
    ''' repeats duplicates. An empty list returns at once without a query, and any error gives an
    ''' empty list.
    ''' </summary>
    Public Shared Function GetDataBauphasen(ByVal pBauphasenList As List(Of String)) As List(Of DataObjectBauphase)
        Try
            If pBauphasenList.Count = 0 Then Return New List(Of DataObjectBauphase)

            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim myCommand As New SqlCommand("SELECT * FROM Plan_BZP_Bauphasen", myConnection)
            Dim myAdapter As New SqlDataAdapter
            Dim myDatenset As New DataSet

            myConnection.Open()
            myAdapter.SelectCommand = myCommand
            myAdapter.Fill(myDatenset)
            myConnection.Close()
            myConnection = Nothing

            Dim lstDataAll As New List(Of DataObjectBauphase)
            If myDatenset.Tables(0).Rows.Count > 0 Then
                For Each strBZPGUID As String In pBauphasenList
                    ' DataTable.Select takes a filter expression, so single quotes in the GUID are
                    ' doubled to stay literal. A Nothing entry becomes an empty string.
                    Dim dataRows() As DataRow = myDatenset.Tables(0).Select("BZPGUID = " & "'" & If(strBZPGUID, String.Empty).Replace("'", "''") & "'")

                    If dataRows.Count > 0 Then
                        Dim bolGerüst As Boolean = False
                        ' A DBNull in Gerüst counts as False. When several rows share a BZPGUID,
                        ' only the first is used.
                        If Not IsDBNull(dataRows(0)("Gerüst")) AndAlso CBool(dataRows(0)("Gerüst")) Then
                            bolGerüst = True
                        End If
                        lstDataAll.Add(New DataObjectBauphase With
                                       {
                                           .BZPGUID = dataRows(0)("BZPGUID").ToString.Trim,
                                           .Bezeichnung = CStr(dataRows(0)("Bezeichnung")),
                                           .Gerüst = bolGerüst
                                       })
                    End If
                Next
            End If

            Return lstDataAll
        Catch ex As Exception
            Return New List(Of DataObjectBauphase)
        End Try
    End Function

    ''' <summary>
    ''' Vehicles and machines share Plan_Fahrzeuge_Maschinen and are told apart by FM_Index range.
    ''' The range bounds come from PlanBZPData.GetMinFMIndex and GetMaxFMIndex for the chosen
    ''' ResourceTyp. With pbolAktiv, the default, only rows with Anzeigen = 'true' are read. Results
    ''' are ordered by Bezeichnung, and any error returns an empty list.
    ''' </summary>
    Public Shared Function GetDataFahrzeugeMaschinen(ByVal pbolFahrzeuge As Boolean, Optional pbolAktiv As Boolean = True) As List(Of DataObjectFahrzeugMaschine)
        Try
            Dim ResType As ResourceTyp = If(pbolFahrzeuge, ResourceTyp.Fahrzeug, ResourceTyp.Maschine)
            Dim intMinFMIndex As Integer = CommonPlanBZP.Classes.PlanBZPData.GetMinFMIndex(ResType)
            Dim intMaxFMIndex As Integer = CommonPlanBZP.Classes.PlanBZPData.GetMaxFMIndex(ResType)

            Dim lstData As New List(Of DataObjectFahrzeugMaschine)
            Dim myDataset As New DataSet
            Dim myConnection As New SqlConnection(AppSettings.ConnectionString_SQLClient)

            Dim strSQL As String = "SELECT * FROM Plan_Fahrzeuge_Maschinen where "
            strSQL = strSQL & "(FM_Index >= " & intMinFMIndex.ToString &
                    " AND FM_Index <= " & intMaxFMIndex.ToString & ")"
            If pbolAktiv Then strSQL = strSQL & " AND (Anzeigen = 'true')"
            strSQL = strSQL & " ORDER BY Bezeichnung"

            Dim myCommand As New SqlCommand(strSQL, myConnection)
            Dim myAdapter As New SqlDataAdapter

            myConnection.Open()
            myAdapter.SelectCommand = myCommand
            myAdapter.Fill(myDataset)
            myConnection.Close()
            myConnection = Nothing

            ' The driver list is a new list holding the cached employees plus a placeholder at
            ' index 0, so FahrerIndex 0 stands for no driver. AppSettings.Mitarbeiter itself is
            ' not changed, and every returned object shares this one list instance.
            Dim lstMitarbeiter As New List(Of DataObjectMitarbeiter)
            lstMitarbeiter.AddRange(AppSettings.Mitarbeiter)
            lstMitarbeiter.Insert(0, New DataObjectMitarbeiter With {.Name1 = "[kein Fahrer]"})
            For Each row As DataRow In myDataset.Tables(0).Rows
                ' Anzeigen defaults to True when DBNull. GUID is freshly generated on every call,
                ' so it identifies an object only within one load. FahrerIndex reads the
                ' FahrerNummer set earlier in the same initializer and is resolved through
                ' GetFahrerIndex against the shared list.
                lstData.Add(New DataObjectFahrzeugMaschine With {
                                .Anzeigen = IIf(IsDBNull(row("Anzeigen")), True, row("Anzeigen")),
                                .FM_Index = CInt(row("FM_Index")),
                                .Bezeichnung = CStr(row("Bezeichnung")),
                                .Typ = ResType,
                                .GUID = System.Guid.NewGuid.ToString(),
                                .FahrerNummer = IIf(IsDBNull(row("FahrerNummer")), "", row("FahrerNummer")),
                                .FahrerList = lstMitarbeiter,
                                .FahrerIndex = IIf(String.IsNullOrEmpty(.FahrerNummer), 0, GetFahrerIndex(.FahrerNummer, lstMitarbeiter))
                            })
            Next

            Return lstData
        Catch ex As Exception
            Return New List(Of DataObjectFahrzeugMaschine)
        End Try
    End Function

#End Region


End Class
End Namespace
