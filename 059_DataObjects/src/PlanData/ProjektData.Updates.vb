' Writes planning, employee and settings changes back to the SQL database as shared members of the
' partial ProjektData class. Company address and planner settings go through repositories built on
' AppSettings.DataAccess and report failures through a ByRef message string. The other methods
' open their own SqlClient connection from AppSettings.ConnectionString_SQLClient, run UPDATE,
' DELETE and INSERT statements directly, and show any exception in a CdMsgBox error dialog instead
' of rethrowing. Lesson times are kept twice: Plan_Ausbildung holds one summary row per person and
' Unterrichtform, and the Tagesplanung variants expand the same input into one Plan_Projektdaten
' row per qualifying day. Neither form calls the other, so callers needing both must call both.
Imports CommonPlanBZP
Imports CommonPlanBZP.Classes
Imports Dokumentenmanagement.API
Imports DataObjects

Imports ViewModels

Imports System.Collections.ObjectModel

Imports System.Data.OleDb
Imports Telerik.Windows.Controls

Imports SpreadsheetGear
Imports SpreadsheetGear.Charts

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Common.VB.Dialogs
Imports Common.VB.Data.Repositories
Imports Common.VB.Data.Entities
Imports Common.VB.Classes
Imports Common.VB.Extensions
Imports Common.VB.Services

Namespace PlanData
Partial Public Class ProjektData

