' Runs the WPF single-instance application: at startup it reads the command line and stored
' settings into the shared AppSettings, then sets up logging, checks that the host client is
' running and opens the main window. GetAppSettingsAsync is the one place that fills AppSettings,
' and both Evt_Application_StartupAsync and Evt_Application_StartupNextInstance call it before
' they do anything else. When the program is started a second time, the running instance re-reads
' the new arguments into the same AppSettings, refreshes its window and may bring it to the front.
' Unhandled dispatcher exceptions are logged and shown, and the user chooses whether the process
' keeps running.
Imports System.Windows
Imports Calvario.AppLicenseCheck
Imports Calvario.AppLicenseCheck.Contract
Imports Calvario.Configuration.Contract
Imports Codex.INetConCheck
Imports IxtaRex.Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.SingleInstanceApplication
Imports Common.VB.Data
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs

Namespace IxtaRex
    ''' <summary>
    ''' Interaction logic for Application.xaml
    ''' </summary>
    Partial Public Class Application
        Inherits SingleInstanceApplicationBaseClass

        ''' <summary>
        ''' Last-chance handler for exceptions thrown on the UI thread. The user picks OK to keep
        ''' the application running or Cancel to close it.
        ''' </summary>
        Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
            Try
                ' A failing log write is swallowed so that the error dialog below is still shown.
                Logger.WriteEntry(ErrorHelper.GetErrMsg(e.Exception), System.Diagnostics.TraceEventType.Critical)
            Catch
            End Try

            ' Any answer other than OK, such as Cancel or closing the dialog, ends the
            ' application.
            If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
                Try
                    Logger.WriteEntry("Unbehandelte Ausnahme -> IxtaRex wird geschlossen.", TraceEventType.Information)
                Catch
                End Try
                Me.Shutdown()
            End If
            ' Marking the exception handled stops WPF from ending the process itself, so the
            ' user's choice above decides.
            e.Handled = True
        End Sub

        ''' <summary>
        ''' Clears the shared data-access settings that GetAppSettingsAsync filled.
        ''' </summary>
        Private Sub Evt_Application_Exit(sender As Object, e As System.Windows.ExitEventArgs) Handles Me.Exit
            ' IxtaRex App beendet.
            AppSettings.DataAccess.Clear()
        End Sub


        ''' <summary>
        ''' The Syncfusion license is registered before InitializeComponent, so it is in place
        ''' before any XAML-declared resources or controls are created.
        ''' </summary>
        Public Sub New()
            Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense("<SYNCFUSION_LICENSE_KEY>")
            InitializeComponent()
        End Sub

        ''' <summary>
        ''' Builds three trace sources that all share one file listener. General application
        ''' messages and the entries from the two named classes therefore end up in the same
        ''' per-machine, per-user svclog file.
        ''' </summary>
        Private Sub InitLogging()
            'Log-Dateien, TraceSource, TraceSwitch, TraceListener erstellen

            Dim TS As TraceSource


            '--------------- Allgemeine Log-Dateien ---------------------------------------
            TS = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", True)

            ' The path is built by plain concatenation, so VelvelorPfadServer must end with a
            ' backslash. Example: "\\srv\Velvelor\" plus MACHINE and USER gives
            ' "\\srv\Velvelor\IxtaRex\Log\MACHINE.USER.IxtaRexAppLog.svclog".
            Dim strInfoCenterLogFileName = AppSettings.VelvelorPfadServer & "IxtaRex\Log\" & System.Environment.MachineName & "." & System.Environment.UserName & ".IxtaRexAppLog.svclog"
            ' The single listener instance is reused below. MaxFileSizeMB limits the file to 3 MB.
            Dim infoCenterTraceListener As New CdTraceListener(strInfoCenterLogFileName) With {.MaxFileSizeMB = 3}

            TS.Listeners.Add(infoCenterTraceListener)
            ' Only this first source is added with True. The two class-specific sources below are
            ' added with False.
            Logger.AddTraceSource(TS, True)

            '--------------- Log-Dateien für einzelne Klassen ---------------------------------------
            Dim strWeatherForecast = GetType(Common.VB.Classes.WeatherForecast.WeatherForecastService).FullName
            ' The source name is the type's full name instead of a literal, so it follows the
            ' class's namespace and name.
            TS = TraceSourceHelper.CreateTraceSource(strWeatherForecast, "WeatherForecastServiceSwitch", "Information", True)
            TS.Listeners.Add(infoCenterTraceListener)
            Logger.AddTraceSource(TS, False)

            Dim stViewManagerClientBehavior = GetType(Common.VB.AttachedProperties.ViewStateManagerClientBehavior).FullName
            TS = TraceSourceHelper.CreateTraceSource(stViewManagerClientBehavior, "ViewStateManagerClientBehaviorSwitch", "Information", True)
            TS.Listeners.Add(infoCenterTraceListener)
            Logger.AddTraceSource(TS, False)
        End Sub

        ''' <summary>
        ''' An Async Sub event handler, so the Try block is the only thing that catches failures
        ''' here. The order is settings, then logging, then host and refresh-only checks, then the
        ''' main window. Each early exit calls Shutdown before any window exists.
        ''' </summary>
        Private Async Sub Evt_Application_StartupAsync(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup
            Try
                ' False means GetAppSettingsAsync has already shown its own error dialog, so the
                ' application just closes.
                Dim bOK = Await Me.GetAppSettingsAsync(e.Args)
                If Not bOK Then
                    Me.Shutdown()
                    Exit Sub
                End If
                ' Outlook detection is forced off when the settings disable Outlook.
                If Not AppSettings.BenutzeOutlook Then OutlookHelper.IsOutlookInstalled = False

                ' Logging is set up only after the settings are read, because the log path depends
                ' on VelvelorPfadServer. Anything logged inside GetAppSettingsAsync never reaches
                ' the svclog file.
                Me.InitLogging()

                Logger.WriteEntry("> Application_Startup", TraceEventType.Verbose)

                ' GetAppSettingsAsync already fails when UserNr matches no user, so this warning
                ' only fires when the matched user has an empty or null Name.
                If String.IsNullOrEmpty(AppSettings.WDUserDisplayName) Then
                    Logger.WriteEntry("Der Benutzer mit der Nr " & AppSettings.UserNr.ToString & " wurde in der Datenbank nicht gefunden.", TraceEventType.Warning)
                End If

                'Nur fortfahren, wenn Velvelor gestartet ist.
                If Process.GetProcessesByName(AppSettings.VelvelorClientName).Length = 0 AndAlso Process.GetProcessesByName("VB6").Length = 0 Then
                    MessageBox.Show("Bitte melden Sie sich zuerst an Velvelor an.", "Codex-Infocenter", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                    Logger.WriteEntry("Velvelor (" & AppSettings.VelvelorClientName & ") nicht geöffnet -> IxtaRex wird geschlossen.", TraceEventType.Information)
                    Me.Shutdown()
                    Exit Sub
                End If

                ' A first instance started with RefreshOnly exits after all the checks and never
                ' creates a window.
                If AppSettings.IsRefreshOnly Then
                    Logger.WriteEntry("AppSettings.IsRefreshOnly == True -> IxtaRex wird geschlossen.", TraceEventType.Information)
                    Me.Shutdown()
                    Exit Sub
                End If

                'IxtaRex Main Window erstellen
                Dim newCultureInfo = New System.Globalization.CultureInfo("de-DE")
                ' The main window is only created once every check above has passed.
                Me.MainWindow = New Windows.MainWindow()
                Me.MainWindow.Show()
            Catch ex As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
                CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Runs in the already running instance when the program is launched again. The new
        ''' arguments replace the shared AppSettings.
        ''' </summary>
        Private Async Sub Evt_Application_StartupNextInstance(sender As Object, e As StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            'Codex-Infocenter wird ein zweites Mal gestartet:
            '-> Aktualisiert die bereits laufende Instanz und bringt sie in den Vordergrund.
            Try
                Logger.WriteEntry("> Application_StartupNextInstance", TraceEventType.Verbose)
                ' If re-reading the settings fails, the running instance shuts down too, not only
                ' the new launch.
                Dim bOK = Await Me.GetAppSettingsAsync(e.Args)
                If Not bOK Then
                    Logger.WriteEntry("Application_StartupNextInstance: GetAppSettings() fehlgeschlagen -> IxtaRex wird geschlossen.", TraceEventType.Information)
                    Me.Shutdown()
                    Exit Sub
                End If

                ' This is Nothing while the first instance's startup is still awaiting the
                ' settings or has exited early. In that case the refresh is skipped.
                Dim wndMainWindow As Windows.MainWindow = Me.MainWindow
                If Not IsNothing(wndMainWindow) Then
                    wndMainWindow.DatenAktualisieren()
                    ' With RefreshOnly the data is reloaded without bringing the window to the
                    ' front. Without it the window is refreshed and also brought forward.
                    If AppSettings.IsRefreshOnly = False Then
                        WindowHelper.BringToFront(wndMainWindow)
                    End If
                End If
            Catch ex As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
                CdMsgBox.ShowErr(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Fills AppSettings from the command line, the registry, ini files and the database. It
        ''' returns False after showing a dialog at the first failing step. Any exception is logged
        ''' and shown, and also returns False. Settings written before a failure stay in
        ''' AppSettings.
        ''' </summary>
        Private Async Function GetAppSettingsAsync(parrCmdLineArgs As String()) As Task(Of Boolean)
            Try
                Dim UnterSchlüsselLit As String
                Dim UserNrLit As String
                Dim iUserNr As Integer
                Dim strError As String = ""
                Dim iFirmenNr As Integer
                ' Keys are compared without regard to case, so "userNr=5" matches "UserNr".
                Dim dct = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

                'Parameter einlesen
                For iPos = 0 To parrCmdLineArgs.Length - 1
                    Dim parameterString As String = parrCmdLineArgs(iPos)
                    ' Each argument is split at its first "=". For example "UserNr=12" gives key
                    ' "UserNr" and value "12", "LockingList=a=b" gives value "a=b", and a bare
                    ' "RefreshOnly" gives an empty value.
                    Dim iEqualSignPos As Integer = parameterString.IndexOf("=")
                    Dim key As String = If(iEqualSignPos < 0, parameterString, parameterString.Substring(0, iEqualSignPos))
                    Dim parameterValue As String = If(iEqualSignPos < 0, "", parameterString.Substring(iEqualSignPos + 1))
                    ' Add throws on a repeated key, including keys that differ only in case. The
                    ' outer Catch turns that into a failed start.
                    dct.Add(key, parameterValue)
                Next

                AppSettings.SystemTray = False
                ' Only the presence of SystemTray counts. Its value is ignored.
                If dct.TryGetValue("SystemTray", UnterSchlüsselLit) Then AppSettings.SystemTray = True
                'https://stackoverflow.com/questions/3221330/getting-the-path-of-the-executing-assembly
                AppSettings.InfoCenterStartPath = My.Application.Info.DirectoryPath

                '*** Pfade:
                AppSettings.VelvelorPfadServer = ""
                ' The command-line value wins. The registry entry, read from the 32-bit view of
                ' HKLM, is used only when the argument is missing or empty.
                If dct.TryGetValue("VelveLorPfadServer", UnterSchlüsselLit) Then AppSettings.VelvelorPfadServer = UnterSchlüsselLit
                If String.IsNullOrEmpty(AppSettings.VelvelorPfadServer) Then AppSettings.VelvelorPfadServer = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
                ' The server path is joined to the file name directly, so it needs a trailing
                ' separator for this check to find calsavex.ini.
                If Not IO.File.Exists(AppSettings.VelvelorPfadServer & "calsavex.ini") Then
                    MessageBox.Show("calsavex.ini nicht gefunden" & vbNewLine & "Dateipfad: " & AppSettings.VelvelorPfadServer & "calsavex.ini", "IxtaRex - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                AppSettings.VelvelorPfadClient = ""
                ' The client path falls back to a path built from the program's own start
                ' directory.
                If dct.TryGetValue("VelveLorPfadClient", UnterSchlüsselLit) Then AppSettings.VelvelorPfadClient = UnterSchlüsselLit
                If String.IsNullOrEmpty(AppSettings.VelvelorPfadClient) Then AppSettings.VelvelorPfadClient = AppSettings.InfoCenterStartPath & "..\"

                ' Only the presence of RefreshOnly counts. Startup and next-instance handling both
                ' read this flag.
                AppSettings.IsRefreshOnly = dct.TryGetValue("RefreshOnly", UnterSchlüsselLit)

                AppSettings.UserNr = 0
                If dct.TryGetValue("UserNr", UnterSchlüsselLit) Then
                    ' A missing, non-numeric, zero or negative value leaves UserNr at 0 and fails
                    ' the check below.
                    If Integer.TryParse(UnterSchlüsselLit, iUserNr) Then AppSettings.UserNr = iUserNr
                End If
                If AppSettings.UserNr <= 0 Then
                    MessageBox.Show("Parameter 'UserNr' fehlt." & vbNewLine &
                                    "Bitte stellen Sie sicher, dass Sie eine Velvelor-Version >= 14.1.2 verwenden.", "Codex-Infocenter", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
                iFirmenNr = 0
                If dct.TryGetValue("FirmenNr", UnterSchlüsselLit) Then
                    If Integer.TryParse(UnterSchlüsselLit, iFirmenNr) Then iFirmenNr = iFirmenNr
                End If
                ' FirmenNr must also be a positive integer. It is passed to the data access below.
                If iFirmenNr <= 0 Then
                    MessageBox.Show("Parameter 'FirmenNr' fehlt." & vbNewLine &
                                    "Bitte stellen Sie sicher, dass Sie eine Velvelor-Version >= 14.1.2 verwenden.", "Codex-Infocenter", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                'Bool-Wert auslesen
                AppSettings.DispPrjSBOnly = False
                Dim disPrjSBLit As String
                If dct.TryGetValue("DispPrjSBOnly", disPrjSBLit) Then
                    Dim bValue As Boolean
                    ' Boolean.TryParse accepts only "True" or "False", in any case. A value such
                    ' as "1" leaves the flag False.
                    If Boolean.TryParse(disPrjSBLit, bValue) Then AppSettings.DispPrjSBOnly = bValue
                End If

                'String-Wert auslesen
                AppSettings.LockingList = String.Empty
                Dim lockingListString As String
                If dct.TryGetValue("LockingList", lockingListString) Then
                    AppSettings.LockingList = lockingListString
                End If

                '----- Standarwerte der DataSource einstellen
                With AppSettings.DataAccess
                    ' An empty server name selects the JET file database at VelvelorDatenPath. Any
                    ' other value selects SQL with the given user and password.
                    .FirmenNr = iFirmenNr
                    .Server = AppSettings.SQLServerName 'If Empty, then local JET File
                    .User = AppSettings.SQLUserName
                    .Password = AppSettings.SQLPassword

                    'Dateipfad oder SQL-Server setzen.
                    If String.IsNullOrEmpty(.Server) Then
                        .DatabasePath = AppSettings.VelvelorDatenPath
                        .DBType = DataAccess.EnumDBType.JET
                    Else
                        .DBType = DataAccess.EnumDBType.SQL
                    End If
                End With

                '----- Benutzereinstellungen
                AppSettings.ComputerUserSettings = New Common.VB.Classes.UserDBSettings(AppSettings.DataAccess, "XVELVELORGlobal", System.Environment.MachineName & "\" & System.Environment.UserName)
                Dim VelvelorUserSettings = New Common.VB.Classes.UserDBSettings(AppSettings.DataAccess, "XVELVELORGlobal", AppSettings.UserNr.ToString)

                AppSettings.Einstellungen = New InfoCenterEinstellungen(AppSettings.ComputerUserSettings, VelvelorUserSettings)

                '-------------- DruckEinstellungen --------------
                AppSettings.DruckDataContext = New Druck With {.DruckEinstellungen = New DruckEinstellungen(AppSettings.ComputerUserSettings)}

                '----- WebServer
                AppSettings.ConnectionStringWebServer = "Data Source=sqlserver.example;Initial Catalog=SelreVex;Persist Security Info=True;User ID=sa;Password=<DB_PASSWORD>"
                AppSettings.ConnectionStringWebServerInfothek = "Data Source=sqlserver.example;Initial Catalog=CodexInfothek;Persist Security Info=True;User ID=sa;Password=<DB_PASSWORD>"

                'CdFtp-Einstellungen
                AppSettings.FTPServer = "ftp.example"
                AppSettings.FTPServerDirectory = "/Newsletter"
                AppSettings.FTPServerPassword = "<FTP_PASSWORD>"
                AppSettings.FTPServerUser = "<FTP_USER>"

                ' The DataSource methods below report problems through their ByRef error string. A
                ' non-empty string is treated as failure.
                Dim infoDataSource = New DataSource()

                'Velvelor-Benutzer holen ('Velvelor-Benutzer' wird später benutzt)
                Dim wdBenutzerErrMsg As String = ""
                Dim wdBenutzer = infoDataSource.VelvelorBenutzerLaden(wdBenutzerErrMsg)
                If Not String.IsNullOrEmpty(wdBenutzerErrMsg) Then
                    Dim ueberschrift = "Fehler beim Laden der Velvelor-Benutzer"
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & wdBenutzerErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                ' The user list is sorted by Name before the optional supervisor entry is added,
                ' so that entry comes last.
                AppSettings.WDUsers = wdBenutzer.OrderBy(Function(b) b.Name).ToList()

                ' For UserNr 999 a supervisor entry is added to the list, so the lookup below can
                ' match it.
                If AppSettings.UserNr = 999 Then
                    AppSettings.WDUsers.Add(VelvelorPasswd.CreateSupervisor)
                End If

                'Ermittlung Name angemeldeter Benutzer:
                Dim velvelorUser = AppSettings.WDUsers.FirstOrDefault(Function(u) u.Nummer = AppSettings.UserNr)
                ' No user with the given Nummer ends startup with an error.
                If IsNothing(velvelorUser) Then
                    MessageBox.Show("Der Velvelor-Benutzer mit der Nr. " & AppSettings.UserNr.ToString & " wurde nicht in der Datenbank gefunden.", "IxtaRex - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                UserNrLit = velvelorUser.Name
                AppSettings.WDUserDisplayName = UserNrLit

                If Not IsNothing(UserNrLit) Then
                    UserNrLit = UserNrLit.Trim
                    Dim iPos As Integer = UserNrLit.LastIndexOf(" ") 'zwischen Vor- und Nachname
                    ' The name is turned into "Surname, first names" at its last space. For
                    ' example "A B C" becomes "C, A B". A name without a space stays unchanged.
                    If iPos >= 0 Then UserNrLit = UserNrLit.Substring(iPos + 1) & ", " & UserNrLit.Substring(0, iPos)
                End If
                AppSettings.WDUserName = UserNrLit

                '--------- FirmenAdresse -----------
                AppSettings.FirmenAdresse = If(infoDataSource.FirmenAdresseLaden(strError), New Entities.FirmenAdresse)

                '---------- Velvelor-Version überprüfen ----------------------------
                Dim strVelvelorVersionIni = AppSettings.VelvelorPfadServer & "Setups\Restore\Version.ini"
                ' The client executable's name comes from the EXEName entry in the [Velvelor]
                ' section of Version.ini. An empty result, such as an unreadable file, fails
                ' startup.
                Dim strVelvelorClientName = IniFileHelper.ReadFromIni("Velvelor", "EXEName", "", strVelvelorVersionIni)
                If String.IsNullOrEmpty(strVelvelorClientName) Then
                    MessageBox.Show("Die Velvelor-Version konnte nicht ermittelt werden." & vbNewLine &
                                    "Bitte stellen Sie sicher, dass Sie Leserechte auf folgender Datei haben:" & vbNewLine & vbNewLine &
                                    strVelvelorVersionIni, "IxtaRex - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                ' "client.exe" becomes "client". This name is used for the process check at
                ' startup and for the existence check below.
                AppSettings.VelvelorClientName = IO.Path.GetFileNameWithoutExtension(strVelvelorClientName)
                If Not IO.File.Exists(AppSettings.VelvelorPfadClient & AppSettings.VelvelorClientName & ".exe") Then
                    MessageBox.Show("Datei " & AppSettings.VelvelorClientName & ".exe nicht gefunden" & vbNewLine &
                                    "Dateipfad: " & AppSettings.VelvelorPfadClient & AppSettings.VelvelorClientName & ".exe", "IxtaRex - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                '--------- KundeNrSelreVex -----------
                AppSettings.KundeNrSelreVex = infoDataSource.GetCodexKundenNr(strError)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim ueberschrift = "Fehler beim Laden der Codex-Kunden-Nr."
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
                '--------- KundeGUIDSelreVex -----------
                AppSettings.KundeGUIDSelreVex = infoDataSource.GetCodexKundenGUID(strError)

                If Not String.IsNullOrEmpty(strError) Then
                    Dim ueberschrift = "Fehler beim Laden der Codex-Kunden-GUID."
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                '----------- Einstellungen WEB 
                Dim repPrerequisites = New XPASGlobalEinstellungenRepository(AppSettings.DataAccess)
                Dim globalEinstellungen = repPrerequisites.Get(0, strError)
                If Not String.IsNullOrEmpty(strError) Then
                    Dim ueberschrift = "Die PhotoAppSynchro-Einstellungen konnten nicht geladen werden."
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
                ' When there is no stored record, default settings are used, so RegKeyCode comes
                ' from a new XPASGlobalEinstellungen.
                If IsNothing(globalEinstellungen) Then globalEinstellungen = New XPASGlobalEinstellungen
                AppSettings.RegKeyCode = globalEinstellungen.RegKeyCode

                '----------- Lizenzierung
                Dim lizenzierungsPfad = PathHelper.GetProgramDataDirectory() & "\Codex\Client\WinLizenzierung"
                Dim dataPath As String = AppSettings.VelvelorPfadServer & "Daten"

                Dim lizenz As LIC_Check_Interfaces.ILizenzierung = Lizenzierung.LizenzierungLaden(lizenzierungsPfad, dataPath, AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, strError)
                ' Loading fails if the module reports an error or returns no object.
                If Not String.IsNullOrEmpty(strError) Or IsNothing(lizenz) Then
                    Dim ueberschrift = "Fehler beim Laden des Lizenz-Moduls"
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & strError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If

                'Lizenzierung lesen:
                lizenz.LizenzenEinlesen()
                If Not String.IsNullOrEmpty(lizenz.LastError) Then
                    Dim ueberschrift = "Fehler beim Einlesen der Lizenz-Informationen"
                    CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & lizenz.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return False
                End If
                AppSettings.Lizenzierung = lizenz

                '------- Schnittstelle zu WinArchivDMS erstellen und initialisieren
                If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then
                    Dim dokuMan = Dokumentenmanagement.API.DokumentenmanagementFactory.Create()
                    dokuMan.Init(AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, AppSettings.WDUserDisplayName, AppSettings.UserNr, "IxtaRex")
                    If Not String.IsNullOrEmpty(dokuMan.LastError) Then
                        Dim ueberschrift = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                        CdMsgBox.ShowMsg(ueberschrift, "Fehlermeldung", ueberschrift & vbNewLine & vbNewLine & dokuMan.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If
                    AppSettings.DokuMan = dokuMan
                End If

                '--------------- Wetterdienst
                AppSettings.WeatherService = New WeatherForecast.WeatherForecastService(New WeatherForecast.OpenWeatherForecastProvider(AppSettings.FirmenAdresse.NKZ, 5, Calvario.OpenWeatherMap.Contract.Consts.WeatherIconStyle.Colored))

                '--------------- AppLicenseChecker
                Dim connectionSettings = New Calvario.Configuration.DbConnectionSettings() With {
                    .DbProvider = Calvario.Configuration.DbProvider.MSSQL,
                    .Server = AppSettings.DataAccess.Server,
                    .UserId = AppSettings.DataAccess.User,
                    .Password = AppSettings.DataAccess.Password
                }

                ' Both settings objects use the same connection with the AllUsers scope. They
                ' differ only in which settings store they address.
                Dim saveSettingsUserDbSettings = New Calvario.Configuration.UserDbSettings(connectionSettings, 0, SettingsDb.VelvelorUserSettings, UserScope.AllUsers)
                Dim savePasswordUserDbSettings = New Calvario.Configuration.UserDbSettings(connectionSettings, 0, SettingsDb.SavePassword, UserScope.AllUsers)

                AppSettings.AppLicenseChecker = New AppLicenseChecker(New INetConChecker(), saveSettingsUserDbSettings, savePasswordUserDbSettings, AppSettings.KundeGUIDSelreVex, AppSettings.KundeNrSelreVex)

                'SelreVex-Lizenzierung
                Dim taskAppLicenseCheckResult As AppLicenseCheckResult = Await AppSettings.AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.SilentCheck, New List(Of String) From {"F"}) '"F" = CodexInfothek
                Dim resAppLicenseCheckResult = taskAppLicenseCheckResult

                ' A failed check is only logged as a warning, and the method still returns True.
                If Not resAppLicenseCheckResult.Success Then
                    Logger.WriteEntry("Fehler bei der CodexAppPro-Lizenz-Erkennung:" & vbCrLf & resAppLicenseCheckResult.Message, TraceEventType.Warning)
                End If

                ' The Licensed flag from the check result decides whether the licensed feature is
                ' available.
                AppSettings.CodexAppProPhotoAppLizenziert = resAppLicenseCheckResult.Licensed

            Catch ex As Exception
                Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Critical)
                CdMsgBox.ShowErr(ex)
                ' Every exception, including a duplicate command-line key, ends here as a failed
                ' start after it has been logged and shown.
                Return False
            End Try
            ' True is reached only after every step above has succeeded. The license check is the
            ' one exception, since its failure is only logged.
            Return True
        End Function

    End Class
End Namespace
