' Keeps local database records and a web server, reached through EvdaVelServiceClient, in step.
' Article/service lists, view settings and daily plans are uploaded as full replacements, while
' projects and repair projects are activated, synchronized and deactivated one at a time. Sync
' state lives in TeltaLiaCloudGlobalSynchro rows found by BezugAuf text, Bereich name and view
' firm number: a row's existence means activated, SynchronisiertAm holds the last run, and Löschen
' marks a deactivation under way. Most operations check the connection and license, read local
' rows, call the server and stamp the date. Failures come back in a ByRef message that a Finally
' block prefixes, logs and truncates. Deactivation nests calls to the other deactivation and
' synchronize methods.
Imports AutoMapper
Imports Calvario.AppLicenseCheck
Imports Calvario.AppLicenseCheck.Contract
Imports Calvario.Configuration
Imports Calvario.Configuration.Contract
Imports Codex.INetConCheck
Imports EvdaVel.ServiceClient
Imports EvdaVel.Shared.Interfaces
Imports EvdaVel.Shared.Models
Imports EvdaVel.Synchro.Mapping
Imports EvdaVel.Synchro.Synchronization.Core
Imports EvdaVel.Synchro.Synchronization.Synchronizers
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.Transactions
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories

Namespace EvdaVel.Synchro
''' <summary>
''' Public methods report failure through their ByRef prefstrErrMsg instead of throwing. An empty
''' message after the call means success, and a non-empty one may be an informational notice rather
''' than an error. Cached settings and the VelvelorTransmit record live per instance, so a new
''' instance reads them again.
''' </summary>
Public Class SynchroService
    Implements ISynchroService
#Region "Static"
    ''' <summary>
    ''' A shared constructor runs once, before the first instance is created or any shared member is
    ''' used. The flag is therefore already off when any method here, including the scope in
    ''' ProjektSynchroDeaktivieren, asks the factory for a scope.
    ''' </summary>
    Shared Sub New()
        ' Disable transaction scopes, to prevent problem with asynchronous methods
        TransactionScopeFactory.TransactionScopesEnabled = False
    End Sub
#End Region

#Region "Fields"
    ''' <summary>
    ''' Stays Nothing until PASGlobalSettings is first read, then holds the same object for the rest
    ''' of this instance's life.
    ''' </summary>
    Private _PASGlobalSettings As Calvario.Configuration.UserDbSettings
    ''' <summary>
    ''' Filled lazily by VelvelorGlobalSettings, in the same way as the PAS settings field.
    ''' </summary>
    Private _VelvelorGlobalSettings As Calvario.Configuration.UserDbSettings
    ''' <summary>
    ''' Cached record from which CodexKundenGUID and CodexKundenNr are read; stays Nothing until
    ''' VelvelorTransmit is first accessed or after a failed load.
    ''' </summary>
    Private _VelvelorTransmit As VelvelorTransmit
#End Region