#Region "Update-Anweisungen"


    Public Shared Sub UpdateFirmenAdresse(ByVal pAdr As FirmenAdresse, ByRef prefstrErrMsg As String)

        ' The message is cleared first so a value left from an earlier call cannot leak through;
        ' the repository may fill it, and an exception replaces it with ErrorHelper text rather
        ' than propagating.
        prefstrErrMsg = ""
        Try
            Dim repo As New FirmenAdresseRepository(AppSettings.DataAccess)
            repo.Update(pAdr, prefstrErrMsg)
        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try

    End Sub

    ''' <summary>
    ''' Persists the display order of wage types by writing each item's Reihenfolge to its row,
    ''' matched by RecordNr.
    ''' </summary>
    Public Shared Sub UpdateLohnartenReihenfolge(pLohnarten As ObservableCollection(Of DataObjectLohnart))
        Dim Connection As SqlClient.SqlConnection = Nothing
        Try

            Dim mySQL As String
            Dim myCommand As SqlClient.SqlCommand

            Connection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Connection.Open()

            ' One UPDATE per item on the same open connection with no transaction, so if a
            ' statement fails midway the rows already updated keep their new order and the rest
            ' keep the old one. An empty collection opens and closes the connection without
            ' writing anything.
            For Each myLohnart In pLohnarten
                mySQL = "UPDATE Nachka_Lohnarten SET Reihenfolge = " & myLohnart.Reihenfolge.ToString & " WHERE RecordNr = " & myLohnart.RecordNr.ToString
                myCommand = New SqlClient.SqlCommand(mySQL, Connection)
                myCommand.ExecuteNonQuery()
            Next

            ' Setting the variable to Nothing after Close keeps the Finally block from disposing
            ' it again; on an exception the variable is still set and Finally disposes it.
            Connection.Close()
            Connection = Nothing


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If Connection IsNot Nothing Then Connection.Dispose()
        End Try
    End Sub


    ''' <summary>
    ''' Writes the editable master data of one employee row, found by RecordNr, building the SET
    ''' list piece by piece because some date columns are only written when a value is present.
    ''' </summary>
    Public Shared Sub UpdateMitarbeiter(ByVal pMitarbeiter As DataObjectMitarbeiter)

        Dim Connection1 As SqlClient.SqlConnection = Nothing
        Try
            Dim mySQL As String
            Connection1 = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Connection1.Open()

            ' The cleaned name is stored back into the passed object, so the caller's instance
            ' shows the same Name1 that is written to the database.
            pMitarbeiter.Name1 = PlanBZPData.RemoveSonderzeichen(pMitarbeiter.Name1)
            ' A missing entry date is replaced by a fixed default, so DatumEintritt is always
            ' written.
            Dim datEintritt As Date = IIf(IsNothing(pMitarbeiter.DatumEintritt), #1/1/2000#, pMitarbeiter.DatumEintritt)

            ' The same @Nummer value goes into both Nummer and Personalnummer, keeping the two
            ' columns equal after every update.
            mySQL = "UPDATE SMitarb_Stammdaten SET Nummer = @Nummer, Personalnummer = @Nummer, Name1 = @Name1, "

            If Not IsNothing(datEintritt) Then
                ' Dates are embedded as text in dd.MM.yyyy form, so the database must accept that
                ' format for the conversion to the column type.
                mySQL += "DatumEintritt = '" & datEintritt.ToString("dd.MM.yyyy") & "', "
            End If

            ' A missing leaving date writes NULL and so clears any stored value, whereas a missing
            ' birthday below leaves the stored column unchanged.
            If Not IsNothing(pMitarbeiter.DatumAustritt) Then
                Dim datAustritt As Date = pMitarbeiter.DatumAustritt
                mySQL += "DatumAustritt = '" & datAustritt.ToString("dd.MM.yyyy") & "', "
            Else
                mySQL += "DatumAustritt = NULL, "
            End If

            If Not IsNothing(pMitarbeiter.Geburtstag) Then
                Dim datGeburtstag As Date = pMitarbeiter.Geburtstag
                mySQL += "Geburtstag = '" & datGeburtstag.ToString("dd.MM.yyyy") & "', "
            End If

            ' Every optional part above ends with a comma, and this Aktiv/Status pair closes the
            ' SET list; any new optional column must be inserted before this line to keep the
            ' statement valid.
            mySQL += "Aktiv = '" + IIf(pMitarbeiter.Aktiv, "true", "false") + "', Status = " + pMitarbeiter.Status.ToString
            mySQL += " WHERE RecordNr = " & pMitarbeiter.RecordNr.ToString
            Dim myCommand As New SqlClient.SqlCommand(mySQL, Connection1)
            myCommand.Parameters.AddWithValue("@Nummer", If(pMitarbeiter.Nummer, String.Empty))
            myCommand.Parameters.AddWithValue("@Name1", If(pMitarbeiter.Name1, String.Empty))
            myCommand.ExecuteNonQuery()

            Connection1.Close()
            Connection1 = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If Connection1 IsNot Nothing Then Connection1.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sets the picture path for every employee row whose Nummer matches; null arguments are
    ''' written as empty strings.
    ''' </summary>
    Public Shared Sub UpdateMitarbeiterBildPfad(ByVal pstrBildPfad As String, pstrNummer As String)

        Try
            Dim mySQL As String
            Dim Connection1 As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Connection1.Open()

            mySQL = "UPDATE SMitarb_Stammdaten SET BildPfad = @BildPfad WHERE Nummer = @Nummer"
            Dim myCommand As New SqlClient.SqlCommand(mySQL, Connection1)
            myCommand.Parameters.AddWithValue("@BildPfad", If(pstrBildPfad, String.Empty))
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            myCommand.ExecuteNonQuery()

            Connection1.Close()
            Connection1 = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Sets the search term of a project identified by PrjNr together with its repair flag, so the
    ''' repair and non-repair entries of the same project number are updated independently. Returns
    ''' True after the statement runs and False after the error dialog has been shown.
    ''' </summary>
    Public Shared Function UpdateSuchbegriff(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean, ByVal pstrSuchbegriff As String) As Boolean

        Try
            Dim mySQL As String
            ' Reparaturprojekt in Plantabelle aktualisieren
            mySQL = "UPDATE Plan_BZP_Projekte SET Suchbegriff = @Suchbegriff WHERE PrjNr = @PrjNr AND Reparatur = " + IIf(pbolReparatur, "'TRUE'", "'FALSE'")
            Dim Connection1 As New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            Dim myCommand1 As New SqlClient.SqlCommand(mySQL, Connection1)
            myCommand1.Parameters.AddWithValue("@Suchbegriff", If(pstrSuchbegriff, String.Empty))
            myCommand1.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
            Connection1.Open()
            myCommand1.ExecuteNonQuery()
            Connection1.Close()
            Connection1 = Nothing

            UpdateSuchbegriff = True

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            UpdateSuchbegriff = False
        End Try
    End Function


    ''' <summary>
    ''' Replaces the block-lesson entry (Unterrichtform 1) of one person in Plan_Ausbildung: all
    ''' existing form-1 rows are deleted, then a single row with all dates is inserted.
    ''' </summary>
    Public Shared Sub UpdateUnterrichtBlock(ByVal pstrNummer As String, pdatBlockunterricht As List(Of Date))

        Dim mySQL As String = String.Empty
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myCommand As SqlClient.SqlCommand

        Try

            myConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            ' Unterrichtszeit in SQl löschen
            mySQL = "DELETE FROM Plan_Ausbildung WHERE Nummer = @Nummer AND Unterrichtform = 1"
            ' Deleting before inserting keeps at most one form-1 row per Nummer; reordering the
            ' two statements would leave the old row alongside the new one.
            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            myCommand.ExecuteNonQuery()

            Dim strUnterrichtszeit As String = String.Empty
            'Unterrichtszeit in string übertragen
            For Each myUnterrichtsDate In pdatBlockunterricht
                ' Dates are joined with a pipe, e.g. three dates become
                ' "dd.MM.yyyy|dd.MM.yyyy|dd.MM.yyyy" once the trailing pipe is removed below.
                strUnterrichtszeit += myUnterrichtsDate.ToString("dd.MM.yyyy") & "|"
            Next
            ' An empty list leaves the string empty, so an empty row is still inserted rather than
            ' none.
            If strUnterrichtszeit.EndsWith("|") Then strUnterrichtszeit = strUnterrichtszeit.Substring(0, strUnterrichtszeit.Length - 1)

            ' Unterrichtszeit in SQL einfügen
            mySQL = "INSERT INTO Plan_Ausbildung (Nummer, Unterrichtform, Unterrichtzeit) VALUES (@Nummer, 1, @Unterrichtzeit)"
            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            myCommand.Parameters.AddWithValue("@Unterrichtzeit", strUnterrichtszeit)
            myCommand.ExecuteNonQuery()

            myConnection.Close()
            myConnection = Nothing


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Turns a list of block-lesson dates into day rows in Plan_Projektdaten for one person,
    ''' limited to the given period and linked to the standard project named "Schule".
    ''' </summary>
    Public Shared Sub UpdateUnterrichtBlockTagesplanung(ByVal pstrNummer As String, pdatBlockunterricht As List(Of Date), pdatStichtagVon As Date, pdatStichtagBis As Date)

        Dim mySQL As String = String.Empty
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myCommand As SqlClient.SqlCommand
        Dim Reparatur As Integer = 0

        Try

            ' The "Schule" standard project supplies StdPrjIndex for every inserted row; without
            ' it the method warns and returns before any connection is opened or any row is
            ' touched.
            Dim myStandardProject As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.Bezeichnung = "Schule")
            If IsNothing(myStandardProject) Then
                MessageBox.Show("Das Standardprojekt: 'Schule' ist nicht definiert.", "keine Unterrichtszuordnung möglich...", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            myConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            'Unterrichtszeit in string übertragen
            For Each myUnterrichtsDate In pdatBlockunterricht

                ' keine Wochenendeneinträge übertragen
                If Weekday(myUnterrichtsDate, vbSunday) = FirstDayOfWeek.Sunday Then Continue For
                ' keine Feiertage übertragen
                If PlanBZPData.IsFeiertag(myUnterrichtsDate, "") Then Continue For

                ' Dates outside the inclusive range from pdatStichtagVon to pdatStichtagBis are
                ' ignored, so a caller can pass the whole block list and only affect one period.
                If myUnterrichtsDate < pdatStichtagVon OrElse myUnterrichtsDate.Date > pdatStichtagBis Then Continue For

                ' Every existing row of this person on that date is removed, whatever project it
                ' belongs to, so the lesson row replaces the whole day's plan.
                mySQL = "DELETE FROM Plan_Projektdaten WHERE Nummer = @Nummer AND " & _
                            "Datum = '" & myUnterrichtsDate.ToString("dd.MM.yyyy") & "'"
                myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
                myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
                myCommand.ExecuteNonQuery()

                ' Values map to columns by position: the local Reparatur value (0) fills Typ, an
                ' empty string fills BZPGUID, NULL fills Bezeichnung and 'false' fills the
                ' Reparatur column. Block days set both VM and NM to 'true', and each row gets a
                ' fresh GUID.
                mySQL = "INSERT INTO Plan_Projektdaten (PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur, GUID, PlanerEdit, StdPrjIndex) VALUES " & _
                             "('99999999'" & ", '" & myUnterrichtsDate.ToString("dd.MM.yyyy") & "', 0, @Nummer, " & _
                              "3, 'false', 'false', 'true', 'true', " & Reparatur.ToString & ", " & "''" & ", " & _
                              "NULL" & ", 'false', '" & Guid.NewGuid.ToString & "', NULL, " & _
                              myStandardProject.StdPrjIndex.ToString & ")"
                myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
                myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
                myCommand.ExecuteNonQuery()

            Next

            myConnection.Close()
            myConnection = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try

    End Sub


    ''' <summary>
    ''' Replaces the weekday-lesson entry (Unterrichtform 2) of one person in Plan_Ausbildung with
    ''' the given code string, stored unchanged; null is stored as an empty string.
    ''' </summary>
    Public Shared Sub UpdateUnterrichtWochentage(ByVal pstrNummer As String, pstrUnterrichtWochentage As String)

        Dim mySQL As String = String.Empty
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myCommand As SqlClient.SqlCommand

        Try

            myConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            ' Unterrichtszeit in SQl löschen
            mySQL = "DELETE FROM Plan_Ausbildung WHERE Nummer = @Nummer AND Unterrichtform = 2"
            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            myCommand.ExecuteNonQuery()

            ' Unterrichtszeit in SQL einfügen
            mySQL = "INSERT INTO Plan_Ausbildung (Nummer, Unterrichtform, Unterrichtzeit) VALUES (@Nummer, 2, @Unterrichtzeit)"
            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
            myCommand.Parameters.AddWithValue("@Unterrichtzeit", If(pstrUnterrichtWochentage, String.Empty))
            myCommand.ExecuteNonQuery()

            myConnection.Close()
            myConnection = Nothing


        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Expands weekday lesson codes into day rows in Plan_Projektdaten for every day of the
    ''' inclusive period, skipping Sundays, public holidays and school holidays of the company's
    ''' region.
    ''' </summary>
    Public Shared Sub UpdateUnterrichtWochentagTagesplanung(ByVal pstrNummer As String, pstrUnterrichtWochentage As String, pdatStichtagVon As Date, pdatStichtagBis As Date)

        Dim mySQL As String = String.Empty
        Dim myConnection As SqlClient.SqlConnection = Nothing
        Dim myCommand As SqlClient.SqlCommand
        Dim Reparatur As Integer = 0

        Dim myAdresseFerienkalender As New List(Of DataObjectFerienkalender)


        Try

            ' Holiday calendars are loaded for each calendar year the period touches, so a period
            ' crossing a year end fetches two years and holidays on either side are found.
            For year As Integer = DatePart(DateInterval.Year, pdatStichtagVon) To DatePart(DateInterval.Year, pdatStichtagBis)
                ' The region comes from the company address settings (NKZ and Bundesland), so the
                ' same calendar applies to every person processed.
                Dim myFerienkalenderList = ProjektData.GetDataFerienkalender(AppSettings.FirmenAdresse.NKZ, AppSettings.FirmenAdresse.Bundesland, year)
                For Each tmpFerienkalender As DataObjectFerienkalender In myFerienkalenderList
                    myAdresseFerienkalender.Add(tmpFerienkalender)
                Next
            Next

            ' As in the block variant, the "Schule" standard project must exist; the holiday
            ' calendars are already loaded when this check can still exit.
            Dim myStandardProject As DataObjectProjektStandard = AppSettings.ProjektListStandard.Find(Function(fc) fc.Bezeichnung = "Schule")
            If IsNothing(myStandardProject) Then
                MessageBox.Show("Das Standardprojekt: 'Schule' ist nicht definiert.", "keine Unterrichtszuordnung möglich...", MessageBoxButton.OK, MessageBoxImage.Error)
                Exit Sub
            End If

            myConnection = New SqlClient.SqlConnection(AppSettings.ConnectionString_SQLClient)
            myConnection.Open()

            'Unterrichtszeit in string übertragen
            Dim myUnterrichtswochentage() As String = pstrUnterrichtWochentage.Split("|"c)

            Dim myUnterrichtsDate As Date = pdatStichtagVon
            ' The loop steps one day at a time and includes pdatStichtagBis itself, so a one-day
            ' period with equal bounds processes that day.
            While myUnterrichtsDate <= pdatStichtagBis
                If Weekday(myUnterrichtsDate, vbSunday) <> FirstDayOfWeek.Sunday Then

                    ' keine Feiertage und keine Ferien übertragen
                    If Not PlanBZPData.IsFeiertag(myUnterrichtsDate, "") AndAlso IsNothing(myAdresseFerienkalender.Find(Function(fc) fc.DatumVon <= myUnterrichtsDate AndAlso fc.DatumBis >= myUnterrichtsDate)) Then

                        Dim Vormittag As Boolean = False
                        Dim Nachmittag As Boolean = False

                        ' With Sunday as first day, Weekday returns 2 for Monday up to 7 for
                        ' Saturday, matching the FirstDayOfWeek values used in the cases.
                        Select Case Weekday(myUnterrichtsDate, vbSunday)
                            Case FirstDayOfWeek.Monday ' Montag
                                ' Example for codes "11|32": on Mondays "11" sets only Vormittag,
                                ' on Wednesdays "32" sets only Nachmittag, and a Tuesday matches
                                ' no code, so it gets no row and keeps its existing plan.
                                If Array.IndexOf(myUnterrichtswochentage, "11") >= 0 And Array.IndexOf(myUnterrichtswochentage, "12") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "11") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "12") >= 0 Then
                                    Nachmittag = True
                                End If
                            Case FirstDayOfWeek.Tuesday ' Dienstag
                                If Array.IndexOf(myUnterrichtswochentage, "21") >= 0 And Array.IndexOf(myUnterrichtswochentage, "22") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "21") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "22") >= 0 Then
                                    Nachmittag = True
                                End If
                            Case FirstDayOfWeek.Wednesday ' Mittwoch
                                If Array.IndexOf(myUnterrichtswochentage, "31") >= 0 And Array.IndexOf(myUnterrichtswochentage, "32") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "31") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "32") >= 0 Then
                                    Nachmittag = True
                                End If
                            Case FirstDayOfWeek.Thursday ' Donnerstag
                                If Array.IndexOf(myUnterrichtswochentage, "41") >= 0 And Array.IndexOf(myUnterrichtswochentage, "42") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "41") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "42") >= 0 Then
                                    Nachmittag = True
                                End If
                            Case FirstDayOfWeek.Friday ' Freitag
                                If Array.IndexOf(myUnterrichtswochentage, "51") >= 0 And Array.IndexOf(myUnterrichtswochentage, "52") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "51") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "52") >= 0 Then
                                    Nachmittag = True
                                End If
                            Case FirstDayOfWeek.Saturday ' Samstag
                                If Array.IndexOf(myUnterrichtswochentage, "61") >= 0 And Array.IndexOf(myUnterrichtswochentage, "62") >= 0 Then
                                    Vormittag = True
                                    Nachmittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "61") >= 0 Then
                                    Vormittag = True
                                ElseIf Array.IndexOf(myUnterrichtswochentage, "62") >= 0 Then
                                    Nachmittag = True
                                End If
                        End Select

                        ' Only days with at least one lesson half are written; other days are left
                        ' exactly as they were, not cleared.
                        If Vormittag Or Nachmittag Then

                            ' All rows of this person on that date are deleted before the insert,
                            ' so the lesson row replaces the day's whole plan, including other
                            ' projects.
                            mySQL = "DELETE FROM Plan_Projektdaten WHERE Nummer = @Nummer AND " & _
                                        "Datum = '" & myUnterrichtsDate.ToString("dd.MM.yyyy") & "'"
                            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
                            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
                            myCommand.ExecuteNonQuery()

                            ' Same column layout as the block variant, except that VM and NM take
                            ' the morning and afternoon flags, written as the Boolean text True or
                            ' False.
                            mySQL = "INSERT INTO Plan_Projektdaten (PrjNr, Datum, FM_Index, Nummer, Dauer, BL, TL, VM, NM, Typ, BZPGUID, Bezeichnung, Reparatur, GUID, PlanerEdit, StdPrjIndex) VALUES " & _
                                         "('99999999'" & ", '" & myUnterrichtsDate.ToString("dd.MM.yyyy") & "', 0, @Nummer, " & _
                                          "3, 'false', 'false', '" & Vormittag.ToString & "', '" & Nachmittag.ToString & "', " & Reparatur.ToString & ", " & "''" & ", " & _
                                          "NULL" & ", 'false', '" & Guid.NewGuid.ToString & "', NULL, " & _
                                          myStandardProject.StdPrjIndex.ToString & ")"
                            myCommand = New SqlClient.SqlCommand(mySQL, myConnection)
                            myCommand.Parameters.AddWithValue("@Nummer", If(pstrNummer, String.Empty))
                            myCommand.ExecuteNonQuery()
                        End If

                    End If
                End If

                ' DateAdd advances by exactly one day, so the loop ends once the date passes
                ' pdatStichtagBis.
                myUnterrichtsDate = DateAdd(DateInterval.Day, 1, myUnterrichtsDate)
            End While

            myConnection.Close()
            myConnection = Nothing

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try


    End Sub

    ''' <summary>
    ''' XPlanerEinstellungen updaten
    ''' </summary>
    Public Shared Sub UpdateXPlanerEinstellungen(pEinst As XPlanerEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)
        ' Cleared at the start; the repository may set it, and an exception overwrites it with the
        ' ErrorHelper message instead of being thrown to the caller.
        prefstrErrMsg = ""
        Try
            Dim repo As New XPlanerEinstellungenRepository(AppSettings.DataAccess)
            ' Each name in the optional list is added to the repository's property filter before
            ' Update; passing Nothing leaves the filter as the repository created it.
            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(f)
                                           Call repo.PropertiesFilter.Add(f)
                                       End Sub)
            End If
            repo.Update(pEinst, 0, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' XPlanerGlobalEinstellungen updaten
    ''' </summary>
    Public Shared Sub UpdateXPlanerGlobalEinstellungen(pEinst As XPlanerGlobalEinstellungen, ByRef prefstrErrMsg As String, Optional plisPropFilter As List(Of String) = Nothing)
        ' Same flow as the per-user settings method above, applied to the global planner settings
        ' through their own repository.
        prefstrErrMsg = ""
        Try
            Dim repo As New XPlanerGlobalEinstellungenRepository(AppSettings.DataAccess)
            ' Filter names must be added before Update is called, because the repository reads
            ' PropertiesFilter during the update.
            If Not IsNothing(plisPropFilter) Then
                plisPropFilter.ForEach(Sub(f)
                                           Call repo.PropertiesFilter.Add(f)
                                       End Sub)
            End If
            repo.Update(pEinst, 0, prefstrErrMsg)

        Catch ex As Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex, False)
        End Try
    End Sub

#End Region

End Class
End Namespace
