' Gathers project, registration, sync, time-value and settings data from three sources: the remote
' service client, a direct SQL connection to the web server database, and local repositories over
' AppSettings.DataAccess. All methods are shared functions on the partial SynchroData class and
' keep no state of their own beyond what AppSettings holds. Error handling differs by method. Some
' report through a ByRef message and return an empty list or Nothing. Others log, return a status
' code, throw, or show an error dialog. GetDataRegistrierungUniqueDeviceId builds on the list
' returned by GetDataRegistrierungWebServer.
Imports EvdaVel.Shared.Models
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.ExtensionMethods
Imports EvdaVel.Shared.Extensions
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.Common
Imports System.Windows.Controls
Imports Common.VB
Imports Calvario.AppLicenseCheck.Contract
Imports DataObjects

Partial Public Class SynchroData

  ''' <summary>
  ''' Returns an empty list, with the reason in prefstrErrMsg, when there is no internet connection
  ''' or any call fails, so callers must check the message rather than the list count.
  ''' </summary>
  Public Shared Function GetDataProjekteWebServer(pbolIncludeKeinProjekt As Boolean, ByRef prefstrErrMsg As String) As List(Of WebProjekt)
    prefstrErrMsg = ""

    Try
      Dim lisProjekte As List(Of WebProjekt)

      If Not INetConHelper.IsInternetConnectionAvailable() Then
        prefstrErrMsg = "Keine Internetverbindung"
        Return New List(Of WebProjekt)
      End If

      Dim service = New EvdaVel.ServiceClient.EvdaVelServiceClient()

      ' The firm numbers behind the "Projek" and "Repara" views decide how many service calls are
      ' made. If they are equal, one call covers that firm. Otherwise the project firm is queried
      ' with False, then the repair firm with True, and the results are appended in that order.
      ' Example: Projek 1 and Repara 2 gives firm 1's projects followed by firm 2's repair
      ' projects.
      Dim intFirmenNrProjekt As Integer = AppSettings.DataAccess.GetFirmenNrFromView("Projek")
      Dim intFirmenNrRepara As Integer = AppSettings.DataAccess.GetFirmenNrFromView("Repara")

      If intFirmenNrProjekt = intFirmenNrRepara Then
        lisProjekte = service.ProjekteGetListByFirmenNr(AppSettings.KundeNr, intFirmenNrProjekt)
      Else
        lisProjekte = New List(Of WebProjekt)
        lisProjekte.AddRange(service.ProjekteGetListByFirmenNrReparatur(AppSettings.KundeNr, intFirmenNrProjekt, False))
        lisProjekte.AddRange(service.ProjekteGetListByFirmenNrReparatur(AppSettings.KundeNr, intFirmenNrRepara, True))
      End If

      If Not pbolIncludeKeinProjekt Then
        ' Drops entries whose PrjNr is "00000000" unless pbolIncludeKeinProjekt is True;
        ' GetDataProjekteWebServerDachApp always excludes the same number in its SQL.
        lisProjekte = lisProjekte.Where(Function(p) p.PrjNr <> "00000000").ToList()
      End If

      Return lisProjekte

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Return New List(Of WebProjekt)
    End Try
  End Function

  ''' <summary>
  ''' Reads projects straight from the web server database for the customer in AppSettings. Any
  ''' exception is logged and yields an empty list, so callers cannot tell a failure from no data.
  ''' </summary>
  Public Shared Function GetDataProjekteWebServerDachApp() As List(Of Projekt)
    Dim connection As SqlConnection = Nothing

    Try
      connection = New SqlConnection(ConnectionStringWebServer)
      connection.Open()

      Dim strSQL As String = "SELECT ID_Projekt, PrjNr, Suchbegriff, ImportDatum, Reparatur, DachAppStatus " &
      "FROM Projekte WHERE (KundeNr = @KundeNr) AND (PrjNr <> '00000000')"

      Dim command As New SqlCommand(strSQL, connection)
      command.Parameters.AddWithValue("@KundeNr", AppSettings.KundeNr)
      Dim adapter As New SqlDataAdapter(command)

      Dim ds As New DataSet()
      adapter.Fill(ds)

      ' Closing and clearing the connection right after Fill lets the Finally block skip it; the
      ' rows are then mapped from the disconnected DataSet.
      connection.Close()
      connection = Nothing

      Dim lisProjekte As New List(Of Projekt)
      For Each row As DataRow In ds.Tables(0).Rows
        ' ImportDatum falls back to 1 January 2000 when DataAccess.CDate yields Nothing, and every
        ' project starts unchecked.
        lisProjekte.Add(New Projekt() With {
                        .ID_Projekt = DataAccess.CLng(row.Item("ID_Projekt")),
                        .PrjNr = DataAccess.CStr(row.Item("PrjNr")),
                        .Reparatur = DataAccess.CBool(row.Item("Reparatur")),
                        .Suchbegriff = DataAccess.CStr(row.Item("Suchbegriff")),
                        .ImportDatum = If(DataAccess.CDate(row.Item("ImportDatum")), New Date(2000, 1, 1)),
                        .IsChecked = False,
                        .DachAppStatus = DataAccess.CStr(row.Item("DachAppStatus"))
                     })
      Next

      Return lisProjekte

    Catch ex As Exception
      Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), System.Diagnostics.TraceEventType.Error)
      Return New List(Of Projekt)
    Finally
      If Not IsNothing(connection) AndAlso connection.State = ConnectionState.Open Then
        connection.Close()
        connection = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Returns one of the AppSettings.ReturnValues DachApp codes. PrjUnknown means no row matched.
  ''' Empty means the value is DBNull or only whitespace. SQLError means any exception occurred.
  ''' Success means content was found. pstrXMLContent is assigned only when the value is not DBNull.
  ''' </summary>
  Public Shared Function GetDataProjekteWebServerXMLContent(ByVal pstrPrjNr As String,
                                                            ByVal pbolReparatur As Boolean,
                                                            ByRef pstrXMLContent As String) As Integer
    Dim connection As SqlConnection = Nothing

    Try
      connection = New SqlConnection(ConnectionStringWebServer)
      connection.Open()

      ' The repair flag is embedded as the literal 'TRUE' or 'FALSE', while customer and project
      ' number go in as parameters. A Nothing project number is sent as an empty string.
      Dim strSQL As String = "SELECT XMLContent FROM Projekte WHERE (KundeNr = @KundeNr) AND (PrjNr = @PrjNr) AND (Reparatur = '" &
        If(pbolReparatur, "TRUE", "FALSE") & "')"

      Dim command As New SqlCommand(strSQL, connection)
      command.Parameters.AddWithValue("@KundeNr", AppSettings.KundeNr)
      command.Parameters.AddWithValue("@PrjNr", If(pstrPrjNr, String.Empty))
      Dim adapter As New SqlDataAdapter(command)

      Dim ds As New DataSet()
      ' Fill returns the number of rows loaded; when several rows match, only the first one is
      ' read.
      Dim intFound As Integer = adapter.Fill(ds)
      connection.Close()
      connection = Nothing

      If intFound = 0 Then
        Return AppSettings.ReturnValues.DachAppXMLContentPrjUnknown
      Else
        If IsDBNull(ds.Tables(0).Rows(0).Item("XMLContent")) Then
          Return AppSettings.ReturnValues.DachAppXMLContentEmpty
        Else
          pstrXMLContent = ds.Tables(0).Rows(0).Item("XMLContent").ToString()
          ' Whitespace-only content is reported as empty, although pstrXMLContent has already been
          ' set to it.
          If pstrXMLContent.Trim() = String.Empty Then
            Return AppSettings.ReturnValues.DachAppXMLContentEmpty
          Else
            Return AppSettings.ReturnValues.DachAppXMLContentSuccess
          End If
        End If
      End If

    Catch ex As Exception
      Return AppSettings.ReturnValues.DachAppXMLContentSQLError
    Finally
      If Not IsNothing(connection) AndAlso connection.State = ConnectionState.Open Then
        connection.Close()
        connection = Nothing
      End If
    End Try
  End Function

  ''' <summary>
  ''' Returns an empty list when the Plan table BZP_Projekte does not exist; there is no Try, so
  ''' database errors reach the caller.
  ''' </summary>
  Public Shared Function GetDataProjekte_PlanBZPProjekte(
      pbolNurAktivierteProjekte As Boolean) As List(Of Projekt)

    Dim lisProjekte As New List(Of Projekt)

    If AppSettings.DataAccess.GetTableExists("Plan", "BZP_Projekte") Then
      Dim props As New Dictionary(Of String, Object)
      Dim strSQL As String = "SELECT PrjNr, Reparatur, Suchbegriff, Kunde, KundenNr FROM " & AppSettings.DataAccess.GetTableName("Plan", "BZP_Projekte")
      ' The Aktiviert filter is added only on request, with its value passed as a parameter set to
      ' True.
      If pbolNurAktivierteProjekte Then
        strSQL &= " where (Aktiviert =  @Aktiviert)"
        props.Add("Aktiviert", True)
      End If
      Dim ds = AppSettings.DataAccess.DBSelectDS("Plan", strSQL, props)
      Dim intProjekte As Integer = ds.Tables(0).Rows.Count
      For Each row As DataRow In ds.Tables(0).Rows
        Dim bolRepYN As Boolean = False
        ' A DBNull Reparatur leaves bolRepYN False, which decides whether RepYesNo reads "Ja" or
        ' "Nein".
        If Not IsDBNull(row.Item("Reparatur")) Then
          bolRepYN = row.Item("Reparatur")
        End If
        ' Keeps only the first row for each PrjNr, so a later row with the same number but a
        ' different Reparatur value is skipped. Find scans the list for every row.
        If IsNothing(lisProjekte.Find(Function(p) p.PrjNr = row.Item("PrjNr"))) Then
          Dim strRepYN As String = If(bolRepYN, "Ja", "Nein")
          lisProjekte.Add(New Projekt() With {.PrjNr = DataAccess.CStr(row.Item("PrjNr")), .Reparatur = DataAccess.CBool(row.Item("Reparatur")), .RepYesNo = strRepYN, .Suchbegriff = DataAccess.CStr(row.Item("Suchbegriff")), .HName1 = DataAccess.CStr(row.Item("Kunde")), .KundeNr = DataAccess.CStr(row.Item("KundenNr"))})
        End If
      Next
    End If

    Return lisProjekte
  End Function

  ''' <summary>
  ''' Any property names passed in are added to the repository's PropertiesFilter before the query.
  ''' A repository error message is turned into an exception with the message truncated. Positions
  ''' are returned sorted by LfdNr in ascending order.
  ''' </summary>
  Public Shared Function GetDataProjektPositionen(
      pstrPrjNr As String,
      pintVariante As Integer,
      Optional plisPropFilter As List(Of String) = Nothing) As List(Of ProjektPosition)

    Dim rep As New ProjektPositionRepository(AppSettings.DataAccess)
    If Not IsNothing(plisPropFilter) Then plisPropFilter.ForEach(Sub(prop) rep.PropertiesFilter.Add(prop))
    Dim strErrMsg As String = ""
    Dim lisProjektPos = rep.GetListByPrjNrVariante(pstrPrjNr, pintVariante, strErrMsg)
    If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))

    Return lisProjektPos.OrderBy(Function(p) p.LfdNr).ToList()
  End Function

  ''' <summary>
  ''' Merges registrations into one entry per device ID. The first registration for an ID is kept,
  ''' with its app name appended. Each later one appends a new line with its own ID and app name to
  ''' that kept entry. Example: device "D1" with apps X and Y gives one entry reading "D1 (X)", then
  ''' a new line, then "D1 (Y)". Nothing IDs share the empty-string key.
  ''' </summary>
  Public Shared Function GetDataRegistrierungUniqueDeviceId() As List(Of Registrierung)
    Try
      Dim lisRegis = GetDataRegistrierungWebServer(Nothing)
      Dim lisUniqueDeviceId As New List(Of Registrierung)
      Dim dicByDeviceId As New Dictionary(Of String, Registrierung)
      For Each objRegis In lisRegis
        Dim objRegisFind As Registrierung = Nothing
        dicByDeviceId.TryGetValue(If(objRegis.GeräteID, ""), objRegisFind)
        If IsNothing(objRegisFind) Then
          ' The dictionary key is taken from the unmodified GeräteID before the app name is
          ' appended, so later registrations with the same ID still find this entry.
          dicByDeviceId(If(objRegis.GeräteID, "")) = objRegis
          objRegis.GeräteID &= $" ({CodexAppCode.GetAppName(objRegis.AppCode)})"
          lisUniqueDeviceId.Add(objRegis)
        Else
          objRegisFind.GeräteID &= $"{vbNewLine}{objRegis.GeräteID} ({CodexAppCode.GetAppName(objRegis.AppCode)})"
        End If
      Next
      Return lisUniqueDeviceId

    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
      Return New List(Of Registrierung)
    End Try
  End Function

  ''' <summary>
  ''' Requests registrations for the customer with the True flag and the given app codes, then
  ''' copies each web record into a new Registrierung through MapRegistrierung. Errors are shown in
  ''' a dialog and an empty list is returned.
  ''' </summary>
  Public Shared Function GetDataRegistrierungWebServer(ByVal plisAppCodes As List(Of String)) As List(Of Registrierung)
    Try
      Dim service = New EvdaVel.ServiceClient.EvdaVelServiceClient()
      Dim lisWebRegistrierung = service.RegistrierungGetListByAktivAppCodes(AppSettings.KundeNr, True, plisAppCodes)

      Dim lisRegistrierung As New List(Of Registrierung)
      For Each objWebRegistierung In lisWebRegistrierung
        Dim objRegis As New Registrierung()

        MapRegistrierung(objWebRegistierung, objRegis)

        lisRegistrierung.Add(objRegis)
      Next
      Return lisRegistrierung
    Catch ex As Exception
      CdMsgBox.ShowErr(ex)
      Return New List(Of Registrierung)
    End Try
  End Function

  ''' <summary>
  ''' Reads every firm first, then loads the global view for each firm's RecordNr, skipping firms
  ''' that have none. The first error message from either repository ends the method with an empty
  ''' list, discarding results already collected.
  ''' </summary>
  Public Shared Function GetDataSichten(ByRef prefstrErrMsg As String) As List(Of XVelvelorGlobalSicht)
    prefstrErrMsg = ""

    Try
      Dim repVelvelorFirma As New VelvelorFirmaRepository(AppSettings.DataAccess)

      Dim lisVelvelorFirmen = repVelvelorFirma.GetList(prefstrErrMsg)

      If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of XVelvelorGlobalSicht)

      Dim repXVelvelorGlobalSicht As New XVelvelorGlobalSichtRepository(AppSettings.DataAccess)

      Dim lisXVelvelorGlobalSichten As New List(Of XVelvelorGlobalSicht)
      For Each intFirmenNr In lisVelvelorFirmen.Select(Function(f) f.RecordNr)
        Dim objXVelvelorGlobalSicht = repXVelvelorGlobalSicht.GetByFirmenNr(intFirmenNr, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of XVelvelorGlobalSicht)

        If Not IsNothing(objXVelvelorGlobalSicht) Then lisXVelvelorGlobalSichten.Add(objXVelvelorGlobalSicht)
      Next
      Return lisXVelvelorGlobalSichten

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Return New List(Of XVelvelorGlobalSicht)
    End Try
  End Function

  ''' <summary>
  ''' FirmenNr is set on this new DataAccess, not on AppSettings.DataAccess, and 0 selects the
  ''' current firm. The firm behind the "Projek" view of that firm then selects the sync entries for
  ''' the Projekt area.
  ''' </summary>
  Public Shared Function GetDataPrjSynchros(pintFirmenNr As Integer, ByRef prefstrErrMsg As String) As List(Of TeltaLiaCloudGlobalSynchro)
    prefstrErrMsg = ""
    Try
      Dim da As New DataAccess
      da.MapFrom(AppSettings.DataAccess)
      da.FirmenNr = If(pintFirmenNr = 0, AppSettings.DataAccess.FirmenNr, pintFirmenNr)
      Dim intFirmenNr = da.GetFirmenNrFromView("Projek")
      Dim rep = New TeltaLiaCloudGlobalSynchroRepository(da)
      Return rep.GetListByBereichFirmenNr(EnumBereich.Projekt.ToString(), intFirmenNr, prefstrErrMsg)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Return New List(Of TeltaLiaCloudGlobalSynchro)
    End Try
  End Function


  ''' <summary>
  ''' Mirrors GetDataPrjSynchros but resolves the firm through the "Repara" view and lists entries
  ''' for the Reparatur area.
  ''' </summary>
  Public Shared Function GetDataRepSynchros(pintFirmenNr As Integer, ByRef prefstrErrMsg As String) As List(Of TeltaLiaCloudGlobalSynchro)
    prefstrErrMsg = ""
    Try
      Dim da As New DataAccess
      da.MapFrom(AppSettings.DataAccess)
      da.FirmenNr = If(pintFirmenNr = 0, AppSettings.DataAccess.FirmenNr, pintFirmenNr)
      Dim intFirmenNr = da.GetFirmenNrFromView("Repara")
      Dim rep = New TeltaLiaCloudGlobalSynchroRepository(da)
      Return rep.GetListByBereichFirmenNr(EnumBereich.Reparatur.ToString(), intFirmenNr, prefstrErrMsg)
    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Return New List(Of TeltaLiaCloudGlobalSynchro)
    End Try
  End Function


  ''' <summary>
  ''' The repository is built for the chosen table, and the matching query runs with Nothing as its
  ''' argument. Any enum value other than Download or Import produces an error message instead of a
  ''' query. Exceptions are both logged and reported.
  ''' </summary>
  Public Shared Function GetDataZeitwerteAktuell(penuZeitwertTabelle As EnumZeitwertTabelle,
                                                 ByRef prefstrErrMsg As String) As List(Of Zeitwert)
    prefstrErrMsg = ""

    Try
      Dim rep As New ZeitwertRepository(AppSettings.DataAccess, penuZeitwertTabelle)

      Dim lisZeitwert As List(Of Zeitwert) = Nothing

      Select Case penuZeitwertTabelle
        Case EnumZeitwertTabelle.Download
          lisZeitwert = rep.GetListByDownloadAm(Nothing, prefstrErrMsg)
        Case EnumZeitwertTabelle.Import
          lisZeitwert = rep.GetListByImportiertAm(Nothing, prefstrErrMsg)
        Case Else
          prefstrErrMsg = "Unerwarteter Enum-Wert für Parameter penuZeitwertTabelle: " & penuZeitwertTabelle.ToString()
      End Select

      ' This check covers repository errors and the unexpected-enum case, so the Nothing left in
      ' lisZeitwert by the Case Else branch is never returned.
      If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return New List(Of Zeitwert)

      Return lisZeitwert

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Logger.WriteEntry(prefstrErrMsg, System.Diagnostics.TraceEventType.Error)
      Return New List(Of Zeitwert)
    End Try
  End Function

  ''' <summary>
  ''' Fetches time values for the customer and the current firm. AppCode "A" marks a value as coming
  ''' from the DachApp, and every other code marks it as coming from the WebPortal.
  ''' </summary>
  Public Shared Function GetDataZeitwerteWebServer(ByRef prefstrErrMsg As String) As List(Of Zeitwert)
    prefstrErrMsg = ""

    Try
      If Not INetConHelper.IsInternetConnectionAvailable() Then
        prefstrErrMsg = "Keine Internetverbindung"
        Return New List(Of Zeitwert)
      End If

      Dim service = New EvdaVel.ServiceClient.EvdaVelServiceClient()
      Dim lisZeitwertiger = service.ZeitwerteGetListByFirmenNr(AppSettings.KundeNr, AppSettings.DataAccess.FirmenNr)

      Dim lisZeitwert As New List(Of Zeitwert)

      For Each zeit In lisZeitwertiger
        Dim objZeitwert As New Zeitwert
        objZeitwert.MapFrom(zeit)
        objZeitwert.QuelleEnum = If(zeit.AppCode = "A",
                                    EnumZeitwertQuelle.DachApp,
                                    EnumZeitwertQuelle.WebPortal)
        lisZeitwert.Add(objZeitwert)
      Next

      Return lisZeitwert

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Logger.WriteEntry(prefstrErrMsg, System.Diagnostics.TraceEventType.Error)
      Return New List(Of Zeitwert)
    End Try
  End Function

  ''' <summary>
  ''' Reads the VelvelorTransmit record and returns its GUID; repository errors are raised as
  ''' exceptions with the message truncated.
  ''' </summary>
  Public Shared Function GetKundeGUID() As String
    Dim rep As New VelvelorTransmitRepository(AppSettings.DataAccess)
    Dim strErrMsg As String = ""
    Dim objTransmit As VelvelorTransmit = rep.Get(strErrMsg)
    If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
    Return objTransmit.GUID
  End Function

  ''' <summary>
  ''' Same lookup as GetKundeGUID, returning the record's Kunde value.
  ''' </summary>
  Public Shared Function GetKundeNr() As String
    Dim rep As New VelvelorTransmitRepository(AppSettings.DataAccess)
    Dim strErrMsg As String = ""
    Dim objTransmit As VelvelorTransmit = rep.Get(strErrMsg)
    If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
    Return objTransmit.Kunde
  End Function

  ''' <summary>
  ''' Returns settings record 0, creating it when it is missing. A new record starts with an empty
  ''' RegKeyCode. That value is taken from the RegKeyCode setting of PhotoAppSynchro.exe.config
  ''' under PhotoAppSynchroPathServer when that file exists and the setting is not empty. The record
  ''' is then saved through Update. Any error message returns Nothing.
  ''' </summary>
  Public Shared Function GetXPASGlobalEinstellungen(ByRef prefstrErrMsg As String) As XPASGlobalEinstellungen
    prefstrErrMsg = ""

    Try
      Dim rep As New XPASGlobalEinstellungenRepository(AppSettings.DataAccess)

      Dim objXPASGlobalEinstellungen = rep.Get(0, prefstrErrMsg)
      If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing

      If IsNothing(objXPASGlobalEinstellungen) Then
        objXPASGlobalEinstellungen = New XPASGlobalEinstellungen()
        objXPASGlobalEinstellungen.RegKeyCode = ""

        ' The folder and file name are joined without a separator, so PhotoAppSynchroPathServer
        ' has to end with one.
        Dim strAppPath As String = AppSettings.PhotoAppSynchroPathServer & "PhotoAppSynchro.exe"

        If File.Exists($"{strAppPath}.config") Then
          With objXPASGlobalEinstellungen
            Dim strRegKeyCode As String = AppConfigHelper.GetAppSetting("RegKeyCode", strAppPath)
            If Not String.IsNullOrEmpty(strRegKeyCode) Then .RegKeyCode = strRegKeyCode
          End With
        End If

        ' Limits the repository's property filter to RegKeyCode alone for this Update call.
        rep.PropertiesFilter.Clear()
        rep.PropertiesFilter.Add(NameOf(XPASGlobalEinstellungen.RegKeyCode))
        rep.Update(objXPASGlobalEinstellungen, 0, prefstrErrMsg)
        If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return Nothing
      End If

      ' The command-line key is applied after the save, so it changes only the returned object,
      ' not the stored record.
      If Not String.IsNullOrEmpty(AppSettings.RegKeyCodeFromCmdLine) Then
        objXPASGlobalEinstellungen.RegKeyCode = AppSettings.RegKeyCodeFromCmdLine
      End If

      Return objXPASGlobalEinstellungen

    Catch ex As Exception
      prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
      Return Nothing
    End Try
  End Function

End Class
