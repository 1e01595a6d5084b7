' Loads documents, sample-project documents, crews and their members, and GPS positions from the
' web-server SQL database. It also loads a company record through a repository, the
' device/employee list through the EvdaVel service client, and photo import info through the local
' DataAccess layer. Each direct SQL method opens a SqlConnection on ConnectionStringWebServer,
' fills a disconnected DataSet, closes the connection and maps each row to an entity. Customer
' scoping comes from AppSettings.KundeNr, sent as @KundeNr with Nothing turned into an empty
' string. Failures are reported differently per method: a message box, a ByRef error string, or a
' silent empty result.
Imports System.Data.SqlClient
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports DataObjects
Imports EvdaVel.Shared.Enums
Imports EvdaVel.Shared.Models

Partial Public Class SynchroData

#Region "Web-Server"

    ''' <summary>
    ''' Returns the documents of one project when pstrPrjNr is given, otherwise every customer
    ''' document whose Aktualisierung flag matches pbolAktualisierung. On failure the result is an
    ''' empty list, so callers cannot tell an error from an empty result.
    ''' </summary>
    Public Shared Function GetDataDokumenteWebServer(Optional pstrPrjNr As String = Nothing, Optional pbolAktualisierung As Boolean? = Nothing) As List(Of Dokument)

        Dim objConn As New SqlConnection(ConnectionStringWebServer)

        Try
            Dim objDokumente As New List(Of Dokument)

            objConn.Open()

            Dim strSql As String = "SELECT Projekte.ID_Projekt, Projekte.PrjNr, Projekte.Reparatur, Projekte.Suchbegriff, Projekte.KundeNr, " _
                & "Projekte.KundeNr2, Dokumente.ID_Dokument, Dokumente.DokuName, Dokumente.Bezeichnung, Dokumente.ID_Dokument, Dokumente.ExportDatum, Dokumente.Typ FROM "

            ' Both company numbers are looked up before the branch because the no-project branch
            ' needs both of them and the project branch picks one.
            Dim intFirmaNrProjekte As Integer = AppSettings.DataAccess.GetFirmenNrFromView("Projek")
            Dim intFirmaNrReparaturen As Integer = AppSettings.DataAccess.GetFirmenNrFromView("Repara")

            If Not IsNothing(pstrPrjNr) Then

                Dim bolRepa As Boolean = False

                ' Only the first matching prefix is stripped. For example, "r1234" becomes PrjNr
                ' "1234" in repair mode, while "1234" with no prefix is treated as a normal
                ' project with Reparatur 'FALSE'.
                Select Case True
                    Case pstrPrjNr.ToUpper.StartsWith("P")
                        pstrPrjNr = pstrPrjNr.Substring(1)

                    Case pstrPrjNr.ToUpper.StartsWith("R")
                        pstrPrjNr = pstrPrjNr.Substring(1)
                        bolRepa = True
                End Select

                strSql &= "Projekte INNER JOIN Dokumente ON Projekte.ID_Projekt = Dokumente.ID_Projekt WHERE "

                strSql &= "(Projekte.PrjNr = @PrjNr) AND " _
                    & "(Projekte.Reparatur = '" & If(bolRepa, "TRUE", "FALSE") & "')"

                strSql &= " AND " _
                    & "(Projekte.KundeNr = @KundeNr)"

                ' The company filter must match the project kind, so a repair project is only
                ' found under the "Repara" company number and a normal project only under the
                ' "Projek" one.
                strSql &= " AND " _
                    & "(Projekte.FirmenNr = " & If(bolRepa, intFirmaNrReparaturen, intFirmaNrProjekte).ToString & ")"

            Else
                strSql &= "Projekte INNER JOIN Dokumente ON Projekte.ID_Projekt = Dokumente.ID_Projekt WHERE "

                ' A Nothing pbolAktualisierung acts as False in the If operator, so it filters on
                ' 'FALSE'.
                strSql &= "(Projekte.KundeNr = @KundeNr) AND " _
                    & "(Dokumente.Aktualisierung = '" & If(pbolAktualisierung, "TRUE", "FALSE") & "')"

                ' SQL AND binds tighter than OR, so each Reparatur value stays paired with its own
                ' company number. The outer parentheses stop the OR from escaping the preceding
                ' AND conditions.
                strSql &= " AND " _
                     & "(Projekte.Reparatur = 'TRUE' AND Projekte.FirmenNr = " & intFirmaNrReparaturen.ToString _
                     & " OR Projekte.Reparatur = 'FALSE' AND Projekte.FirmenNr = " & intFirmaNrProjekte.ToString & ")"

            End If

            Dim cmd As New SqlCommand(strSql, objConn)
            ' @PrjNr is added only in the branch whose SQL references it; @KundeNr is referenced
            ' by both branches and is always added.
            If Not IsNothing(pstrPrjNr) Then
                cmd.Parameters.AddWithValue("@PrjNr", pstrPrjNr)
            End If
            cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            Dim da As New SqlDataAdapter(cmd)
            Dim dsDocuments As New DataSet
            Dim intCount As Integer

            intCount = da.Fill(dsDocuments)

            ' The connection is released right after Fill because the mapping below works only on
            ' the in-memory DataSet.
            objConn.Close()
            objConn = Nothing

            If intCount > 0 Then
                For Each row As DataRow In dsDocuments.Tables(0).Rows
                    ' Typ is the only column checked for DBNull and falls back to 99; every other
                    ' column is converted directly.
                    objDokumente.Add(
                        New Dokument With {
                          .ID_Dokument = CLng(row("ID_Dokument")),
                          .ID_Projekt = CLng(row("ID_Projekt")),
                          .PrjNr = CStr(row("PrjNr")),
                          .Suchbegriff = CStr(row("Suchbegriff")),
                          .DokuName = CStr(row("DokuName")),
                          .Bezeichnung = CStr(row("Bezeichnung")),
                          .KundeNr = CStr(row("KundeNr")),
                          .KundeNr2 = CStr(row("KundeNr2")),
                          .Reparatur = CBool(row("Reparatur")),
                          .ExportDatum = CDate(row("ExportDatum")),
                 .Typ = If(IsDBNull(row("Typ")), 99, CInt(row("Typ")))
                      }
                     )
                Next
            End If

            GetDataDokumenteWebServer = objDokumente

        Catch exp As System.Exception
            CdMsgBox.ShowErr(exp, "", System.Windows.MessageBoxButton.OK)
            GetDataDokumenteWebServer = New List(Of Dokument)
        End Try

    End Function

    ''' <summary>
    ''' Returns the customer's documents that belong to no project (ID_Projekt = 0). Only ID, name
    ''' and description are filled on each Dokument. Errors show a message box and yield an empty
    ''' list.
    ''' </summary>
    Public Shared Function GetDataDokumenteWebServerMusterProjekte() As List(Of Dokument)

        Dim objConn As New SqlConnection(ConnectionStringWebServer)

        Try

            Dim objDokumente As New List(Of Dokument)

            objConn.Open()

            Dim strSql As String = "SELECT Dokumente.ID_Dokument, Dokumente.DokuName, Dokumente.Bezeichnung FROM Dokumente WHERE KundeNr = @KundeNr AND ID_Projekt = 0"
            Dim cmd As New SqlCommand(strSql, objConn)
            cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            Dim da As New SqlDataAdapter(cmd)
            Dim dsDocuments As New DataSet
            Dim intCount As Integer

            intCount = da.Fill(dsDocuments)

            objConn.Close()
            objConn = Nothing

            If intCount > 0 Then
                For Each row As DataRow In dsDocuments.Tables(0).Rows
                    objDokumente.Add(
                        New Dokument With {
                            .ID_Dokument = CLng(row("ID_Dokument")),
                            .DokuName = CStr(row("DokuName")),
                            .Bezeichnung = CStr(row("Bezeichnung"))
                        })
                Next
            End If

            GetDataDokumenteWebServerMusterProjekte = objDokumente

        Catch exp As System.Exception
            CdMsgBox.ShowErr(exp, "", System.Windows.MessageBoxButton.OK)
            GetDataDokumenteWebServerMusterProjekte = New List(Of Dokument)
        End Try

    End Function

    ''' <summary>
    ''' Delegates to VelvelorFirmaRepository.GetByRecordNr, which receives the same ByRef message.
    ''' The message is cleared first, so an empty string after the call means neither the repository
    ''' nor this method reported an error. Exceptions overwrite the message and return Nothing.
    ''' </summary>
    Public Shared Function GetDataFirma(pintFirmenNr As Integer, ByRef prefstrErrMsg As String) As VelvelorFirma

        prefstrErrMsg = ""
        Try

            Dim repo As New VelvelorFirmaRepository(AppSettings.DataAccess)

            GetDataFirma = repo.GetByRecordNr(pintFirmenNr, prefstrErrMsg)

        Catch exp As System.Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(exp, False)
            GetDataFirma = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Returns the device/employee assignments for the customer from the web service, keyed by the
    ''' company number of the "SMitarb" view.
    ''' </summary>
    Public Shared Function GetDataGeraeteMitarbeiterWebServer(ByRef prefstrErrMsg As String) As List(Of WebGeraetMitarbeiter)

        prefstrErrMsg = ""
        Try

            ' Without a connection the service is never contacted; the caller gets an empty list
            ' and a message in prefstrErrMsg instead of an exception.
            If Not INetConHelper.IsInternetConnectionAvailable Then
                prefstrErrMsg = "Keine Internetverbindung"
                Return New List(Of WebGeraetMitarbeiter)
            End If

            Dim client As New EvdaVel.ServiceClient.EvdaVelServiceClient

            Dim intFirmaNr As Integer = AppSettings.DataAccess.GetFirmenNrFromView("SMitarb")

            Return client.GeraetMitarbeiterGetListByFirmenNr(AppSettings.KundeNr, intFirmaNr)

        Catch exp As System.Exception
            prefstrErrMsg = ErrorHelper.GetErrMsg(exp, False)
            ' Unlike the SQL methods, this path logs the error and leaves display to the caller
            ' through prefstrErrMsg.
            Logging.Logger.WriteEntry(prefstrErrMsg, TraceEventType.Error, "")
            GetDataGeraeteMitarbeiterWebServer = New List(Of WebGeraetMitarbeiter)
        End Try

    End Function

    ''' <summary>
    ''' Returns the GPS points of the given registrations for one day, ordered by device and time.
    ''' Points whose rounded coordinates repeat share a time-range label. On failure it returns
    ''' Nothing rather than an empty list.
    ''' </summary>
    Public Shared Function GetDataGPS(pdatDatum As Date, pRegistrierungen As List(Of Registrierung), pbolDemoModus As Boolean) As List(Of GPSLocation)

        Dim objConn As New SqlConnection(ConnectionStringWebServer)

        Dim objGPSDaten As New List(Of GPSLocation)

        Try

            Dim dsGPS As New DataSet

            Dim strSql As String = "SELECT * FROM GPS WHERE " _
                & "(KundeNr = @KundeNr) AND "
            ' Both bounds are exclusive, so the window runs strictly between the formatted
            ' requested day and the formatted next day.
            strSql &= "(DatumZeit > '" & pdatDatum.ToString("dd.MM.yyyy") & "' AND DatumZeit < '" & DateAdd(DateInterval.Day, 1, pdatDatum).ToString("dd.MM.yyyy") & "') AND ("

            ' Demo mode discards the SQL built so far and restarts it with a fixed hard-coded time
            ' window in place of the requested day.
            If pbolDemoModus Then
                strSql = "SELECT * FROM GPS WHERE " _
                    & "(KundeNr = @KundeNr) AND "
                strSql &= "(DatumZeit > '31.12.2099 00:00' AND DatumZeit < '01.01.2100') AND ("
            End If

            Dim lstParams As New List(Of SqlParameter)
            For Each objReg In pRegistrierungen
                ' Each parameter name uses the list count before the Add, so the names run
                ' @GeraeteID0, @GeraeteID1, … in step with the SQL text. @KundeNr is added after
                ' the loop so it does not disturb that numbering.
                strSql &= "GeräteID = @GeraeteID" & lstParams.Count.ToString & " OR "
                lstParams.Add(New SqlParameter("@GeraeteID" & lstParams.Count.ToString, If(objReg.GeräteID, String.Empty)))
            Next
            lstParams.Add(New SqlParameter("@KundeNr", If(AppSettings.KundeNr, String.Empty)))

            ' Cutting the last three characters removes the trailing "OR ". For example, two
            ' devices end as "…@GeraeteID1 ) ORDER BY GeräteID, DatumZeit".
            strSql = strSql.Substring(0, strSql.Length - 3) & ") ORDER BY GeräteID, DatumZeit"

            Dim objCmd As New SqlCommand(strSql, objConn)
            objCmd.Parameters.AddRange(lstParams.ToArray)
            Dim objAdapter As New SqlDataAdapter()

            objConn.Open()

            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(dsGPS)

            Dim index As Integer = 0
            Dim strGeräteID As String
            Dim strDeviceName As String
            Dim dblLatitude As Double
            Dim dblLongitude As Double

            For Each row As DataRow In dsGPS.Tables(0).Rows

                ' Rows without both coordinates are skipped entirely; they neither advance index
                ' nor add a point.
                If Not IsDBNull(row("Latitude")) AndAlso Not IsDBNull(row("Longitude")) Then

                    strGeräteID = CStr(row("GeräteID"))
                    ' The device name comes from the first registration with the same GeräteID.
                    strDeviceName = pRegistrierungen.Find(Function(x) x.GeräteID = strGeräteID).DeviceName
                    dblLatitude = CDbl(row("Latitude"))
                    dblLongitude = CDbl(row("Longitude"))
                    Dim lngIDGPS As Long = CLng(row("ID_GPS"))
                    ' Rounding to four decimals happens before the lookup, so two readings that
                    ' agree to four decimals count as the same spot.
                    dblLatitude = Math.Round(dblLatitude, 4)
                    dblLongitude = Math.Round(dblLongitude, 4)
                    ' Find returns the earliest added point at that spot, so merges always update
                    ' that first point's Text.
                    Dim existingPoint = objGPSDaten.Find(Function(x) x.Latitude = dblLatitude And x.Longitude = dblLongitude)
                    ' existingPoint is nothing means that no such point which Latitude=dblLatitude and Longitude=dblLongitude.
                    Dim strText As String = String.Empty
                    If Not IsNothing(existingPoint) Then
                        'it means that we have such point with the Latitude and the Longitude -> merge
                        If existingPoint.Text.Length = 5 Then
                            Dim strDate = DirectCast(row("DatumZeit"), DateTime).ToString("HH:mm")
                            If Not existingPoint.Text.Contains(strDate) Then
                                existingPoint.Text &= "-" & CType(row("DatumZeit"), DateTime).ToString("HH:mm")
                            End If
                        ElseIf existingPoint.Text.Length = 11 Then
                            existingPoint.Text = existingPoint.Text.Substring(0, 5)
                            existingPoint.Text &= "-" & DirectCast(row("DatumZeit"), DateTime).ToString("HH:mm")
                        End If
                        ' The new point is still added and carries the same text as the point it
                        ' merged into.
                        strText = existingPoint.Text
                    Else
                        strText = strDeviceName & vbCrLf & DirectCast(row("DatumZeit"), Date).ToString("HH:mm")
                    End If
                    ' Index counts only the points added, starting at 1.
                    index += 1
                    ' The empty-name normalisation happens after strText is built, so it affects
                    ' only the DeviceName property.
                    If IsNothing(strDeviceName) Then
                        strDeviceName = String.Empty
                    End If

                    objGPSDaten.Add(New GPSLocation With {
                        .DatumZeit = CDate(row("DatumZeit")),
                       .GeräteID = strGeräteID,
                       .DeviceName = strDeviceName,
                       .Latitude = dblLatitude,
                       .Longitude = dblLongitude,
                         .Index = index,
                      .Text = strText,
                     .RouteInfo = "mögliche Strecke..."
                       }
                   )

                End If

            Next

            GetDataGPS = objGPSDaten

        Catch exp As System.Exception
            CdMsgBox.ShowErr(exp, "", System.Windows.MessageBoxButton.OK)
            GetDataGPS = Nothing
        Finally
            ' The Finally block closes the connection only if it is still open, which covers both
            ' a failure after Open and the normal path.
            If objConn.State = ConnectionState.Open Then
                objConn.Close()
                objConn = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Finds the first photo import row whose FileName, from its second character on, equals
    ''' pstrFileName from its second character on. For example, "X123.jpg" matches a stored
    ''' "Y123.jpg". Returns Nothing when no row matches.
    ''' </summary>
    Public Shared Function GetDataImportInfoBild(pstrFileName As String) As ImportInfoBild

        ' The table name is resolved through GetTableName for the "Velvelor" database rather than
        ' written literally.
        Dim strSql As String = "SELECT * FROM " & AppSettings.DataAccess.GetTableName("Velvelor", "ImportPhotoApp")

        strSql &= " WHERE ("

        ' JET needs MID while the other database types use SUBSTRING. The length of 1000 stands in
        ' for "rest of the string".
        If AppSettings.DataAccess.DBType = DataAccess.EnumDBType.JET Then
            strSql &= "MID([FileName], 2) = @FileName"
        Else
            strSql &= "SUBSTRING([FileName], 2, 1000) = @FileName"
        End If


        ' With an empty or missing name, rows whose FileName is NULL also match.
        If String.IsNullOrEmpty(pstrFileName) Then
            strSql &= " OR [FileName] IS NULL"
        End If

        strSql &= ")"

        Dim param As New Dictionary(Of String, Object)
        ' Mid is 1-based, so position 2 drops the first character, the same way the SQL side does.
        param.Add("FileName", Mid(pstrFileName, 2))

        Dim dsInfo As DataSet = AppSettings.DataAccess.DBSelectDS("Velvelor", strSql, param)

        ' Only the first row is used when several match.
        If dsInfo.Tables(0).Rows.Count = 0 Then
            Return Nothing
        Else
            Dim row As DataRow = dsInfo.Tables(0).Rows(0)

            Return New ImportInfoBild With {
                .PrjNr = DataAccess.CStr(row("PrjNr")),
                .PrjSuchbegriff = DataAccess.CStr(row("PrjSuchbegriff")),
                .Reparatur = DataAccess.CBool(row("Reparatur")),
                .KundeNr = DataAccess.CStr(row("KundeNr")),
                .KundeName = DataAccess.CStr(row("KundeName")),
                .ZusatzInfo = DataAccess.CStr(row("ZusatzInfo")),
                .FileName = DataAccess.CStr(row("FileName")),
                .GeraeteName = DataAccess.CStr(row("GeraeteName")),
                .Latitude = DataAccess.CDbl(row("Latitude")),
                .Longitude = DataAccess.CDbl(row("Longitude")),
                .ImportDatum = DataAccess.CDate(row("ImportDatum")),
                .AufnahmeDatum = DataAccess.CDate(row("AufnahmeDatum"))
                }
        End If

    End Function

    ''' <summary>
    ''' Returns the members of one crew, or of every crew when plngKolonne is zero or negative. This
    ''' query has no customer filter. Any failure returns an empty list without a message.
    ''' </summary>
    Public Shared Function GetDataKolonneMitarbeiterWebServer(Optional plngKolonne As Long = 0) As List(Of DataObjects.Mitarbeiter)

        Try

            Dim objConn As New SqlConnection(ConnectionStringWebServer)

            objConn.Open()

            Dim objMitarbeiter As New List(Of DataObjects.Mitarbeiter)

            Dim strSql As String = "SELECT KolonneMitarbeiter.*, Mitarbeiter.Nummer, Mitarbeiter.Name FROM KolonneMitarbeiter " _
                & "INNER JOIN Mitarbeiter ON KolonneMitarbeiter.ID_Mitarbeiter = Mitarbeiter.ID_Mitarbeiter"
            If plngKolonne > 0 Then
                strSql &= " WHERE KolonneMitarbeiter.ID_Kolonne = " & plngKolonne.ToString
            End If

            Dim cmd As New SqlCommand(strSql, objConn)
            Dim da As New SqlDataAdapter(cmd)
            Dim dsMitarbeiter As New DataSet

            da.Fill(dsMitarbeiter)

            objConn.Close()
            objConn = Nothing

            For Each row As DataRow In dsMitarbeiter.Tables(0).Rows
                objMitarbeiter.Add(
                    New DataObjects.Mitarbeiter With {
                        .Name1 = CStr(row("Name")),
                        .Nummer = CStr(row("Nummer")),
                        .ID_Mitarbeiter = CLng(row("ID_Mitarbeiter"))
                        })
            Next

            GetDataKolonneMitarbeiterWebServer = objMitarbeiter

        Catch exp As System.Exception
            GetDataKolonneMitarbeiterWebServer = New List(Of DataObjects.Mitarbeiter)
        End Try

    End Function

    ''' <summary>
    ''' Returns the customer's crews sorted by Bezeichnung. Any failure silently yields an empty
    ''' list.
    ''' </summary>
    Public Shared Function GetDataKolonnenWebServer() As List(Of Kolonne)

        Try

            Dim objConn As New SqlConnection(ConnectionStringWebServer)

            objConn.Open()

            Dim objKolonnen As New List(Of Kolonne)

            Dim strSql As String = "SELECT * FROM Kolonnen WHERE KundeNr = @KundeNr ORDER BY Bezeichnung"
            Dim cmd As New SqlCommand(strSql, objConn)
            cmd.Parameters.AddWithValue("@KundeNr", If(AppSettings.KundeNr, String.Empty))
            Dim da As New SqlDataAdapter(cmd)
            Dim dsMitarbeiter As New DataSet

            da.Fill(dsMitarbeiter)

            objConn.Close()
            objConn = Nothing

            For Each row As DataRow In dsMitarbeiter.Tables(0).Rows
                objKolonnen.Add(
                    New Kolonne With {
                        .ID_Kolonne = CLng(row("ID_Kolonne")),
                        .Bezeichnung = CStr(row("Bezeichnung")),
                      .Changed = False
                        })
            Next

            GetDataKolonnenWebServer = objKolonnen

        Catch exp As System.Exception
            GetDataKolonnenWebServer = New List(Of Kolonne)
        End Try

    End Function

#End Region

End Class