#Region "Methods"
    ''' <summary>
    ''' Prüft, ob die App die notwendige Lizenz besitzt
    ''' </summary>
    Private Function AppLizenzPruefen(ByVal penuMode As AppLicenseCheckMode, Optional ByVal plisAppCodes As List(Of String) = Nothing) As AppLicenseCheckResult
        ' The mode and the optional app code list decide what the checker checks. Upload methods
        ' pass AppUploadOnClient, and the project and position methods pass AppClientPositionen.
        ' Some callers add code lists and others pass none.
        Dim inc As New INetConChecker
        ' Reading these properties loads the settings and VelvelorTransmit on first use. A
        ' repository error there throws out of this method.
        Dim ac As New AppLicenseChecker(inc, VelvelorGlobalSettings, PASGlobalSettings, CodexKundenGUID, CodexKundenNr)
        ' Task.Run starts the async check on the thread pool, so its continuations do not need the
        ' caller's synchronization context while this thread waits. GetAwaiter().GetResult blocks
        ' until the result is ready and rethrows the original exception rather than an
        ' AggregateException. That exception then lands in the caller's Catch block.
        Return Task.Run(Function() ac.CheckAppLicenseAsync(penuMode, plisAppCodes)).GetAwaiter.GetResult
    End Function
#End Region

#Region "Properties"
    ''' <summary>
    ''' Reading this forces the lazy load of VelvelorTransmit, so a repository error surfaces here
    ''' as an exception.
    ''' </summary>
    Private ReadOnly Property CodexKundenGUID As String
        Get
            Return VelvelorTransmit.GUID
        End Get
    End Property
    ''' <summary>
    ''' Sent with every server call that is scoped by customer, and handed to the mapping profiles
    ''' and synchronizers; like the GUID, it triggers the lazy load on first use.
    ''' </summary>
    Private ReadOnly Property CodexKundenNr As String
        Get
            Return VelvelorTransmit.Kunde
        End Get
    End Property
    ''' <summary>
    ''' Built on first read from the connection data of firm 0 and cached; later reads return the
    ''' same object without touching the database.
    ''' </summary>
    Public ReadOnly Property PASGlobalSettings As Calvario.Configuration.UserDbSettings
        Get
            If IsNothing(_PASGlobalSettings) Then
                ' The DataAccess for firm 0 is used only to copy Server, User and Password into a
                ' SQL Server connection description.
                Dim da As DataAccess = DataAccessFactory.CreateDataAccess(0)
                Dim dbs As New DbConnectionSettings With {.DbProvider = DbProvider.SqlServer, .Server = da.Server, .UserId = da.User, .Password = da.Password}
                _PASGlobalSettings = New Calvario.Configuration.UserDbSettings(dbs, 0, SettingsDb.PASGlobal, UserScope.Global)
            End If
            Return _PASGlobalSettings
        End Get
    End Property
    ''' <summary>
    ''' Same lazy pattern as PASGlobalSettings but aimed at SettingsDb.VelvelorEinstellungen; the
    ''' two caches are separate, so each builds its own DataAccess once.
    ''' </summary>
    Public ReadOnly Property VelvelorGlobalSettings As Calvario.Configuration.UserDbSettings
        Get
            If IsNothing(_VelvelorGlobalSettings) Then
                Dim da As DataAccess = DataAccessFactory.CreateDataAccess(0)
                Dim dbs As New DbConnectionSettings With {.DbProvider = DbProvider.SqlServer, .Server = da.Server, .UserId = da.User, .Password = da.Password}
                _VelvelorGlobalSettings = New Calvario.Configuration.UserDbSettings(dbs, 0, SettingsDb.VelvelorEinstellungen, UserScope.Global)
            End If
            Return _VelvelorGlobalSettings
        End Get
    End Property
    ''' <summary>
    ''' Loads the single VelvelorTransmit record on first access; Get takes no key, so whatever the
    ''' repository returns is used for the whole instance.
    ''' </summary>
    Public ReadOnly Property VelvelorTransmit As VelvelorTransmit
        Get
            If IsNothing(_VelvelorTransmit) Then
                Dim da As DataAccess = DataAccessFactory.CreateDataAccess(0)
                Dim wtr As New VelvelorTransmitRepository(da)
                Dim strErrMsg As String = ""
                ' The repository signals failure through the ByRef string rather than an
                ' exception, so the message is checked right after the call.
                Dim wt As VelvelorTransmit = wtr.Get(strErrMsg)
                If Not String.IsNullOrEmpty(strErrMsg) Then
                    ' The error is turned into an exception so that it travels up through the lazy
                    ' property reads into the calling method's Catch.
                    Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
                End If
                ' A missing row yields a new, empty VelvelorTransmit, which is cached like a real
                ' one, so this instance does not query again. A repository error throws before
                ' anything is cached, so the next access tries again.
                _VelvelorTransmit = If(wt, New VelvelorTransmit())
            End If
            Return _VelvelorTransmit
        End Get
    End Property
#End Region

#Region "Synchronization"
#Region "ArtikelLeistung"
    ''' <summary>
    ''' Replaces, on the server, every article and service of group pstrGruppe with the current
    ''' local ones, then stamps the two TeltaLiaCloudGlobalSynchro rows. The steps are: connection,
    ''' license, sync rows, local reads, mapping, server delete, server insert, date stamps. Each
    ''' step runs only when the one before left prefstrErrMsg empty.
    ''' </summary>
    Public Sub ArtikelLeistungenUploaden(ByVal pintFirmenNr As Integer, ByVal pstrGruppe As String, ByRef prefstrErrMsg As String) Implements ISynchroService.ArtikelLeistungenUploaden
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Holds the step in progress. Finally prefixes it to an error, so a failure while deleting
        ' services reads "Fehler beim Löschen der Leistungen auf dem WebServer:" followed by the
        ' original message.
        Dim strActivity As String = ""
        ' Starts at Error and is lowered only when the license check ran but did not grant a
        ' license; the level decides both the log level and whether the activity prefix is added.
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            ' Without a connection the method ends with message "Keine Internet-Verbindung".
            ' Because the level is still Error, the caller receives "Fehler beim Prüfen der
            ' Internet-Verbindung:" plus that text.
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' Licensed False with Success True means the check itself worked and only the license
            ' is missing, which is logged as Information; Success False is logged as an error.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppUploadOnClient, New List(Of String) From {"K", "O"})
            If Not acrResult.Licensed Then
                prefstrErrMsg = "Upload der Artikel/Leistungen abgebrochen. " & acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Sync-Einstellungen laden
            strActivity = "Laden der Synchro-Einträge"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            ' The article and service views may belong to different firms; each of these numbers
            ' is then used consistently for its sync row, its local query and its server delete.
            Dim intFirmenNrA As Integer = da.GetFirmenNrFromView("SArtik")
            Dim intFirmenNrL As Integer = da.GetFirmenNrFromView("SLeist")

            ' Sync-Einstellungen Artikel laden
            Dim gsr As New TeltaLiaCloudGlobalSynchroRepository(da)
            ' The key is the bare "Artikel" text with Bereich ArtikelLeistungen and the view firm,
            ' with no group in it, so uploading any group stamps the same row.
            Dim gseA As TeltaLiaCloudGlobalSynchro =
                gsr.GetByBezugAufBereichFirmenNr(EnumBezug.Artikel.ToString,
                                                 EnumBereich.ArtikelLeistungen.ToString,
                                                 intFirmenNrA, prefstrErrMsg)
            ' A lookup that finds nothing returns Nothing with an empty message, which is not an
            ' error here; only a non-empty message stops the method.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' Sync-Einstellungen Leistung laden
            Dim gseL As TeltaLiaCloudGlobalSynchro =
                gsr.GetByBezugAufBereichFirmenNr(EnumBezug.Leistung.ToString,
                                                 EnumBereich.ArtikelLeistungen.ToString,
                                                 intFirmenNrL, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' Instanzieren
            gseA = If(gseA, New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = EnumBezug.Artikel.ToString, .Bereich = EnumBereich.ArtikelLeistungen.ToString, .FirmenNr = intFirmenNrA})
            gseL = If(gseL, New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = EnumBezug.Leistung.ToString, .Bereich = EnumBereich.ArtikelLeistungen.ToString, .FirmenNr = intFirmenNrL})

            ' Artikel und Leistungen einlesen (beinhaltet ArtikelBilder)
            strActivity = "Laden der Artikel aus der Datenbank"
            Dim aleRepository As New XEvdaVelArtikelLeistungRepository(da)
            ' The "A" result feeds the logged article count and the "L" result the service count;
            ' both use the same group filter.
            Dim lsteAArtikel As List(Of XEvdaVelArtikelLeistung) =
                aleRepository.GetListByFirmenNrPosArtGruppe(intFirmenNrA, "A", pstrGruppe, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' One combined list, articles first and services after, is mapped and uploaded in a
            ' single insert call.
            Dim lsteAleSource As New List(Of XEvdaVelArtikelLeistung)
            lsteAleSource.AddRange(lsteAArtikel)
            Logger.WriteEntry(String.Format("{0}: {1} Artikel zu Firma {2} und Gruppe '{3}' gefunden", NameOf(ArtikelLeistungenUploaden), lsteAArtikel.Count, intFirmenNrA, pstrGruppe), TraceEventType.Verbose)
            strActivity = "Laden der Leistungen aus der Datenbank"
            Dim lsteAleLeistungen As List(Of XEvdaVelArtikelLeistung) =
                aleRepository.GetListByFirmenNrPosArtGruppe(intFirmenNrL, "L", pstrGruppe, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            lsteAleSource.AddRange(lsteAleLeistungen)
            Logger.WriteEntry(String.Format("{0}: {1} Leistungen zu Firma {2} und Gruppe '{3}' gefunden", NameOf(ArtikelLeistungenUploaden), lsteAleLeistungen.Count, intFirmenNrL, pstrGruppe), TraceEventType.Verbose)

            ' Artikel und Leistungen mappen
            strActivity = "Mappen der Artikel/Leistungen"
            ' The profile takes the customer number in its constructor, so a new configuration and
            ' mapper are built on every call.
            Dim mpp As New MappingProfile_XEvdaVelArtikelLeistung_WebArtikelLeistung(CodexKundenNr)
            Dim mcfg As New MapperConfiguration(Sub(cfg As IMapperConfigurationExpression) cfg.AddProfile(mpp))
            Dim mpr As IMapper = mcfg.CreateMapper
            ' An empty source list maps to an empty list. The method still goes on to delete, so a
            ' group that has no local entries ends up empty on the server.
            Dim lsteArtikelLeistung As List(Of WebArtikelLeistung) = mpr.Map(Of List(Of WebArtikelLeistung))(lsteAleSource)

            ' Alle Artikel/Leistungen der Gruppe auf Web löschen
            strActivity = "Löschen der Artikel auf dem WebServer"
            Dim csc As New EvdaVelServiceClient()
            ' Deleting the whole group before inserting turns the upload into a full replacement,
            ' so entries removed or moved out of the group locally also vanish from the server.
            csc.ArtikelLeistungDeleteByFirmenNrPosArtGruppe(CodexKundenNr, intFirmenNrA, "A", pstrGruppe)
            strActivity = "Löschen der Leistungen auf dem WebServer"
            csc.ArtikelLeistungDeleteByFirmenNrPosArtGruppe(CodexKundenNr, intFirmenNrL, "L", pstrGruppe)

            ' Artikel/Leistungen zum Web-Server hochladen
            strActivity = "Hochladen der Artikel/Leistungen auf den WebServer"
            ' Everything is sent in one call after both deletes; if this throws, the sync dates
            ' below are not touched.
            csc.ArtikelLeistungInsertList(lsteArtikelLeistung)

            ' Aktualisierungsdatum speichern
            strActivity = "Aktualisieren des Synchronisierungs-Datums der Artikel"
            ' The date is stamped only after the server insert returned. The article row is
            ' written before the service row, so a failure on the second leaves the first one
            ' updated.
            gseA.SynchronisiertAm = Date.Now
            gseA.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            ' RecordNr 0 marks an object created above because no row existed; Insert stores it,
            ' while a loaded row is updated in place.
            If gseA.RecordNr = 0 Then
                gsr.Insert(gseA, prefstrErrMsg)
            Else
                gsr.Update(gseA, prefstrErrMsg)
            End If
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            strActivity = "Aktualisieren des Synchronisierungs-Datums der Leistungen"
            gseL.SynchronisiertAm = Date.Now
            gseL.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            If gseL.RecordNr = 0 Then
                gsr.Insert(gseL, prefstrErrMsg)
            Else
                gsr.Update(gseL, prefstrErrMsg)
            End If
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                ' VB's And evaluates both sides, which is harmless here. The prefix is added only
                ' for Error-level messages with a known step, so informational notices such as a
                ' missing license reach the caller without "Fehler beim".
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                ' The full, untruncated text goes to the log; only the copy returned to the caller
                ' is shortened afterwards.
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub
#End Region

#Region "ProjektPositionen"
    ''' <summary>
    ''' Prüft, ob für das Projekt Projekt 'pstrPrjNr' und die Firma mit der Nr. 'pintFirmenNr' die Synchronisierung der Projekt-Positionen aktiviert wurde
    ''' </summary>
    Public Function GetIstProjektPositionenSynchroAktiv(ByVal pintFirmenNr As Integer, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As Boolean Implements ISynchroService.GetIstProjektPositionenSynchroAktiv
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Answers purely from the presence of the position sync row; it neither contacts the
        ' server nor checks the connection or license.
        Try
            ' Datenbank-Zugriff
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)

            ' Einlesen der Firmen-Nr. der Sicht
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(ProjektPositionRepository.DBName)

            ' Einlesen
            Dim strBezugAuf As String = EnumBezug.Projekt.ToString & " " & pstrPrjNr
            ' For project "123" the row looked up has BezugAuf "Projekt 123" and Bereich
            ' "ProjektPositionen", with the firm number of the position view.
            Dim strBereich As String = EnumBereich.ProjektPositionen.ToString

            ' Instanzieren des Repositories
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)

            ' A row that is flagged Löschen still counts as active, because only its existence is
            ' tested.
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, strBereich, intFirmenNr, prefstrErrMsg)
            ' A repository error returns False with the message, without logging it; only
            ' exceptions are logged.
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False

            ' Rückgabe der Eigenschaft
            Return Not IsNothing(op)

        Catch ex As Exception
            ' The log gets the detailed text from ErrorHelper, while the caller gets just
            ' ex.Message, untruncated.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
            prefstrErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Prüft, ob das Projekt Projekt 'pstrPrjRepNr' und die Firma mit der Nr. 'pintFirmenNr' die für die Synchronisierung benötigten Eigenschaften erfüllt
    ''' </summary>
    Public Function GetIstProjektSynchroAktiv(ByVal pintFirmenNr As Integer, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Boolean Implements ISynchroService.GetIstProjektSynchroAktiv
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Checks the project-level row, as opposed to the position row used by
        ' GetIstProjektPositionenSynchroAktiv; pbolReparatur switches view, BezugAuf prefix and
        ' Bereich together.
        Try
            ' Datenbank-Zugriff
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)

            ' Einlesen der Firmen-Nr. der Sicht
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(If(pbolReparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))

            ' Einlesen
            Dim strBezugAuf As String = CType(If(pbolReparatur, EnumBezug.Reparatur, EnumBezug.Projekt), EnumBezug).ToString & " " & pstrPrjRepNr
            ' With pbolReparatur True and number "123" the key is BezugAuf "Reparatur 123" and
            ' Bereich "Reparatur"; with False it is "Projekt 123" and "Projekt".
            Dim strBereich As String = CType(If(pbolReparatur, EnumBereich.Reparatur, EnumBereich.Projekt), EnumBereich).ToString

            ' Instanzieren des Repositories
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)

            ' As with positions, only the existence of the row decides the result.
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, strBereich, intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Return False

            ' Rückgabe der Eigenschaft
            Return Not IsNothing(op)

        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
            prefstrErrMsg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks project data that is already loaded, without any database or server access. The rules
    ''' run in order: maintenance project, missing number, then customer reference. Only the first
    ''' failing rule produces a message, and all of them are logged as Verbose.
    ''' </summary>
    Public Function GetIstProjektSynchronisierbar(ByVal pstrPrjNr As String, ByVal pstrHNr As String, ByVal pbolWartungsProjekt As Boolean, ByRef prefstrErrMsg As String) As Boolean Implements ISynchroService.GetIstProjektSynchronisierbar
        ' Initialisierungen
        prefstrErrMsg = ""
        ' Stays Error only when an exception occurs; the three rule failures set Verbose, so their
        ' messages carry no "Fehler beim" prefix.
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            Dim blnSynchronisierbar As Boolean
            If pbolWartungsProjekt Then
                enuErrEventType = TraceEventType.Verbose
                prefstrErrMsg = "Wartungs-Projekte können nicht mit den SelreVex synchronisiert werden."
                blnSynchronisierbar = False
            ElseIf String.IsNullOrWhiteSpace(pstrPrjNr) Then
                enuErrEventType = TraceEventType.Verbose
                prefstrErrMsg = "Projekte ohne Projekt-Nr. können nicht mit den SelreVex synchronisiert werden."
                blnSynchronisierbar = False
            ElseIf (Left(pstrHNr, 1) <> "K" And
                    Left(pstrHNr, 1) <> "I") _
                    Or
                    String.IsNullOrEmpty(Mid(pstrHNr, 2)) Then
                enuErrEventType = TraceEventType.Verbose
                prefstrErrMsg = "Projekte ohne Kunden-/Interessenten-Zuordnung können nicht mit den SelreVex synchronisiert werden."
                blnSynchronisierbar = False
            Else
                ' I.O.
                blnSynchronisierbar = True
            End If

            ' Rückgabe
            Return blnSynchronisierbar

        Catch ex As Exception
            ' An exception leaves the level at Error, so Finally adds the error prefix before
            ' logging.
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
            Return False
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                ' The prefix is applied only on the exception path; the rule messages go out as
                ' they are.
                If enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim Überprüfen des Registrierungsschlüssels:" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Gibt das Sync-Datum des Projekts 'pstrPrjNr' zurück, bzw. 'Nothing', wenn noch nicht synchronisiert wurde
    ''' </summary>
    Public Function GetProjektPositionenSynchroDatum(ByVal pintFirmenNr As Integer, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) As Date? Implements ISynchroService.GetProjektPositionenSynchroDatum
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Returns Nothing both when no row exists and when a row exists whose SynchronisiertAm is
        ' still unset, so the result alone cannot tell these apart.
        Try
            ' Datenbank-Zugriff
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)

            ' Einlesen der Firmen-Nr. der Sicht
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(ProjektPositionRepository.DBName)

            ' Einlesen
            Dim enuBereich As EnumBereich = EnumBereich.ProjektPositionen
            ' Same key as GetIstProjektPositionenSynchroAktiv, so the two methods always look at
            ' the same row.
            Dim strBezugAuf As String = EnumBezug.Projekt.ToString & " " & pstrPrjNr
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim strErrMsg As String = ""
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, enuBereich.ToString, intFirmenNr, strErrMsg)
            ' Unlike the activity checks, a repository message is turned into an exception here,
            ' which puts it in the log and returns it through the Catch below.
            If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))

            ' Abbruch?
            If IsNothing(op) Then Return Nothing

            ' Rückgabe des Synchronisierungs-Datums
            Return op.SynchronisiertAm

        Catch ex As Exception
            ' Every failure, repository or other, ends here: logged in full, with the caller
            ' getting ex.Message and Nothing as the date.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
            prefstrErrMsg = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gibt das Sync-Datum des Projekts 'pstrPrjRepNr' zurück, bzw. 'Nothing', wenn noch nicht synchronisiert wurde
    ''' </summary>
    Public Function GetProjektSynchroDatum(ByVal pintFirmenNr As Integer, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) As Date? Implements ISynchroService.GetProjektSynchroDatum
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Project-level counterpart of GetProjektPositionenSynchroDatum; pbolReparatur picks the
        ' view, the BezugAuf prefix and the Bereich.
        Try
            ' Datenbank-Zugriff
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)

            ' Einlesen der Firmen-Nr. der Sicht
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(If(pbolReparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))

            ' Einlesen
            Dim enuBezug As EnumBezug = If(pbolReparatur, EnumBezug.Reparatur, EnumBezug.Projekt)
            Dim enuBereich As EnumBereich = If(pbolReparatur, EnumBereich.Reparatur, EnumBereich.Projekt)
            ' For repair "123" the row is BezugAuf "Reparatur 123" with Bereich "Reparatur", found
            ' under the firm of the repair view.
            Dim strBezugAuf As String = enuBezug.ToString & " " & pstrPrjRepNr
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim strErrMsg As String = ""
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, enuBereich.ToString, intFirmenNr, strErrMsg)
            ' Repository messages become exceptions so that they are logged and returned in the
            ' same way as other failures.
            If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))

            ' Abbruch?
            If IsNothing(op) Then Return Nothing

            ' Rückgabe des Synchronisierungs-Datums
            Return op.SynchronisiertAm

        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
            prefstrErrMsg = ex.Message
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Einlesen des (in der Window-DB gespeicherten) Registrierungsschlüssels
    ''' </summary>
    Private Function GetRegKeyCode() As String
        ' The key is read from the firm 0 database, not from the firm passed to the calling
        ' method, so it is the same for every firm.
        Dim da As DataAccess = DataAccessFactory.CreateDataAccess(0)
        Dim gset As New XPASGlobalEinstellungenRepository(da)
        ' Only RegKeyCode is added to the property filter before the read; the row is then fetched
        ' with key 0.
        gset.PropertiesFilter.Add("RegKeyCode")
        Dim strErrMsg As String = ""
        Dim gse As XPASGlobalEinstellungen = gset.Get(0, strErrMsg)
        ' Throws on repository errors. The callers invoke this before setting strActivity, so such
        ' an error reaches Finally with an empty activity and gets no step prefix.
        If Not String.IsNullOrEmpty(strErrMsg) Then Throw New Exception(ErrorHelper.TruncateErrMsg(strErrMsg))
        ' No row yields an empty string, which the callers treat as no registration key and use to
        ' skip all server work.
        If IsNothing(gse) Then Return String.Empty
        Return gse.RegKeyCode
    End Function

    ''' <summary>
    ''' Hinzufügen eines Sync-Eintrags für das Projekt 'pstrPrjNr' 
    ''' </summary>
    Public Sub ProjektPositionenSynchroAktivieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektPositionenSynchroAktivieren
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Activation touches only local rows: after connection and license checks it requires an
        ' active project row and inserts a position row if none exists yet.
        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' Same mode and code list as ProjektPositionenSynchronisieren, so a project that can
            ' be activated here also passes that method's license check.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppClientPositionen, New List(Of String) From {"T", "D"})
            If Not acrResult.Licensed Then
                prefstrErrMsg = acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Einlesen, ob die Synchronisierung der Positionen für dieses Projekt bereits erfasst wurde
            strActivity = "Prüfen der Aktivierung der Projekt-Synchronisierung"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(ProjektPositionRepository.DBName)
            ' The position row may only exist when the project row exists; this nested call
            ' returns its own message through prefstrErrMsg and stops the method if that is set.
            Dim blnSynchroAktiv = Me.GetIstProjektSynchroAktiv(intFirmenNr, pstrPrjNr, False, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' No project row means the project itself is not activated, reported as an Error-level
            ' message with the current step as prefix.
            If Not blnSynchroAktiv Then
                prefstrErrMsg = "Synchronisierung des Projekts " & pstrPrjNr.ToString & " nicht aktiviert."
                Exit Try
            End If

            strActivity = "Einlesen des Synchro-Eintrags"
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim strBezugAuf As String = EnumBezug.Projekt.ToString & " " & pstrPrjNr
            Dim strBereich As String = EnumBereich.ProjektPositionen.ToString
            ' The firm number comes from the position view, matching the key used by the other
            ' position methods.
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, strBereich, intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' An existing row makes the call a no-op, reported as Information so the caller sees a
            ' notice rather than an error.
            If Not IsNothing(op) Then
                ' Warnung, Synchronisierung bereits aktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchro-Aktivierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen. Synchronisierung bereits aktiviert."
                Exit Try
            End If

            ' Einfügen
            strActivity = "Einfügen des Sychro-Eintrags"
            ' The new row has no SynchronisiertAm yet, so GetProjektPositionenSynchroDatum returns
            ' Nothing for it until the first run.
            op = New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = strBezugAuf, .Bereich = strBereich, .FirmenNr = intFirmenNr}
            ' Insert reports failure through the message; on success the method falls through with
            ' an empty message.
            rep.Insert(op, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                ' Same message handling as the other operations: an Error level with a known step
                ' gets the "Fehler beim" prefix, then the text is logged and truncated.
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sync-Eintrag löschen
    ''' </summary>
    Public Sub ProjektPositionenSynchroDeaktivieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektPositionenSynchroDeaktivieren
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' Verfügbarkeit des Registrierungsschlüssels prüfen
            Dim strRegKeyCode = GetRegKeyCode()
            ' An empty key switches off every server step below, so deactivation then only deletes
            ' the local row.
            Dim blnSTCAvailable = Not String.IsNullOrEmpty(strRegKeyCode)

            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            ' The connection is required even without a key, although the local delete would not
            ' need it.
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If

            ' Sync-Eintrag einlesen
            strActivity = "Einlesen des Synchro-Eintrags"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(ProjektPositionRepository.DBName)
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim strBezugAuf As String = EnumBezug.Projekt.ToString & " " & pstrPrjNr
            Dim strBereich As String = EnumBereich.ProjektPositionen.ToString
            ' Looks up the position row under the same key used by activation and synchronization.
            Dim op As TeltaLiaCloudGlobalSynchro = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, strBereich, intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' A missing row means nothing to deactivate; reported as Information and the method
            ' ends.
            If IsNothing(op) Then
                ' Warnung, Synchronisierung bereits deaktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchro-Deaktivierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen. Synchronisierung bereits deaktiviert."
                Exit Try
            End If

            ' Server work happens only when a registration key exists.
            If blnSTCAvailable Then
                ' Projekt-ID einlesen
                strActivity = "Lesen der Projekt-ID des Projekts " & pstrPrjNr & " vom WebServer"
                Dim csc As New EvdaVelServiceClient
                ' The False argument looks up the project, not a repair; an ID of 0 means the
                ' project is not on the server.
                Dim intProjektID As Integer = csc.ProjekteGetProjektIDByPrjNr(CodexKundenNr, intFirmenNr, pstrPrjNr, False)

                ' Projekt-Positionen synchronisieren
                strActivity = "Synchronisierung der Projekt-Positionen"
                ' A last synchronization runs only for a project found on the server whose row is
                ' not yet flagged. A retry after an interrupted deactivation therefore skips it
                ' and carries on with the cleanup.
                If intProjektID <> 0 And Not op.Löschen And Not String.IsNullOrEmpty(strRegKeyCode) Then
                    Me.ProjektPositionenSynchronisieren(intFirmenNr, pstrPrjNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        ' The nested call has already logged its message. A text starting with
                        ' "Fehler" came from its Error path and stays an error here, while other
                        ' texts are passed on as Information.
                        enuErrEventType = If(prefstrErrMsg.StartsWith("Fehler"), TraceEventType.Error, TraceEventType.Information)
                        Exit Try
                    End If
                End If

                ' Löschen markieren
                strActivity = "Markieren des Synchro-Eintrags zum Löschen"
                ' The row is flagged before the server delete. If the delete or the final row
                ' removal fails, ProjektPositionenSynchronisieren refuses to run until
                ' deactivation is repeated.
                op.Löschen = True
                rep.Update(op, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

                ' Löschen auf Webserver (nur der Projekt-Positionen)
                strActivity = "Löschen der Projekt-Positionen auf den Apps"
                ' Only the positions are removed from the server; the project itself stays. With
                ' ID 0 there is nothing to remove.
                If intProjektID <> 0 Then csc.ProjektPositionenDeleteByProjektID(intProjektID)
            End If

            ' Löschen
            strActivity = "Löschen des Synchro-Eintrags"
            ' Reached with or without a key; removing the row is what makes
            ' GetIstProjektPositionenSynchroAktiv return False afterwards.
            rep.Delete(op.RecordNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Synchronisierung des Projektes 'pstrPrjNr' 
    ''' </summary>
    Public Sub ProjektPositionenSynchronisieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjNr As String, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektPositionenSynchronisieren
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' Verfügbarkeit des Registrierungsschlüssels prüfen
            Dim strRegKeyCode = GetRegKeyCode()
            ' As in deactivation, an empty key skips all server work, and the method then only
            ' stamps a new date on the row.
            Dim blnSTCAvailable = Not String.IsNullOrEmpty(strRegKeyCode)

            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' The license is checked before any database access, so an unlicensed call ends
            ' without reading local rows.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppClientPositionen, New List(Of String) From {"T", "D"})
            If Not acrResult.Licensed Then
                prefstrErrMsg = "Synchronisierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen. " & acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Sync-Eintrag lesen
            strActivity = "Laden des Synchro-Eintrags"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(ProjektPositionRepository.DBName)
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim op As TeltaLiaCloudGlobalSynchro =
                rep.GetByBezugAufBereichFirmenNr(EnumBezug.Projekt.ToString & " " & pstrPrjNr,
                                                 EnumBereich.ProjektPositionen.ToString, intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' Positions are synchronized only for projects whose position sync was activated; a
            ' missing row is reported as Information.
            If IsNothing(op) Then
                ' Warnung, Synchronisierung nicht aktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchronisierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen. Synchronisierung nicht aktiviert"
                Exit Try
            End If

            ' Server work runs only with a registration key; without one, execution jumps straight
            ' to the date stamp.
            If blnSTCAvailable Then
                ' Löschmarkierung prüfen
                strActivity = "Prüfen des Synchro-Eintrags"
                ' A flagged row is left over from an interrupted deactivation. Syncing is refused,
                ' at Error level, until deactivation is run again.
                If op.Löschen Then
                    prefstrErrMsg = "Synchronisierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen." & vbNewLine &
                                    "Zur Behebung dieses Fehlers deaktivieren Sie bitte " &
                                    "die Synchronisierung der Projekt-Positionen für dieses Projekt. (Die Synchronisierung kann bei Bedarf wieder aktiviert werden.)"
                    Exit Try
                End If

                ' Prüfen, ob das Projekt 'pstrPrjNr' bereits auf dem Webserver vorhanden ist
                strActivity = "Prüfen, ob das Projekt bereits zu den Apps hochgeladen wurde"
                Dim csc As New EvdaVelServiceClient
                ' ID 0 means the project has not been uploaded yet; positions cannot be
                ' synchronized without it, so the method stops.
                Dim webID As Integer = csc.ProjekteGetProjektIDByPrjNr(CodexKundenNr, intFirmenNr, pstrPrjNr, False)

                ' Nicht vorhanden -> Warnung
                If webID = 0 Then
                    ' Error-level message, so the caller receives it prefixed with "Fehler beim
                    ' Prüfen, ob das Projekt bereits zu den Apps hochgeladen wurde".
                    prefstrErrMsg = "Synchronisierung der Projekt-Positionen des Projekts " & pstrPrjNr & " abgebrochen." & vbNewLine &
                                    "Das Projekt " & pstrPrjNr & " wurde nicht auf dem WebServer gefunden."
                    Exit Try
                End If

                ' Projekt-Positionen synchronisieren
                strActivity = "Synchronisieren der Projekt-Positionen"
                ' Positions get all five permissions combined with Or, including DeleteOnServer.
                Dim spm As SynchroPermissions = SynchroPermissions.InsertOnClient Or SynchroPermissions.UpdateOnClient Or SynchroPermissions.InsertOnServer Or SynchroPermissions.UpdateOnServer Or SynchroPermissions.DeleteOnServer
                ' Both synchronizers receive the date of the previous run, because the row's date
                ' is only updated after both have finished; they share the same DataAccess and
                ' service client.
                Dim ps As New PositionSynchronizer(op.SynchronisiertAm, spm, CodexKundenNr, pstrPrjNr, da, csc)
                ps.Synchronize()

                ' Arbeitsfortschritte synchronisieren
                strActivity = "Synchronisieren der Arbeitsfortschritte"
                ' Work progress entries get the same permissions as positions except
                ' DeleteOnServer.
                spm = SynchroPermissions.InsertOnClient Or SynchroPermissions.UpdateOnClient Or SynchroPermissions.InsertOnServer Or SynchroPermissions.UpdateOnServer
                Dim afs As New ArbeitsfortschrittSynchronizer(op.SynchronisiertAm, spm, CodexKundenNr, pstrPrjNr, da, csc)
                afs.Synchronize()
            End If

            ' Aktualisierungsdatum speichern
            strActivity = "Aktualisieren des Synchronisierungs-Datums"
            ' Stamped only when every earlier step returned without error; a synchronizer
            ' exception skips this, leaving the old date for the next run.
            op.SynchronisiertAm = Date.Now
            op.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            rep.Update(op, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub
#End Region

#Region "Projekt"
    ''' <summary>
    ''' Hinzufügen eines Sync-Eintrags für das Projekt 'pstrPrjRepNr' und die Firma mit der Nr. 'pintFirmenNr'
    ''' </summary>
    Public Sub ProjektSynchroAktivieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektSynchroAktivieren
        ' Initialisierungen
        prefstrErrMsg = ""

        ' Activation checks that the project exists locally and is synchronisable, checks
        ' connection and license, records a check row when that table exists, and inserts the
        ' project row unless one is present.
        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' Projekt/Reparatur-Daten einlesen
            strActivity = "Einlesen des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " aus der Datenbank"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            ' The firm number comes from the repair or the project view, depending on
            ' pbolReparatur, and is used later for the row key.
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(If(pbolReparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))
            ' Declared as the shared interface so that repair and project records go through the
            ' same checks below.
            Dim op As IVormaske
            If pbolReparatur Then
                Dim repov As New RepVormaskeRepository(da)
                op = repov.GetByRepNr(pstrPrjRepNr, prefstrErrMsg)
            Else
                Dim prjvs As New PrjVormaskeRepository(da)
                op = prjvs.GetByPrjNr(pstrPrjRepNr, prefstrErrMsg)
            End If
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' A missing record is an Error-level message naming the project, e.g. "Das
            ' Reparatur-Projekt 123 wurde nicht in der Datenbank gefunden.".
            If IsNothing(op) Then
                prefstrErrMsg = "Das " & If(pbolReparatur, "Reparatur-", "") & "Projekt " & pstrPrjRepNr & " wurde nicht in der Datenbank gefunden."
                Exit Try
            End If

            ' Synchronisations-Voraussetzungen überprüfen
            strActivity = "Prüfen der Synchronisierungs-Voraussetzungen des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr
            ' AndAlso short-circuits, so the cast to PrjVormaske happens only for non-repair
            ' records; repair records are never cast.
            Dim blnWartungsProjekt = Not op.IstReparatur AndAlso DirectCast(op, PrjVormaske).WartungsProjekt
            ' The Boolean result is ignored; only the message returned by the check decides
            ' whether activation goes on.
            Me.GetIstProjektSynchronisierbar(op.PrjRepNr, op.HNr, blnWartungsProjekt, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                ' Prefixes the reason with the project, e.g. "Projekt 123: Projekte ohne
                ' Projekt-Nr. können nicht ...".
                prefstrErrMsg = If(pbolReparatur, "Reparatur-", "") & "Projekt " & pstrPrjRepNr & ": " & prefstrErrMsg
                enuErrEventType = If(prefstrErrMsg.StartsWith("Fehler"), TraceEventType.Error, TraceEventType.Information)
                Exit Try
            End If

            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' Called without a code list, unlike the position methods, which pass their own.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppClientPositionen)
            If Not acrResult.Licensed Then
                prefstrErrMsg = acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Einlesen, ob die Synchronisierungs-Prüfung für dieses Projekt bereits erfasst wurde
            strActivity = "Einlesen des Projekt-Synchro-Prüfung-Eintrags"
            Dim rep As TeltaLiaCloudGlobalSynchroRepository
            Dim enuB As EnumBezug
            Dim enuBereich As EnumBereich
            Dim strBezugAuf As String
            Dim strBereich As String
            Dim gse As TeltaLiaCloudGlobalSynchro
            ' The check table is optional: when it does not exist in the database, this whole step
            ' is skipped.
            If da.GetTableExists(TeltaLiaCloudProjektSynchroPrüfungRepository.DBName,
                                 TeltaLiaCloudProjektSynchroPrüfungRepository.TableName) Then
                ' Prüfungs-Eintrag vorhanden
                Dim gsrp As New TeltaLiaCloudProjektSynchroPrüfungRepository(da)
                Dim gsep As TeltaLiaCloudProjektSynchroPrüfung = gsrp.GetByPrjNrReparatur(pstrPrjRepNr, pbolReparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
                strActivity = "Einfügen des Projekt-Synchro-Prüfung-Eintrags"
                If IsNothing(gsep) Then
                    ' Einfügen
                    gsep = New TeltaLiaCloudProjektSynchroPrüfung() With {.ErstelltAm = Date.Now, .ErstelltVon = Environment.MachineName & "\" & Environment.UserName,
                                                                        .PrjNr = pstrPrjRepNr, .Reparatur = pbolReparatur}
                    gsrp.Insert(gsep, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
                End If
            End If

            strActivity = "Einlesen des Synchro-Eintrags"
            rep = New TeltaLiaCloudGlobalSynchroRepository(da)
            enuB = If(pbolReparatur, EnumBezug.Reparatur, EnumBezug.Projekt)
            enuBereich = If(pbolReparatur, EnumBereich.Reparatur, EnumBereich.Projekt)
            strBezugAuf = enuB.ToString & " " & pstrPrjRepNr
            strBereich = enuBereich.ToString
            ' Looked up after the check row step, so an already activated project still ends with
            ' a check row present.
            gse = rep.GetByBezugAufBereichFirmenNr(strBezugAuf, strBereich, intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' An existing project row is reported as Information and nothing is inserted.
            If Not IsNothing(gse) Then
                ' Warnung, Synchronisierung bereits aktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchro-Aktivierung des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " abgebrochen. Synchronisierung bereits aktiviert."
                Exit Try
            End If

            ' Einfügen
            strActivity = "Einfügen des Sychro-Eintrags"
            ' Inserted without SynchronisiertAm, so the first ProjektSynchronisieren runs with no
            ' previous date.
            gse = New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = strBezugAuf, .Bereich = strBereich, .FirmenNr = intFirmenNr}
            rep.Insert(gse, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sync-Eintrag löschen
    ''' </summary>
    Public Sub ProjektSynchroDeaktivieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektSynchroDeaktivieren
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' Verfügbarkeit des Registrierungsschlüssels prüfen
            Dim strRegKeyCode = GetRegKeyCode()
            ' Without a key, deactivation skips the server checks, the last sync and the server
            ' delete, and only removes local rows.
            Dim blnSTCAvailable = Not String.IsNullOrEmpty(strRegKeyCode)

            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If

            ' Einlesen, ob der Synchronisierungs-Prüfung-Eintrag für dieses Projekt vorhanden ist
            strActivity = "Einlesen des Projekt-Synchro-Prüfung-Eintrags"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            ' Project or repair view, by pbolReparatur; this firm number is also passed to the
            ' nested position calls.
            Dim intFirmenNr As Integer = da.GetFirmenNrFromView(If(pbolReparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))
            Dim rep As New TeltaLiaCloudProjektSynchroPrüfungRepository(da)
            Dim gse As TeltaLiaCloudProjektSynchroPrüfung = Nothing
            ' The check row is read only when its table exists; otherwise gse stays Nothing and
            ' its delete is skipped at the end.
            If da.GetTableExists(TeltaLiaCloudProjektSynchroPrüfungRepository.DBName,
                                 TeltaLiaCloudProjektSynchroPrüfungRepository.TableName) Then
                gse = rep.GetByPrjNrReparatur(pstrPrjRepNr, pbolReparatur, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            End If

            strActivity = "Einlesen des Synchro-Eintrags"
            Dim rep2 As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim enuB As EnumBezug = If(pbolReparatur, EnumBezug.Reparatur, EnumBezug.Projekt)
            Dim enuBereich As EnumBereich = If(pbolReparatur, EnumBereich.Reparatur, EnumBereich.Projekt)
            Dim op As TeltaLiaCloudGlobalSynchro =
                rep2.GetByBezugAufBereichFirmenNr(enuB.ToString & " " & pstrPrjRepNr,
                                                  enuBereich.ToString,
                                                  intFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' A missing project row is reported as Information, and neither the check row nor
            ' anything on the server is touched.
            If IsNothing(op) Then
                ' Warnung, Synchronisierung bereits deaktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchro-Deaktivierung des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " abgebrochen. Synchronisierung bereits deaktiviert."
                Exit Try
            End If

            ' Stays 0 without a key; the position step below treats that case like a project found
            ' on the server.
            Dim intProjektID As Integer = 0
            Dim csc As New EvdaVelServiceClient
            If blnSTCAvailable Then
                ' Projekt-ID einlesen
                strActivity = "Lesen der Projekt-ID des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " vom WebServer"
                ' Unlike the position methods, pbolReparatur is passed through, so repairs are
                ' looked up as repairs.
                intProjektID = csc.ProjekteGetProjektIDByPrjNr(CodexKundenNr, intFirmenNr, pstrPrjRepNr, pbolReparatur)

                ' 'aktuellen' Arbeitszeiten/Dokumente/Bilder löschen
                strActivity = "Prüfen der aktuellen Projekt-Daten der Apps"
                ' Deactivation is refused while the server still holds entries for the project.
                ' The counts are checked in a fixed order and the first non-zero one decides the
                ' message.
                If intProjektID <> 0 And Not String.IsNullOrEmpty(strRegKeyCode) Then
                    ' Each refusal is Information, so the caller gets the plain request without an
                    ' error prefix.
                    If csc.ZeitwerteGetCountByProjektID(intProjektID) > 0 Then
                        ' 'aktuelle' Zeitwerte vorhanden
                        enuErrEventType = TraceEventType.Information
                        prefstrErrMsg = "Bitte laden Sie zuerst die aktuellen Arbeitszeiten der Apps mit Hilfe des Synchro-Tools herunter."
                        Exit Try
                    End If
                    If csc.LohnwerteGetCountByProjektID(intProjektID) > 0 Then
                        ' 'aktuelle' Lohnwerte vorhanden
                        enuErrEventType = TraceEventType.Information
                        prefstrErrMsg = "Bitte laden Sie zuerst die aktuellen Arbeitszeiten/Lohnwerte der Apps mit Hilfe des Synchro-Tools herunter."
                        Exit Try
                    End If
                    If csc.ArbeitsnotizGetCountByProjektID(intProjektID) > 0 Then
                        ' 'aktuelle' Arbeitsnotizen vorhanden
                        enuErrEventType = TraceEventType.Information
                        prefstrErrMsg = "Bitte laden Sie zuerst die aktuellen Arbeitszeiten/Arbeitsnotizen der Apps mit Hilfe des Synchro-Tools herunter."
                        Exit Try
                    End If
                    ' The True argument narrows the count to one kind of document for the same
                    ' project ID.
                    If csc.DokumenteGetCountByProjektIDAktualisierung(intProjektID, True) > 0 Then
                        ' 'aktuelle' Dokumente vorhanden
                        enuErrEventType = TraceEventType.Information
                        prefstrErrMsg = "Bitte laden Sie zuerst die aktuellen Dokumente der Apps mit Hilfe des Synchro-Tools herunter."
                        Exit Try
                    End If
                    If csc.BilderGetCountByProjektID(intProjektID) > 0 Then
                        ' 'aktuelle' Bilder vorhanden
                        enuErrEventType = TraceEventType.Information
                        prefstrErrMsg = "Bitte laden Sie zuerst die aktuellen Bilder der Apps mit Hilfe des Synchro-Tools herunter."
                        Exit Try
                    End If
                End If
            End If

            ' Sync-Projekt-Positionen-Eintrag deaktivieren
            strActivity = "Deaktivieren der Synchronisierung der Projekt-Positionen"
            ' Runs for projects only, never repairs, and only when the project was found on the
            ' server or no key exists. With a key and ID 0 the position row is left alone.
            If (intProjektID <> 0 Or Not blnSTCAvailable) And Not pbolReparatur Then
                ' Called with the firm number already taken from the view; a repository message
                ' stops deactivation here.
                Dim blnSynchroAktiv = Me.GetIstProjektPositionenSynchroAktiv(intFirmenNr, pstrPrjRepNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
                If blnSynchroAktiv Then
                    ' The nested call ends with its own server delete and row removal; its message
                    ' is classified by the "Fehler" prefix as in the position deactivation.
                    Me.ProjektPositionenSynchroDeaktivieren(intFirmenNr, pstrPrjRepNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        enuErrEventType = If(prefstrErrMsg.StartsWith("Fehler"), TraceEventType.Error, TraceEventType.Information)
                        Exit Try
                    End If
                End If
            End If

            ' Projekt synchronisieren
            If blnSTCAvailable Then
                strActivity = "Synchronisieren des Projekts"
                ' A flagged row skips this last sync so that a repeated deactivation can complete
                ' the cleanup.
                If intProjektID <> 0 And Not op.Löschen And Not String.IsNullOrEmpty(strRegKeyCode) Then
                    Me.ProjektSynchronisieren(intFirmenNr, pstrPrjRepNr, pbolReparatur, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                        enuErrEventType = If(prefstrErrMsg.StartsWith("Fehler"), TraceEventType.Error, TraceEventType.Information)
                        Exit Try
                    End If
                End If

                ' Löschmarkierung hinztufügen
                strActivity = "Markieren des Synchro-Eintrags zum Löschen"
                ' Flagged before the server delete, so an interrupted run leaves a row that
                ' ProjektSynchronisieren refuses until deactivation is repeated.
                op.Löschen = True
                rep2.Update(op, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

                ' Löschen auf Webserver (nur des Projekts)
                strActivity = "Löschen des Projekts auf den Apps"
                ' Removes the project on the server; ID 0 means there is nothing there to remove.
                If intProjektID <> 0 Then csc.ProjekteDelete(intProjektID)
            End If

            ' Transaction erzeugen
            Using ts As ITransactionScope = TransactionScopeFactory.CreateScope
                ' Synchronisierungs-Prüfung-Eintrag löschen
                strActivity = "Löschen des Projekt-Synchro-Prüfung-Eintrags"
                ' Both local deletes share one scope. An Exit Try inside the Using disposes the
                ' scope without reaching Complete.
                If Not IsNothing(gse) Then
                    rep.Delete(gse.RecordNr, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
                End If

                ' Synchro-Eintrag löschen
                strActivity = "Löschen des Synchro-Eintrags"
                ' Removing the project row is what makes GetIstProjektSynchroAktiv return False
                ' afterwards.
                rep2.Delete(op.RecordNr, prefstrErrMsg)
                If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

                ' Transaction abschliessen
                ts.Complete()
            End Using

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Synchronisierung des Projektes 'pstrPrjRepNr' und der Firma mit der Nr. 'pintFirmenNr'
    ''' </summary>
    Public Sub ProjektSynchronisieren(ByVal pintFirmenNr As Integer, ByVal pstrPrjRepNr As String, ByVal pbolReparatur As Boolean, ByRef prefstrErrMsg As String) Implements ISynchroService.ProjektSynchronisieren
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' Verfügbarkeit des Registrierungsschlüssels prüfen
            Dim strRegKeyCode = GetRegKeyCode()
            ' An empty key skips the server part, and the method then only stamps a new date on
            ' the row.
            Dim blnSTCAvailable = Not String.IsNullOrEmpty(strRegKeyCode)

            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' Same mode as activation and without a code list, so projects and repairs are checked
            ' alike.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppClientPositionen)
            If Not acrResult.Licensed Then
                prefstrErrMsg = "Synchronisierung des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " abgebrochen. " & acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Sync-Eintrag lesen
            strActivity = "Laden des Synchro-Eintrags"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            ' Firm of the project or repair view; it must match the one used when the row was
            ' inserted, or the row is not found.
            Dim intFirmenNrA As Integer = da.GetFirmenNrFromView(If(pbolReparatur, RepVormaskeRepository.DBName, PrjVormaskeRepository.DBName))
            Dim rep As New TeltaLiaCloudGlobalSynchroRepository(da)
            Dim enuB As EnumBezug = If(pbolReparatur, EnumBezug.Reparatur, EnumBezug.Projekt)
            Dim enuBereich As EnumBereich = If(pbolReparatur, EnumBereich.Reparatur, EnumBereich.Projekt)
            Dim op As TeltaLiaCloudGlobalSynchro =
                rep.GetByBezugAufBereichFirmenNr(enuB.ToString & " " & pstrPrjRepNr,
                                                 enuBereich.ToString,
                                                 intFirmenNrA, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' No row means the project was never activated; reported as Information and nothing is
            ' synchronized.
            If IsNothing(op) Then
                ' Warnung, Synchronisierung nicht aktiviert
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Synchronisierung des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " abgebrochen. Synchronisierung nicht aktiviert"
                Exit Try
            End If

            If blnSTCAvailable Then
                ' Löschmarkierung prüfen
                strActivity = "Prüfen des Synchro-Eintrags"
                ' A flagged row comes from an interrupted deactivation; synchronizing is refused
                ' at Error level until deactivation is repeated.
                If op.Löschen Then
                    prefstrErrMsg = "Synchronisierung des " & If(pbolReparatur, "Reparatur-", "") & "Projekts " & pstrPrjRepNr & " abgebrochen." & vbNewLine &
                                    "Zur Behebung dieses Fehlers deaktivieren Sie bitte " &
                                    "die Synchronisierung für dieses Projekt. (Die Synchronisierung kann bei Bedarf wieder aktiviert werden.)"
                    Exit Try
                End If

                ' Prüfen, ob das Projekt 'pstrPrjRepNr' bereits auf dem Webserver vorhanden ist
                strActivity = "Prüfen, ob das Projekt bereits hochgeladen wurde"
                Dim csc As New EvdaVelServiceClient
                ' pbolReparatur is passed so that repairs and projects with the same number are
                ' told apart on the server.
                Dim webID As Integer = csc.ProjekteGetProjektIDByPrjNr(CodexKundenNr, intFirmenNrA, pstrPrjRepNr, pbolReparatur)

                ' Nicht vorhanden
                If webID = 0 Then
                    ' Synchro-Datum zurücksetzen, damit das Projekt 'pstrPrjRepNr' hochgeladen wird
                    strActivity = "Zurücksetzen des Synchro-Datums, damit das " & If(pbolReparatur, "Reparatur-", "") & "Projekt " & pstrPrjRepNr & " beim Synchronisieren hochgeladen wird"
                    ' Clearing the date and saving it before the sync means that if the
                    ' synchronizer fails, the next run still starts without a previous date.
                    op.SynchronisiertAm = Nothing
                    op.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
                    ' The cleared date is stored at once; a failure here stops the method before
                    ' any synchronizer runs.
                    rep.Update(op, prefstrErrMsg)
                    If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
                End If

                ' Projekt synchronisieren
                strActivity = "Synchronisieren des Projekts"
                ' Projects and repairs get the same five permissions, including DeleteOnServer.
                Dim spm = SynchroPermissions.InsertOnClient Or SynchroPermissions.UpdateOnClient Or SynchroPermissions.InsertOnServer Or SynchroPermissions.UpdateOnServer Or SynchroPermissions.DeleteOnServer
                Dim s As ISynchronizer
                ' Both synchronizer types take the same arguments and are used through
                ' ISynchronizer; only the type chosen by pbolReparatur differs.
                If pbolReparatur Then
                    s = New ReparaturSynchronizer(op.SynchronisiertAm, spm, CodexKundenNr, pstrPrjRepNr, da, csc)
                Else
                    s = New ProjektSynchronizer(op.SynchronisiertAm, spm, CodexKundenNr, pstrPrjRepNr, da, csc)
                End If
                s.Synchronize()
            End If

            ' Aktualisierungsdatum speichern
            strActivity = "Aktualisieren des Synchronisierungs-Datums"
            ' Stamped after a successful sync, or straight away when no key exists; this date is
            ' what the next run passes to the synchronizer.
            op.SynchronisiertAm = Date.Now
            op.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            rep.Update(op, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub
#End Region

#Region "Sichten"
    ''' <summary>
    ''' Replaces the view settings of firm pintFirmenNr on the server with the single local record;
    ''' unlike the other uploads it keeps no sync row and no date.
    ''' </summary>
    Public Sub SichtenUploaden(ByVal pintFirmenNr As Integer, ByRef prefstrErrMsg As String) Implements ISynchroService.SichtenUploaden
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' Upload mode without a code list, unlike the article and daily-plan uploads.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppUploadOnClient)
            If Not acrResult.Licensed Then
                prefstrErrMsg = "Upload der Sichten abgebrochen. " & acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Sicht-Einstellungen laden
            strActivity = "Einlesen der Sichten-Einstellungen"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            Dim xwsr As New XVelvelorGlobalSichtRepository(da)
            ' Uses pintFirmenNr directly rather than a firm number taken from a view.
            Dim xws As XVelvelorGlobalSicht = xwsr.GetByFirmenNr(pintFirmenNr, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            ' No local record ends the upload as Information, before anything on the server is
            ' deleted.
            If IsNothing(xws) Then
                enuErrEventType = TraceEventType.Information
                prefstrErrMsg = "Hochladen der Sichten-Einstellungen abgebrochen. Sichten-Einstellungen nicht in Datenbank vorgefunden."
                Exit Try
            End If

            ' Sichten-Einstellungen mappen
            strActivity = "Mappen der Sichten-Einstellungen"
            ' The customer number goes into the profile, so the configuration is rebuilt on every
            ' call as in the article upload.
            Dim mpp As New MappingProfile_XVelvelorGlobalSicht_WebSicht(CodexKundenNr)
            Dim mcfg As New MapperConfiguration(Sub(cfg As IMapperConfigurationExpression) cfg.AddProfile(mpp))
            Dim mpr As IMapper = mcfg.CreateMapper
            Dim ws As WebSicht = mpr.Map(Of WebSicht)(xws)

            ' Alle Sichten-Einstellungen auf Web löschen
            strActivity = "Löschen der Sichten-Einstellungen auf dem Webserver"
            Dim csc As New EvdaVelServiceClient
            ' The delete covers every view setting of the firm, and the insert then adds exactly
            ' one.
            csc.SichtenDeleteByFirmenNr(CodexKundenNr, pintFirmenNr)

            ' Sichten-Einstellungen zum Web-Server hochladen
            strActivity = "Hochladen der Sichten-Einstellungen auf den Webserver"
            ' If this throws after the delete, the error is reported under the upload step.
            csc.SichtenInsert(ws)

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub
#End Region

#Region "Tagesplanung"
    ''' <summary>
    ''' Rebuilds the server's daily plans from local planner data in the given date range. It
    ''' resolves projects and employees on the server first, maps and filters the entries, replaces
    ''' the firm's plans, then stamps the project and repair rows.
    ''' </summary>
    Public Sub TagesplanungUploaden(ByVal pintFirmenNr As Integer, ByVal pdatMinDatum As Date?, ByVal pdatMaxDatum As Date?, ByRef prefstrErrMsg As String) _
        Implements ISynchroService.TagesplanungUploaden
        ' Initialisierungen
        prefstrErrMsg = ""

        Dim strActivity As String = ""
        Dim enuErrEventType As TraceEventType = TraceEventType.Error

        Try
            ' App-Registrierung prüfen
            strActivity = "Prüfen der Internet-Verbindung"
            If Not INetConHelper.IsInternetConnectionAvailable() Then
                prefstrErrMsg = "Keine Internet-Verbindung"
                Exit Try
            End If
            strActivity = "Prüfen der App-Registrierung"
            ' A single app code for daily plans.
            Dim acrResult As AppLicenseCheckResult = AppLizenzPruefen(AppLicenseCheckMode.AppUploadOnClient, New List(Of String) From {"T"})
            If Not acrResult.Licensed Then
                prefstrErrMsg = "Upload der Tagesplanungs-Daten abgebrochen. " & acrResult.Message
                enuErrEventType = If(acrResult.Success, TraceEventType.Information, TraceEventType.Error)
                Exit Try
            End If

            ' Sync-Einstellungen laden
            strActivity = "Laden der Synchro-Einträge"
            Dim da As DataAccess = DataAccessFactory.CreateDataAccess(pintFirmenNr)
            ' Project and repair plans may belong to different firms; these numbers pick the web
            ' project lookup, the server deletes and the two sync rows.
            Dim intFirmenNrP As Integer = da.GetFirmenNrFromView(PrjVormaskeRepository.DBName)
            Dim intFirmenNrR As Integer = da.GetFirmenNrFromView(RepVormaskeRepository.DBName)

            ' Sync-Einstellungen Projekt laden
            Dim gsr As New TeltaLiaCloudGlobalSynchroRepository(da)
            ' Keyed by the bare "Projekt" or "Reparatur" text with Bereich Tagesplanung, so there
            ' is one row per firm, not per project.
            Dim gseP As TeltaLiaCloudGlobalSynchro =
                gsr.GetByBezugAufBereichFirmenNr(EnumBezug.Projekt.ToString,
                                                 EnumBereich.Tagesplanung.ToString,
                                                 intFirmenNrP, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' Sync-Einstellungen Reparatur laden
            Dim gseR As TeltaLiaCloudGlobalSynchro =
                gsr.GetByBezugAufBereichFirmenNr(EnumBezug.Reparatur.ToString,
                                                 EnumBereich.Tagesplanung.ToString,
                                                 intFirmenNrR, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' Instanzieren
            gseP = If(gseP, New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = EnumBezug.Projekt.ToString, .Bereich = EnumBereich.Tagesplanung.ToString, .FirmenNr = intFirmenNrP})
            ' As in the article upload, missing rows become unsaved objects that the RecordNr test
            ' later inserts.
            gseR = If(gseR, New TeltaLiaCloudGlobalSynchro() With {.BezugAuf = EnumBezug.Reparatur.ToString, .Bereich = EnumBereich.Tagesplanung.ToString, .FirmenNr = intFirmenNrR})

            ' Planer-Projektdaten (plus PlanProjektbaustellen und TagesplanungBemerkungSachen) laden
            strActivity = "Einlesen der Planer-Projektdaten"
            Dim ppdr As New PlanProjektdatenRepository(da)
            ' The date range is handed to the repository unchanged; it limits only which local
            ' entries are read.
            Dim lstePlanerProjektdaten As List(Of PlanProjektdaten) = ppdr.GetListByMinMaxDatum(pdatMinDatum, pdatMaxDatum, prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' Planer-Fahrzeuge und Maschinen laden
            strActivity = "Einlesen der Fahrzeuge und Maschinen"
            Dim pfmr As New PlanFahrzeugeMaschinenRepository(da)
            ' The whole vehicle and machine list is loaded without a filter and handed to the
            ' mapping profile.
            Dim lstePlanFahrzeugeMaschinen As List(Of PlanFahrzeugeMaschinen) = pfmr.GetList(prefstrErrMsg)
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' WebProjekte einlesen (s. Abfage unten)
            strActivity = "Einlesen der Projekte vom WebServer"
            ' Prefixing "R" or "P" keeps a repair and a project with the same number apart before
            ' Distinct; repair 123 becomes "R123", project 123 "P123".
            Dim lstePrjNr As List(Of String) =
                lstePlanerProjektdaten.Select(
                    Function(pd) (If(pd.Reparatur, "R", "P") & pd.PrjNr)
                ).Distinct().ToList
            Dim csc As New EvdaVelServiceClient
            Dim lsteWP As New List(Of WebProjekt)
            For Each prjNr As String In lstePrjNr
                ' Splits the key again: "R123" gives number "123", repair True and the repair
                ' view's firm.
                Dim prjnummer As String = Mid(prjNr, 2)
                Dim blnR As Boolean = Left(prjNr, 1) = "R"
                Dim intFNr As Integer = If(blnR, intFirmenNrR, intFirmenNrP)
                Dim wp As WebProjekt = csc.ProjekteGetByPrjNr(CodexKundenNr, intFNr, prjnummer, blnR)
                If Not IsNothing(wp) Then
                    lsteWP.Add(wp)
                ElseIf Not String.Equals(prjnummer, "99999999") Then
                    Logger.WriteEntry(NameOf(SynchroService) & "." & NameOf(Me.TagesplanungUploaden) & ": " &
                                      If(blnR, "Reparatur-", "") & "Projekt mit der Nr. " & prjnummer & " nicht auf dem WebServer gefunden.",
                                      TraceEventType.Warning)
                End If
            Next

            ' Relevante WebMitarbeiter einlesen
            strActivity = "Einlesen der Mitarbeiter-Daten vom WebServer"
            ' Employees are looked up under the firm of the employee view, which may differ from
            ' the firm of the DataAccess.
            Dim fngNr1 As Integer = da.GetFirmenNrFromView("SMitarb")
            Dim lsteMitarbeiterNummer As List(Of String) = lstePlanerProjektdaten.Select(Function(pd) pd.Nummer).Distinct.ToList
            Dim lsteWMi As New List(Of WebMitarbeiter)
            For Each strMitarbNr As String In lsteMitarbeiterNummer
                ' Each distinct employee number costs one server call, plus a second one when the
                ' first finds nothing.
                Dim wmit As WebMitarbeiter = csc.MitarbeiterGetByNummerFirmenNr(CodexKundenNr, strMitarbNr, fngNr1)
                If IsNothing(wmit) Then
                    ' Falls back to firm 0 when the view firm has no such employee.
                    wmit = csc.MitarbeiterGetByNummerFirmenNr(CodexKundenNr, strMitarbNr, 0)
                End If
                If Not IsNothing(wmit) Then
                    lsteWMi.Add(wmit)
                ElseIf Not String.IsNullOrEmpty(strMitarbNr) And Not String.Equals(strMitarbNr, "9999") Then
                    Logger.WriteEntry(NameOf(SynchroService) & "." & NameOf(Me.TagesplanungUploaden) & $": zu Firma {fngNr1} " &
                                      If(fngNr1 <> da.FirmenNr, $"(Sicht der Fa. {da.FirmenNr}) ", "") &
                                      $"wurde kein Mitarbeiter mit der Nr. {strMitarbNr} auf dem WebServer gefunden.",
                                      TraceEventType.Warning)
                End If
            Next

            ' Planer-Projektdaten mappen
            strActivity = "Mappen der Planer-Projektdaten"
            ' The profile gets the resolved projects, employees and vehicles, so it can only refer
            ' to what was found above.
            Dim mpp As New MappingProfile_PlanProjektdaten_WebTagesplanung(lsteWP, lsteWMi, lstePlanFahrzeugeMaschinen)
            Dim mcfg As New MapperConfiguration(Sub(cfg As IMapperConfigurationExpression) cfg.AddProfile(mpp))
            Dim mpr As IMapper = mcfg.CreateMapper
            Dim lsteTagesplanungen = mpr.Map(Of List(Of WebTagesplanung))(lstePlanerProjektdaten)

            ' Alle Projekt-Tagesplanungen löschen
            strActivity = "Löschen der Tagesplanungen auf dem WebServer"
            ' The server delete is scoped by firm only, not by the date range, so every plan of
            ' the firm is replaced by the uploaded set.
            csc.TagesplanungDeleteByFirmenNr(CodexKundenNr, intFirmenNrP)
            ' A second delete runs only when the repair firm differs; the same firm is not cleared
            ' twice.
            If intFirmenNrR <> intFirmenNrP Then csc.TagesplanungDeleteByFirmenNr(CodexKundenNr, intFirmenNrR)

            ' Tagesplanungen zum Web-Server hochladen
            strActivity = "Hochladen der Tagesplanungen auf den WebServer"
            ' Keeps only entries with a positive project ID and either a positive employee ID or a
            ' non-empty KFZ_Bezeichnung. An entry with project 7, employee 0 and no vehicle is
            ' dropped.
            lsteTagesplanungen =
                lsteTagesplanungen.Where(
                    Function(wtp) wtp.ID_Projekt > 0 And (wtp.ID_Mitarbeiter > 0 Or Not String.IsNullOrEmpty(wtp.KFZ_Bezeichnung))
                ).ToList
            ' Sent after both deletes; if this throws, neither sync row is stamped.
            csc.TagesplanungInsertList(lsteTagesplanungen)

            ' Aktualisierungsdatum speichern
            strActivity = "Aktualisieren des Synchronisierungs-Datums der Projekt-Tagesplanungen"
            ' Project row first, then the repair row; a failure on the second leaves the first
            ' already stamped.
            gseP.SynchronisiertAm = Date.Now
            gseP.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            If gseP.RecordNr = 0 Then
                gsr.Insert(gseP, prefstrErrMsg)
            Else
                gsr.Update(gseP, prefstrErrMsg)
            End If
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try
            strActivity = "Aktualisieren des Synchronisierungs-Datums der Reparatur-Tagesplanungen"
            gseR.SynchronisiertAm = Date.Now
            gseR.SynchronisiertVon = Environment.MachineName & "\" & Environment.UserName
            ' Inserted or updated by RecordNr, exactly like the project row.
            If gseR.RecordNr = 0 Then
                gsr.Insert(gseR, prefstrErrMsg)
            Else
                gsr.Update(gseR, prefstrErrMsg)
            End If
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then Exit Try

            ' OK
            Exit Try
        Catch ex As Exception
            ' Fehler
            prefstrErrMsg = ErrorHelper.GetErrMsg(ex)
        Finally
            ' Fehler und Exceptions loggen und kürzen
            If Not String.IsNullOrEmpty(prefstrErrMsg) Then
                If Not String.IsNullOrEmpty(strActivity) And enuErrEventType = TraceEventType.Error Then prefstrErrMsg = "Fehler beim " & strActivity & ":" & vbNewLine & prefstrErrMsg
                Logger.WriteEntry(prefstrErrMsg, enuErrEventType)
                prefstrErrMsg = ErrorHelper.TruncateErrMsg(prefstrErrMsg)
            End If
        End Try
    End Sub
#End Region
#End Region

End Class
End Namespace
