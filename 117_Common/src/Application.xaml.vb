' Starts the desktop document-management client, validates its startup arguments and connects its
' shared services before any window appears. The Startup handler runs these steps in order:
' GetAppSettings fills the AppSettings singleton from the command line, the registry, INI files
' and the database; LizenzPrüfung loads the licences; DokumentenmanagementInitialisieren copies
' those values into the static CodexSSt configuration; and temp folders are cleared. Unless a
' search mode was requested, search masks, OutlookHelper and print lists are prepared, the latter
' two in the background. An optional start action then runs, and either the process ends with its
' result or the main window opens. When the window closes, any chosen documents are written to a
' result file and their count becomes the exit code.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports Classes

Class Application

    ''' <summary>
    ''' Captured on the UI thread at the start of Startup through the auto-property's backing field
    ''' _UISyncContext, so code on other threads can post work back to the UI. It stays Nothing
    ''' until Startup has run.
    ''' </summary>
    Public Shared ReadOnly Property UISyncContext As SynchronizationContext

    ''' <summary>
    ''' Runs before the Startup event, so the component licence is registered before any window or
    ''' control is created.
    ''' </summary>
    Public Sub New()
        Syncfusion.Licensing.SyncfusionLicenseProvider.RegisterLicense("YOUR-SYNCFUSION-LICENSE-KEY")
    End Sub

    ''' <summary>
    ''' Builds a new AssemblyInfo for the executing assembly on each read; nothing is cached.
    ''' </summary>
    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden>
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

    ''' <summary>
    ''' Last-chance handler for exceptions on the UI thread. It writes the formatted error to the
    ''' log as Critical. Handled stays False, so WPF's default handling still applies and the
    ''' application is torn down after logging.
    ''' </summary>
    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' Unbehandelte Exception in UI-Thread
        Common.VB.Classes.Logging.Logger.WriteEntry(Common.VB.Classes.ErrorHelper.GetErrMsg(e.Exception, False), TraceEventType.Critical, "")
        e.Handled = False
    End Sub

    ''' <summary>
    ''' The order of steps matters: each later step reads AppSettings values set by an earlier one.
    ''' Any exception along the way is caught at the end, shown to the user, and ends the process
    ''' with exit code -1.
    ''' </summary>
    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Dim exitCode As Integer = 0
        Try
            ' Must run on the UI thread, which Startup guarantees, so the captured context is the
            ' dispatcher's.
            _UISyncContext = SynchronizationContext.Current

            'AppSettings auslesen
            If Not GetAppSettings(e.Args) Then
                Shutdown()
                Exit Sub
            End If

            'Lizenz-Prüfung
            If Not LizenzPrüfung() Then
                Shutdown()
                Exit Sub
            End If

            ' Needs AppSettings.Instance.Lizenzierung, which LizenzPrüfung has just set.
            Calvario.AppLicenseCheck.CodexClientInstallCheck.PerformCheck(Calvario.AppLicenseCheck.EnumAppType.WinArchivDMS, AppSettings.Instance.Lizenzierung)

            ' Must follow GetAppSettings and LizenzPrüfung, because it copies server paths,
            ' credentials, the user and the licence checker from AppSettings into CodexSSt.
            DokumentenmanagementInitialisieren()
            ' Runs after GetAppSettings, which fills AppSettings.TempPath, one of the two folders
            ' deleted here.
            TempVerzeichnisseLöschen()

            ' Both flags are False only in normal mode. In either search mode the background
            ' preparation is skipped. The two Async Sub calls return at their first Await, so
            ' startup does not wait for them.
            If Not AppSettings.Instance.DokumentenSuche And Not AppSettings.Instance.VorlagenSuche Then
                'SuchMasken im Hintergrund initialisieren
                SuchMaskenInitialisieren()
                'Outlook im Hintergrund starten
                OutlookStartenAsync()
                'Druck/Mail-Listen im Hintergrund einlesen
                DruckListenEinlesenAsync()
            End If

            ' Runs before the main window exists. With no start action this returns 0 and the
            ' window is opened as usual.
            exitCode = StartAktionAusfuehren()

            ' For MailAutoImport and MailOrdnerAuswahl the process ends here, and the start
            ' action's result becomes the exit code. For example, three imported mails give exit
            ' code 3.
            If NachStartAktionSchliessen() Then
                Shutdown(exitCode)
                Exit Sub
            End If

            'Hauptfenster anzeigen
            Dim viewmodel = New ViewModels.MainWindowViewModel(AppSettings.Instance.Einstellungen)
            ' An empty or missing FensterTitel argument falls back to the fixed default title.
            viewmodel.FensterTitel = If(String.IsNullOrEmpty(AppSettings.Instance.FensterTitel), "WinArchivDMS", AppSettings.Instance.FensterTitel)
            viewmodel.UebernahmeButtonsAnzeigen = AppSettings.Instance.DokumentenSuche Or AppSettings.Instance.VorlagenSuche
            viewmodel.ZwischenablageErlaubt = AppSettings.Instance.ZwischenablageErlaubt
            viewmodel.DateiformatFilter = AppSettings.Instance.DateiformatFilter

            ' Asks the loaded licences whether the ERechPaket module is active; LizenzPrüfung must
            ' have set Lizenzierung first.
            viewmodel.ERechPaketLizenziert = AppSettings.Instance.Lizenzierung.IstModulAktiviert(Common.VB.Classes.EnumModul.ERechPaket)

            Dim view = New MainWindow() With {
                .DataContext = viewmodel
            }

            ' ShowDialog always runs and blocks until the window closes. A result file is written
            ' only when the dialog returned True and the caller passed SuchergebnisDateipfad.
            If view.ShowDialog() = True And Not String.IsNullOrEmpty(AppSettings.Instance.SuchergebnisDateipfad) Then
                ' Each chosen document becomes "DokumentGUID,VerzeichnisGUID". For example, two
                ' documents are written as "g1,d1;g2,d2".
                Dim übernommeneDokumenteGuid = (From d As Dokumentenmanagement.Utils.CodexSSt.Dokument In viewmodel.ÜbernommeneDokumente
                                                Select $"{d.DokumentGUID},{d.VerzeichnisGUID}").ToList()
                Dim guids = String.Join(";", übernommeneDokumenteGuid)

                ' GetDirectoryName returns an empty string for a bare file name. Folder creation
                ' is then skipped, and the file goes to the current directory.
                Dim exPath = System.IO.Path.GetDirectoryName(AppSettings.Instance.SuchergebnisDateipfad)
                If Not String.IsNullOrEmpty(exPath) AndAlso Not IO.Directory.Exists(exPath) Then
                    IO.Directory.CreateDirectory(exPath)
                End If
                ' Overwrites any existing file. With no chosen documents the file is written empty
                ' and the exit code is 0.
                IO.File.WriteAllText(AppSettings.Instance.SuchergebnisDateipfad, guids)
                ' The calling program can read the number of chosen documents from the exit code
                ' without parsing the file.
                exitCode = viewmodel.ÜbernommeneDokumente.Count
            Else
                exitCode = 0
            End If
            Shutdown(exitCode)
        Catch ex As Exception
            ' Catches failures from every step above, including a duplicate command-line key, and
            ' reports them with exit code -1.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Shutdown(-1)
        End Try
    End Sub

    ''' <summary>
    ''' Publishes the settings gathered by GetAppSettings to the static CodexSSt configuration used
    ''' by the document-management library. It also adjusts permissions and visibility when the
    ''' program is started as a search dialog.
    ''' </summary>
    Private Sub DokumentenmanagementInitialisieren()

        'Logger initialisieren
        If Not TypeOf Dokumentenmanagement.Logging.DmsLogger.Instance Is Dokumentenmanagement.Logging.TraceSourceLogger Then
            Dokumentenmanagement.Logging.DmsLogger.Instance = New Dokumentenmanagement.Logging.TraceSourceLogger()
        End If

        'MsgBox anbinden
        Dokumentenmanagement.Utils.Message.Instance = New Classes.CdMsgBoxService()

        'ConnectionString
        Dim connectionStringBuilder = New System.Data.SqlClient.SqlConnectionStringBuilder With {
            .DataSource = AppSettings.Instance.DataAccess.Server,
            .UserID = AppSettings.Instance.DataAccess.User,
            .Password = AppSettings.Instance.DataAccess.Password,
            .InitialCatalog = "Dokumentenmanagement",
            .IntegratedSecurity = False,
            .MultipleActiveResultSets = True
        }
        ' Wraps the SQL connection string in Entity Framework's format. Embedded double quotes are
        ' doubled so the inner string survives quoting. For example, a password with a"b inside
        ' ends up as a""b.
        Dokumentenmanagement.Utils.CodexSSt.ConnectionString = $"metadata=res://*/DB.Model.csdl|res://*/DB.Model.ssdl|res://*/DB.Model.msl;provider=System.Data.SqlClient;provider connection string=""{connectionStringBuilder.ConnectionString.Replace("""", """""")};App=EntityFramework"""

        'allgemeine Einstellungen
        Dokumentenmanagement.Utils.CodexSSt.FirmenNr = AppSettings.Instance.FirmenNr
        ' Benutzer cannot be Nothing here, because GetAppSettings returns False when no user
        ' record was found.
        Dokumentenmanagement.Utils.CodexSSt.AngemeldeterUser = AppSettings.Instance.Benutzer.Name
        Dokumentenmanagement.Utils.CodexSSt.VelvelorServerPfad = AppSettings.Instance.VelvelorServerPath
        ' With VelvelorDokuPath "D:\Doku", documents go to "D:\Doku\WinArchivDMS". The path was
        ' stripped of a trailing backslash earlier.
        Dokumentenmanagement.Utils.CodexSSt.ZielverzeichnisDokumente = AppSettings.Instance.VelvelorDokuPath & "\WinArchivDMS"
        ' Built from the same trimmed VelvelorDokuPath; "D:\Doku" gives
        ' "D:\Doku\Vorlagen\DruckDokumente\Projekt".
        Dokumentenmanagement.Utils.CodexSSt.VorlagenVerzeichnis = AppSettings.Instance.VelvelorDokuPath & "\Vorlagen\DruckDokumente\Projekt"
        Dokumentenmanagement.Utils.CodexSSt.CodexKundenNr = AppSettings.Instance.CalvarioKundenNr
        Dokumentenmanagement.Utils.CodexSSt.DokuAppWebServiceBaseUrl = AppSettings.Instance.DokuAppWebServiceBaseUrl
        Dokumentenmanagement.Utils.CodexSSt.OnlineUnterschriftWebServiceBaseUrl = AppSettings.Instance.OnlineUnterschriftWebServiceBaseUrl

        Dokumentenmanagement.Utils.CodexSSt.AppName = "WinArchivDMS"
        ' The editor path sits under the ProgramData client folder set in GetAppSettings, not
        ' under the server path.
        Dokumentenmanagement.Utils.CodexSSt.CodexPdfEditorDateipfad = AppSettings.Instance.VelvelorClientPath & "\Tools\CodexPdfEditor\CodexPdfEditor.exe"
        Dokumentenmanagement.Utils.CodexSSt.VelvelorBenutzerNr = AppSettings.Instance.BenutzerNr
        ' The licence checker was built at the end of GetAppSettings from the customer record's
        ' GUID and customer number.
        Dokumentenmanagement.Utils.CodexSSt.AppLicenseChecker = AppSettings.Instance.AppLicenseChecker

        Dokumentenmanagement.Utils.CodexSSt.BetaUnterschriftenServer = AppSettings.Instance.BetaUnterschriftenServer
        Dokumentenmanagement.Utils.CodexSSt.BetaThumbUpload = AppSettings.Instance.BetaThumbUpload
        Dokumentenmanagement.Utils.CodexSSt.BetaBildEditor = AppSettings.Instance.BetaBildEditor

        'Aufruf durch Dokumente-Suche von WinArchiv bzw. Vorlagen-Suche von WinOffice
        If AppSettings.Instance.DokumentenSuche Or AppSettings.Instance.VorlagenSuche Then
            ' In search mode the header and the address and order searches are hidden. Documents
            ' and address are shown only for DokumentenSuche; VorlagenSuche hides them.
            Dokumentenmanagement.Utils.CodexSSt.HideKopfzeile = True
            Dokumentenmanagement.Utils.CodexSSt.HideDokumente = Not AppSettings.Instance.DokumentenSuche
            Dokumentenmanagement.Utils.CodexSSt.HideAdresse = Not AppSettings.Instance.DokumentenSuche
            ' Not binds tighter than Or, so orders are hidden unless this is a DokumentenSuche
            ' with an AuftragNr. For example, DokumentenSuche with AuftragNr "" hides them, and
            ' DokumentenSuche with "4711" shows them.
            Dokumentenmanagement.Utils.CodexSSt.HideAuftraege = Not AppSettings.Instance.DokumentenSuche Or String.IsNullOrEmpty(AppSettings.Instance.AuftragNr)
            Dokumentenmanagement.Utils.CodexSSt.HideAdressSuche = True
            Dokumentenmanagement.Utils.CodexSSt.HideAuftragsSuche = True
            Dokumentenmanagement.Utils.CodexSSt.HideAlleAuftraegeElement = True
            Dokumentenmanagement.Utils.CodexSSt.DisableAuftragSelektierung = True
            ' If the caller passed a file format filter, the user may not change it in the dialog.
            Dokumentenmanagement.Utils.CodexSSt.DisableDateiformatFilterBearbeitung = Not String.IsNullOrEmpty(AppSettings.Instance.DateiformatFilter)
            ' These changes apply only to the in-memory settings object and are not written back
            ' to the database here.
            AppSettings.Instance.Einstellungen.VorlagenAnzeigen = AppSettings.Instance.VorlagenSuche
            AppSettings.Instance.Einstellungen.OrdnerBearbeitungErlauben = False
            AppSettings.Instance.Einstellungen.KategorieBearbeitungAnzeigen = False
            AppSettings.Instance.Einstellungen.GeraeteAnzeigen = False
            AppSettings.Instance.MailAutoImportDeaktiviert = True
            ' The edit permission comes from one of two user rights, chosen by whether the call
            ' carries a MitarbeiterNr or only an AdresseNr.
            If Not String.IsNullOrEmpty(AppSettings.Instance.MitarbeiterNr) Then
                Dokumentenmanagement.Utils.CodexSSt.DisableDokumentBearbeitung = Not AppSettings.Instance.Benutzer.AufrufWinArchivDMSMitarbeiter
            Else
                Dokumentenmanagement.Utils.CodexSSt.DisableDokumentBearbeitung = Not AppSettings.Instance.Benutzer.AufrufWinArchivDMS
            End If
        End If

        ' User-scoped settings store for this program's settings database, keyed by company number
        ' and BenutzerNr.
        Dokumentenmanagement.Utils.CodexSSt.CodexConfigSettings = New Calvario.Configuration.UserDbSettings(New Calvario.Configuration.DbConnectionSettings With {
                      .DbNo = AppSettings.Instance.DataAccess.FirmenNr,
                      .DbProvider = Calvario.Configuration.DbProvider.SqlServer,
                      .Server = AppSettings.Instance.DataAccess.Server,
                      .UserId = AppSettings.Instance.DataAccess.User,
                      .Password = AppSettings.Instance.DataAccess.Password},
                      AppSettings.Instance.BenutzerNr,
                      Calvario.Configuration.Contract.SettingsDb.WinArchivDms,
                      Calvario.Configuration.Contract.UserScope.AppSpecific)

        'allgemeine Einstellungen aus User-Settings oder Db-Einstellungen übernehmen
        CodexSStUserSettings.ApplyUserSettings(AppSettings.Instance.Einstellungen)
        CodexSStCallbacks.AttachCallbacks()

    End Sub

    ''' <summary>
    ''' Returns False after showing a message whenever a required argument, path, user or customer
    ''' record is missing, and Startup then shuts down. Arguments have the form Key=Value, and keys
    ''' are matched case-insensitively. The values read here are the ones the later startup steps
    ''' depend on.
    ''' </summary>
    Private Function GetAppSettings(parrCmdLineArgs() As String) As Boolean

        Dim strTemp As String = ""
        Dim intTemp As Integer = 0

        Dim ptDictionary As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

        For intI As Integer = 0 To parrCmdLineArgs.Length - 1
            Dim ptKeyValue As String = parrCmdLineArgs(intI)
            ' The split is at the first "=", so "FensterTitel=A=B" gives key FensterTitel and
            ' value "A=B", and a bare "Flag" gives an empty value.
            Dim ptIndexOfEqualSign As Integer = ptKeyValue.IndexOf("=")
            Dim ptKey As String = If(ptIndexOfEqualSign < 0, ptKeyValue, ptKeyValue.Substring(0, ptIndexOfEqualSign))
            Dim ptValue As String = If(ptIndexOfEqualSign < 0, "", ptKeyValue.Substring(ptIndexOfEqualSign + 1))
            ' Add throws on a repeated key, also when only the case differs. Startup's Catch then
            ' shows the error and exits with -1.
            ptDictionary.Add(ptKey, ptValue)
        Next

        With AppSettings.Instance

            'StartAktion
            .StartAktion = AppSettings.Aktionen.KeineAktion
            If ptDictionary.TryGetValue("StartAktion", strTemp) Then
                ' Only an enum member name matches, ignoring case; a numeric string such as "1"
                ' does not. With no match ptName is Nothing, TryParse fails, and TryParse writes
                ' the enum's zero value into StartAktion.
                Dim ptName As String = System.Enum.GetNames(GetType(AppSettings.Aktionen)).FirstOrDefault(Function(enuName As String) String.Equals(enuName, strTemp, StringComparison.OrdinalIgnoreCase))
                System.Enum.TryParse(ptName, .StartAktion)
            End If

            'FirmenNr
            .FirmenNr = 0
            If ptDictionary.TryGetValue("FirmenNr", strTemp) Then
                ' A non-numeric value leaves FirmenNr at 0, so it is treated the same as a missing
                ' argument at the check below.
                If Integer.TryParse(strTemp, intTemp) Then
                    .FirmenNr = intTemp
                End If
            End If
            If .FirmenNr = 0 Then
                MessageBox.Show("Parameter 'FirmenNr' fehlt.", "WinArchivDMS - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If

            'AuftragNr
            .AuftragNr = ""
            If ptDictionary.TryGetValue("AuftragNr", strTemp) Then
                .AuftragNr = strTemp
            End If

            'BenutzerNr
            .BenutzerNr = 0
            If ptDictionary.TryGetValue("BenutzerNr", strTemp) Then
                If Integer.TryParse(strTemp, intTemp) Then
                    .BenutzerNr = intTemp
                End If
            End If

            'AdresseNr
            .AdresseNr = ""
            If ptDictionary.TryGetValue("AdresseNr", strTemp) Then
                .AdresseNr = strTemp
            End If

            'MitarbeiterNr
            .MitarbeiterNr = ""
            If ptDictionary.TryGetValue("MitarbeiterNr", strTemp) Then
                .MitarbeiterNr = strTemp
            End If

            'Aufruf durch Dokumentensuche von WinArchiv
            .DokumentenSuche = False
            If ptDictionary.TryGetValue("DokumentenSuche", strTemp) Then
                ' Only the exact text "1" turns the flag on; "true" or "yes" leave it False. The
                ' same rule applies to the next two flags.
                .DokumentenSuche = String.Equals(strTemp, "1")
            End If

            'Aufruf durch Vorlagensuche von WinOffice
            .VorlagenSuche = False
            If ptDictionary.TryGetValue("VorlagenSuche", strTemp) Then
                .VorlagenSuche = String.Equals(strTemp, "1")
            End If

            .ZwischenablageErlaubt = False
            If ptDictionary.TryGetValue("ZwischenablageErlaubt", strTemp) Then
                .ZwischenablageErlaubt = String.Equals(strTemp, "1")
            End If

            .SuchergebnisDateipfad = ""
            If ptDictionary.TryGetValue("SuchergebnisDateipfad", strTemp) Then
                .SuchergebnisDateipfad = strTemp
            End If

            .FensterTitel = ""
            If ptDictionary.TryGetValue("FensterTitel", strTemp) Then
                .FensterTitel = strTemp
            End If

            .DateiformatFilter = ""
            If ptDictionary.TryGetValue("DateiformatFilter", strTemp) Then
                .DateiformatFilter = strTemp
            End If

            ' Set to Nothing rather than "", so an absent KategorieNr can be told apart from an
            ' empty one.
            .KategorieNr = Nothing
            If ptDictionary.TryGetValue("KategorieNr", strTemp) Then
                .KategorieNr = strTemp
            End If

            ' Required arguments depend on the start action. Normal start needs a BenutzerNr and
            ' either AdresseNr or MitarbeiterNr. MailAutoImport needs AdresseNr and AuftragNr. Any
            ' other action has no extra checks here.
            Select Case .StartAktion
                Case AppSettings.Aktionen.KeineAktion
                    'BenutzerNr
                    If .BenutzerNr = 0 Then
                        MessageBox.Show("Parameter 'BenutzerNr' fehlt.", "WinArchivDMS - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If

                    'AdresseNr oder MitarbeiterNr
                    If String.IsNullOrEmpty(.AdresseNr) And String.IsNullOrEmpty(.MitarbeiterNr) Then
                        MessageBox.Show("Parameter 'AdresseNr' fehlt und Parameter 'MitarbeiterNr' fehlt.", "WinArchivDMS - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If
                Case AppSettings.Aktionen.MailAutoImport
                    'AdresseNr
                    If String.IsNullOrEmpty(.AdresseNr) Then
                        MessageBox.Show("Parameter 'AdresseNr' fehlt.", "WinArchivDMS - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If

                    'AuftragNr
                    If String.IsNullOrEmpty(.AuftragNr) Then
                        MessageBox.Show("Parameter 'AuftragNr' fehlt.", "WinArchivDMS - Parameter-Prüfung", MessageBoxButton.OK, MessageBoxImage.Error)
                        Return False
                    End If
            End Select

            'VelveLor-Pfad
            strTemp = Common.VB.Classes.RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", False)
            If String.IsNullOrEmpty(strTemp) Then
                MessageBox.Show("Velvelor-Pfad nicht gefunden.", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If
            ' Trimming avoids double backslashes in the paths built below: "C:\Velvelor\" becomes
            ' "C:\Velvelor".
            .VelvelorServerPath = strTemp.TrimEnd("\"c)
            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLDokuPath", "", .VelvelorServerPath & "\calsavex.ini")
            ' An empty SQLDokuPath entry falls back to the Dokumente folder under the server path.
            .VelvelorDokuPath = If(Not String.IsNullOrEmpty(strTemp), strTemp.TrimEnd("\"c), .VelvelorServerPath & "\Dokumente")
            ' The company number is padded to three digits, so FirmenNr 7 gives
            ' "\Daten\Konfig007.ini".
            .VelvelorKonfigFilePath = .VelvelorServerPath & "\Daten\Konfig" & .FirmenNr.ToString("000") & ".ini"
            .VelvelorClientPath = Common.VB.Classes.PathHelper.GetProgramDataDirectory & "\Codex\Client\Velvelor"
            .TempPath = Common.VB.Classes.PathHelper.GetTempPath

            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "TelerikTheme", "Vista", .VelvelorServerPath & "\calsavex.ini")
            .TelerikTheme = strTemp

            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("WinArchiv", "MailUeberwachungBenutzerSpez", "", .VelvelorKonfigFilePath)
            ' Only the exact INI value "-1" counts as True.
            .MailUeberwachungBenutzerSpez = (strTemp = "-1")

            'BenutzeOutlook an/aus
            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Sonstiges", "BenutzeOutlook", "", .VelvelorServerPath & "\calsavex.ini")
            ' The meaning is reversed here: only an explicit "0" turns this off, and a missing
            ' entry means True.
            .BenutzeOutlook = Not String.Equals(strTemp, "0")

            'MailAutoImportDeaktiviert
            strTemp = Common.VB.Classes.AppConfigHelper.GetAppSetting("MailAutoImportDeaktiviert", "")
            ' Compared after UCase, so "true" and "True" also disable the automatic mail import.
            .MailAutoImportDeaktiviert = UCase(strTemp) = "TRUE"

            'BetaUnterschriftenServer
            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "UnterschriftenServer", "", .VelvelorServerPath & "\calsavex.ini")
            .BetaUnterschriftenServer = String.Equals(strTemp, "1")

            'BetaThumbUpload
            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "Thumb", "", .VelvelorServerPath & "\calsavex.ini")
            .BetaThumbUpload = String.Equals(strTemp, "1")

            'BetaBildEditor
            strTemp = Common.VB.Classes.IniFileHelper.ReadFromIni("Beta", "BildEditor", "", .VelvelorServerPath & "\calsavex.ini")
            .BetaBildEditor = String.Equals(strTemp, "1")

            'DataAccess
            '----------
            Dim strSQLServer As String = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLServer", "", .VelvelorServerPath & "\calsavex.ini")
            Dim strSQLUser As String = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLUser", "", .VelvelorServerPath & "\calsavex.ini")
            Dim strSQLPasswort As String = Common.VB.Classes.IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", .VelvelorServerPath & "\calsavex.ini")
            .DataAccess = New Common.VB.Classes.DataAccess With {
                .DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL,
                .Server = strSQLServer,
                .User = strSQLUser,
                .Password = strSQLPasswort,
                .FirmenNr = AppSettings.Instance.FirmenNr
            }

            'OutlookHelper
            Dim ptLogger = New Common.VB.Classes.Logging.NetCoreLoggerAdapter(Microsoft.Extensions.Logging.LogLevel.Information)
            .OutlookHelper = New Common.VB.Classes.OutlookHelper(ptLogger)

            Dim ptPasswdRepository = New Common.VB.Data.Repositories.VelvelorPasswdRepository(.DataAccess)

            'Benutzer
            '--------
            Dim winPasswd As Common.VB.Data.Entities.VelvelorPasswd = Nothing
            Dim errMsg As String = ""
            ' User number 999 gets a built-in supervisor record without a database lookup, so
            ' errMsg stays empty for it.
            If .BenutzerNr = 999 Then
                'Spezialfall Supervisor
                winPasswd = Common.VB.Data.Entities.VelvelorPasswd.CreateSupervisor
            Else
                winPasswd = ptPasswdRepository.GetByNummer(.BenutzerNr, errMsg)
            End If
            ' The database error is checked before the Nothing check, so a failed query shows its
            ' details instead of "user not found".
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim strMain = "Fehler beim Laden des Benutzers aus der Datenbank"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strMain, "Fehlermeldung", strMain & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If
            If IsNothing(winPasswd) Then
                MessageBox.Show("Fehler beim Laden des Benutzers aus der Datenbank:" & vbCrLf & "Benutzer mit der Nr " & .BenutzerNr.ToString() & " nicht in der Datenbank gefunden.", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If
            .Benutzer = winPasswd

            'KundenNr
            Dim repositoryTransmit = New Common.VB.Data.Repositories.VelvelorTransmitRepository(.DataAccess)
            Dim transmit = repositoryTransmit.Get(errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim msg = "Fehler beim Einlesen der Codex-Kundendaten"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            ' A missing record or an empty customer number blocks startup with a permission
            ' message.
            If IsNothing(transmit) OrElse String.IsNullOrEmpty(transmit.Kunde) Then
                MessageBox.Show("Sie haben keine Berechtigung WinArchivDMS zu starten, bitte führen Sie das Setup aus" & vbCrLf & "oder wenden Sie sich an den Codex-Support", "KundenNr nicht vorhanden", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return False
            End If
            .CalvarioKundenNr = transmit.Kunde

            'Einstellungen einlesen
            '----------------------
            Dim xWinArchivDMSGlobalEinstellungenRepository = New Common.VB.Data.Repositories.XWinArchivDMSGlobalEinstellungenRepository(.DataAccess)
            .Einstellungen = xWinArchivDMSGlobalEinstellungenRepository.Get(.BenutzerNr, errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim msg = "Fehler beim Laden der WinArchivDMS-Einstellungen aus der Datenbank"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            ' If no settings row exists, a default settings object is used instead.
            .Einstellungen = If(.Einstellungen, New Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen)
            ' The supervisor always gets every display and edit right, whatever was stored.
            If .BenutzerNr = 999 Then
                'Spezialfall Supervisor
                With .Einstellungen
                    .GeraeteAnzeigen = True
                    .VorlagenAnzeigen = True
                    .KategorieBearbeitungAnzeigen = True
                    .DokumenteLoeschenErlauben = True
                    .OrdnerBearbeitungErlauben = True
                    .DokumentHinzufuegeAktionEnum = Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumDokumentHinzufuegeAktion.NachfragenObLoeschen
                    .MerklistenSchliessAktionEnum = Common.VB.Data.Entities.XWinArchivDMSGlobalEinstellungen.EnumMerklistenSchliessAktion.NachfragenObLeeren
                End With
            End If

            ' Two scopes: per computer and Windows user, and per Velvelor user number.
            .ComputerUserSettings = New Common.VB.Classes.UserDBSettings(.DataAccess, xWinArchivDMSGlobalEinstellungenRepository.DBName, Environment.MachineName & "\" & Environment.UserName)
            .VelvelorUserSettings = New Common.VB.Classes.UserDBSettings(.DataAccess, xWinArchivDMSGlobalEinstellungenRepository.DBName, .BenutzerNr.ToString)

            'PhotoAppSynchro-Einstellungen einlesen
            '----------------------
            Dim xPASGlobalEinstellungenRepository = New Common.VB.Data.Repositories.XPASGlobalEinstellungenRepository(.DataAccess)
            .PASEinstellungen = xPASGlobalEinstellungenRepository.Get(.BenutzerNr, errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim msg = "Fehler beim Laden der PhotoAppSynchro-Einstellungen aus der Datenbank"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(msg, "Fehlermeldung", msg & vbCrLf & vbCrLf & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If
            ' Falls back to defaults so the two base URLs below can be read without a Nothing
            ' check. Both URLs are then passed on to CodexSSt.
            .PASEinstellungen = If(.PASEinstellungen, New Common.VB.Data.Entities.XPASGlobalEinstellungen)

            .EvdaVelService = EvdaVel.Shared.Classes.EvdaVelServiceClientFactory.Create
            .SynchroService = EvdaVel.Shared.Classes.SynchroServiceFactory.Create

            .DokuAppWebServiceBaseUrl = .PASEinstellungen.DokuAppWebServiceBaseUrl
            .OnlineUnterschriftWebServiceBaseUrl = .PASEinstellungen.OnlineUnterschriftWebServiceBaseUrl

            'Lizenz
            Dim dbKonnektionsSettings = New Calvario.Configuration.DbConnectionSettings With {
                                      .DbProvider = Calvario.Configuration.DbProvider.SqlServer,
                                      .Server = AppSettings.Instance.DataAccess.Server,
                                      .UserId = AppSettings.Instance.DataAccess.User,
                                      .Password = AppSettings.Instance.DataAccess.Password
                                     }
            ' Both licensing settings stores use user number 0, so they are not tied to the
            ' signed-in user.
            Dim userDbSettings = New Calvario.Configuration.UserDbSettings(dbKonnektionsSettings,
                                                                        0,
                                                                        Calvario.Configuration.Contract.SettingsDb.Lizenzierung,
                                                                        Calvario.Configuration.Contract.UserScope.AppSpecific)
            Dim codexSettingDbSettings = New Calvario.Configuration.UserDbSettings(dbKonnektionsSettings,
                                                                                0,
                                                                                Calvario.Configuration.Contract.SettingsDb.Codex,
                                                                                Calvario.Configuration.Contract.UserScope.AppSpecific)
            Dim internetChecker As Calvario.INetConCheck.INetConChecker = New Calvario.INetConCheck.INetConChecker()
            ' transmit cannot be Nothing here, because the check above has already returned False
            ' in that case.
            .AppLicenseChecker = New Calvario.AppLicenseCheck.AppLicenseChecker(internetChecker, userDbSettings, codexSettingDbSettings, transmit.GUID, transmit.Kunde)

        End With

        Return True

    End Function

    ''' <summary>
    ''' Returns False, with a message where the code shows one, when the licence check fails or the
    ''' licences cannot be read. On success the loaded licensing object is stored in
    ''' AppSettings.Lizenzierung.
    ''' </summary>
    Private Function LizenzPrüfung() As Boolean
        'Lizenzierung Anfang
        '-------------------
        Dim ptLizenzlerer As LIC_Check_Interfaces.ILizenzierung = Nothing
        Dim strWinLizenzPath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Codex\Client\WinLizenzierung"
        With AppSettings.Instance
            ' When the check succeeds, the licensing object comes back through the last argument;
            ' LizenzenEinlesen then loads the licences from it.
            If Not Common.VB.Classes.Lizenzierung.LizenzPruefung(
                                                                strWinLizenzPath,
                                                                .VelvelorServerPath & "\Daten",
                                                                .DataAccess.Server,
                                                                .DataAccess.Password,
                                                                .DataAccess.User,
                                                                1500,
                                                                ptLizenzlerer) Then

                Return False
            End If

            ptLizenzlerer.LizenzenEinlesen()

            ' A non-empty LastError after loading counts as failure, and Lizenzierung is left
            ' unset.
            If Not String.IsNullOrEmpty(ptLizenzlerer.LastError) Then
                Dim strMain = "Fehler beim Einlesen der Lizenz-Informationen"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strMain, "Fehlermeldung", strMain & vbCrLf & vbCrLf & ptLizenzlerer.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            Else
                .Lizenzierung = ptLizenzlerer
            End If
        End With

        Return True
    End Function

    ''' <summary>
    ''' Or evaluates both comparisons; the result is True for the two start actions that do not open
    ''' the main window.
    ''' </summary>
    Private Function NachStartAktionSchliessen() As Boolean
        Return AppSettings.Instance.StartAktion = AppSettings.Aktionen.MailAutoImport Or AppSettings.Instance.StartAktion = AppSettings.Aktionen.MailOrdnerAuswahl
    End Function

    ''' <summary>
    ''' Returns the exit code for the start action. Exceptions are shown to the user and give -1.
    ''' </summary>
    Private Function StartAktionAusfuehren() As Integer
        Try
            Select Case AppSettings.Instance.StartAktion
                Case AppSettings.Aktionen.MailAutoImport
                    Dim mailImportService = New Calvario.WinMail.MailImporter()
                    Dim result = mailImportService.Start(AppSettings.Instance.FirmenNr, AppSettings.Instance.AdresseNr, AppSettings.Instance.AuftragNr, AppSettings.Instance.MailUeberwachungBenutzerSpez)

                    If result.ErrorCode = Calvario.WinMail.Contract.EnumErrorCode.Success Then
                        ' On success the code is the number of imported mails; on failure it is
                        ' the numeric value of the error code.
                        Return result.ImportedMailEntryIds.Count()
                    Else
                        Return CType(result.ErrorCode, Integer)
                    End If
                Case AppSettings.Aktionen.MailOrdnerAuswahl
                    Dim viewmodel = New CommonWinArchiv.ViewModels.OutlookPostfächerViewModel(New CommonWinArchiv.Classes.MailOrdnerService(AppSettings.Instance.DataAccess, Environment.MachineName & "\" & Environment.UserName, AppSettings.Instance.MailUeberwachungBenutzerSpez, AppSettings.Instance.OutlookHelper)) With {
                        .AnzeigenSpalteAnzeigen = False
                    }
                    Dim view = New CommonWinArchiv.Views.OutlookPostfächer() With {
                        .DataContext = viewmodel
                    }
                    ' The dialog result is ignored, and this action always returns 0 unless an
                    ' exception occurs.
                    view.ShowDialog()
                    Return 0
                Case Else
                    Return 0
            End Select
        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Copies the database credentials, company, user and theme into the search-mask singleton.
    ''' Despite the nearby comment it runs synchronously on the UI thread.
    ''' </summary>
    Private Sub SuchMaskenInitialisieren()
        Classes.SuchMaskenService.Instance.SettingsDB = SuchMasken.EnumSettingsDB.WinArchivDMS
        Classes.SuchMaskenService.Instance.BenutzerNr = AppSettings.Instance.BenutzerNr
        Classes.SuchMaskenService.Instance.Einstellungen.SQLServer = AppSettings.Instance.DataAccess.Server
        Classes.SuchMaskenService.Instance.Einstellungen.SQLUser = AppSettings.Instance.DataAccess.User
        Classes.SuchMaskenService.Instance.Einstellungen.SQLPassword = AppSettings.Instance.DataAccess.Password
        Classes.SuchMaskenService.Instance.Einstellungen.FirmenNr = AppSettings.Instance.FirmenNr
        Classes.SuchMaskenService.Instance.Einstellungen.TelerikTheme = AppSettings.Instance.TelerikTheme
    End Sub

    ''' <summary>
    ''' Deletes both temp folders recursively if they exist. A failed delete is only logged as a
    ''' warning, so startup continues.
    ''' </summary>
    Private Sub TempVerzeichnisseLöschen()
        Dim msg As String
        If IO.Directory.Exists(Dokumentenmanagement.Utils.CodexSSt.TempVerzeichnis) AndAlso
            Not Common.VB.Classes.FileHelper.DeleteDirectory(Dokumentenmanagement.Utils.CodexSSt.TempVerzeichnis, True) Then
            msg = "Das temporäre Dokumentenmanagement-Verzeichnis " & Dokumentenmanagement.Utils.CodexSSt.TempVerzeichnis & " konnte nicht gelöscht werden."
            Common.VB.Classes.Logging.Logger.WriteEntry(msg, TraceEventType.Warning, "")
        End If
        If IO.Directory.Exists(AppSettings.Instance.TempPath) AndAlso
            Not Common.VB.Classes.FileHelper.DeleteDirectory(AppSettings.Instance.TempPath, True) Then
            msg = "Das temporäre WinArchivDMS-Verzeichnis " & AppSettings.Instance.TempPath & " konnte nicht gelöscht werden."
            Common.VB.Classes.Logging.Logger.WriteEntry(msg, TraceEventType.Warning, "")
        End If
    End Sub

    ''' <summary>
    ''' Async Sub, so Startup does not wait for it. The empty view model is assigned first, on the
    ''' UI thread, so DruckListen is never Nothing while loading is still running.
    ''' </summary>
    Private Async Sub DruckListenEinlesenAsync()

        Dim ptFiles As List(Of Common.VB.Classes.Reporting.ReportFile)

        Try
            AppSettings.Instance.DruckListen = New Common.VB.Classes.Reporting.ReportFilesViewModel()

            ' Loading runs on the thread pool. Because the call started on the UI thread, the code
            ' after Await continues there, so the view model is updated on that thread.
            ptFiles = Await Task.Run(Function() Common.VB.Classes.Reporting.WinReportHelper.DruckListenLaden(AppSettings.Instance.FirmenNr, ""))

            ' A Nothing result leaves the empty view model in place, without report files or a
            ' selection.
            If Not IsNothing(ptFiles) Then
                AppSettings.Instance.DruckListen.ReportFiles = ptFiles
                AppSettings.Instance.DruckListen.LoadSelectedReportFiles(AppSettings.Instance.VelvelorUserSettings, "DruckParameter")
            End If

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

    ''' <summary>
    ''' Async Sub, so Startup does not wait for it. Exceptions are shown in a message box and do not
    ''' end the program.
    ''' </summary>
    Private Async Sub OutlookStartenAsync()

        Try

            ' The flag is cleared before OutlookHelper.Application is touched, so the background
            ' access below sees the setting.
            If Not AppSettings.Instance.BenutzeOutlook Then
                Common.VB.Classes.OutlookHelper.IsOutlookInstalled = False
            End If

            ' Reading OutlookHelper.Application on the thread pool does that work away from the UI
            ' thread while startup continues.
            Await Task.Run(Function() Common.VB.Classes.OutlookHelper.Application)

        Catch ex As Exception
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try

    End Sub

End Class
