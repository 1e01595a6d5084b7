' Code-behind for the hidden main window of a tray application whose notify icon hosts the menus
' and buttons for synchronizing photos, time values, documents and staff data. When the window is
' first rendered, it checks the server path and calsavex.ini, sets up database access, loads
' global settings and licenses, and runs the startup step through ControlFunctions.Start. It
' unlocks the controls only if an internet connection exists and the registration key check
' passes. Later clicks mostly set the shared Aktion value and await ControlFunctions.Start again,
' or open dialogs. The shared ApplicationExitCode is set along the way and handed to the process
' when the application exits.
Imports System.IO
Imports System.Security.Principal
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports Calvario.AbgleichLauncher.Contract
Imports Calvario.AppLicenseCheck.Contract
Imports EvdaVel.ServiceClient.Classes
Imports EvdaVel.Shared
Imports EvdaVel.Synchro
Imports Hardcodet.Wpf.TaskbarNotification
Imports Common.VB.Classes
Imports Common.VB.Classes.FileHelper
Imports Common.VB.Classes.IniFileHelper
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes.PathHelper
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Common.VB.Dialogs
Imports Common.VB.UserControls
Imports Medallion.Threading.FileSystem
Imports SQL_DB_Interface
Imports Telerik.Windows
Imports Telerik.Windows.Controls
Imports Calvario.Configuration
Imports Calvario.Configuration.Contract
Imports Codex.INetConCheck
Imports Codex.INetConCheck.Contract
Imports Dokumentenmanagement.API
Imports AppSettings

''' <summary>
''' The window itself is hidden, so the user works through tasbarPhotoApp and the panels it shows.
''' Every event handler wraps its body in Try/Catch and reports errors through CdMsgBox.ShowErr, so
''' an exception in one action does not end the process.
''' </summary>
Public Class PhotoAppNotifyIcon

    ''' <summary>
    ''' Attached to Application.Exit in the constructor, so it runs on every shutdown path,
    ''' including the Application.Current.Shutdown calls during startup. The notify icon is
    ''' collapsed first. ApplicationExitCode then becomes the process exit code and keeps whatever
    ''' value earlier steps left, unless startup reached its end and set it to 0.
    ''' </summary>
    Private Sub Evt_ApplicationExit(sender As Object, e As ExitEventArgs)
        Try
            TaskbarItemVisibility(False)

            e.ApplicationExitCode = ApplicationExitCode

            ' When ShowReturnValue is True, the exit code is shown in a message box before the
            ' process ends, so it can be seen without inspecting the process.
            If ShowReturnValue = True Then
                ShowMsg("ApplicationExitCode: " & e.ApplicationExitCode.ToString, "Rückgabewert PhotoAppSynchro...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The startup sequence runs on ContentRendered, which comes after Loaded has already hidden
    ''' the window. The order matters: command-line arguments first, then the database provider,
    ''' then everything that reads AppSettings.DataAccess, then licensing, then
    ''' ControlFunctions.Start. Path problems and a failed start close the window, while settings
    ''' and license errors show details and call Application.Current.Shutdown. Because this is an
    ''' Async Sub, each Await returns control to the dispatcher, so other handlers can fire before
    ''' startup has finished.
    ''' </summary>
    Private Async Sub Evt_PhotoAppNotifyIcon_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            ' VelvelorPathServer is used as a prefix without a separator, so it must end with a
            ' backslash for the concatenations below. For example, X:\Velvelor\ gives
            ' X:\Velvelor\calsavex.ini. An empty value stops startup before anything else is read.
            If String.IsNullOrEmpty(VelvelorPathServer) Then
                ShowMsg("ungültiger Eintrag in der Registrierung." & vbNewLine &
                    "Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor." & vbNewLine &
                    "Bitte melden Sie dies dem Codex-Support.", "PhotoAppSynchro - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

                ' Close raises Closing, which cancels only while ControlFunctions.IsBusy is True.
                ' Exit Try then skips the rest of startup, and ApplicationExitCode keeps its
                ' earlier value.
                Me.Close()
                Exit Try
            End If

            If File.Exists(VelvelorPathServer & "calsavex.ini") = False Then
                ShowMsg("Datei: calsavex.ini im Ordner: " & VelvelorPathServer & " nicht gefunden. " & vbNewLine &
                    "Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig." & vbNewLine &
                    "Bitte melden Sie dies dem Codex-Support.", "PhotoAppSynchro - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)

                Me.Close()
                Exit Try
            End If

            ' Runs before SetPhotoAppSynchroDBProvider, which copies FirmenNrFromCmdLine into
            ' AppSettings.DataAccess.FirmenNr.
            ControlFunctions.GetCommandLineArgs()

            ' Must come before any use of DataAccess below. Server, user and password are read
            ' from calsavex.ini.
            SetPhotoAppSynchroDBProvider()

            ' SynchroData receives the web-server connection string before any call into it. The
            ' value comes from ConnectionSettings, not from calsavex.ini.
            SynchroData.ConnectionStringWebServer = ConnectionSettings.WebServerConnectionString

            Protokoll.CheckProtokollFileSize()

            ' The database is checked only for SQL Server with a nonzero company number. With
            ' Access, or with FirmenNr 0, SQLDBInterface is left without a connection string.
            ' GetDBConString is called with an empty string, and strDBName is passed in empty as
            ' well.
            If AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL AndAlso AppSettings.DataAccess.FirmenNr <> 0 Then
                SQLDBInterface.ConnectionString = AppSettings.DataAccess.GetDBConString("")

                Dim strDBName = ""
                SQLDBInterface.CheckDatabase(strDBName)
            End If

            Dim strErrMsg = ""

            ' Errors come back through strErrMsg rather than as exceptions, so the empty check
            ' below decides whether startup goes on. The same variable is passed to later calls;
            ' it is always empty by then, because a non-empty value ends startup.
            EinstellungenGlobal = SynchroData.GetXPASGlobalEinstellungen(strErrMsg)

            If String.IsNullOrEmpty(strErrMsg) = False Then
                Dim strCaption = "Die Firmen-übergreifenden Programm-Einstellungen konnten nicht geladen werden."
                CdMsgBox.ShowMsg(strCaption, "Fehlermeldung", strCaption & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Application.Current.Shutdown()
                Exit Sub
            End If

            ' Creates the per-user settings store, keyed as machine name backslash user name from
            ' Environment, on the database whose name XPASGlobalEinstellungenRepository reports.
            ' The repository is built with Nothing here only to read DBName.
            VSMSettings = New Common.VB.Classes.UserDBSettings(AppSettings.DataAccess, New XPASGlobalEinstellungenRepository(Nothing).DBName, Environment.MachineName & "\" & Environment.UserName)

            ' The license data lives under the ProgramData folder, and the document data under the
            ' Daten folder of the server path. The SQL credentials come from
            ' SetPhotoAppSynchroDBProvider.
            Dim strLizenzDBPath = GetProgramDataDirectory() & "\Codex\Client\WinLizenzierung"
            Dim strDokuDBPath = VelvelorPathServer & "Daten"
            Dim LizenzControl = Common.VB.Classes.Lizenzierung.LizenzierungLaden(strLizenzDBPath, strDokuDBPath, AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, strErrMsg)

            ' Or evaluates both sides. A Nothing LizenzControl with an empty message still ends
            ' startup, and in that case the details section shows no text.
            If String.IsNullOrEmpty(strErrMsg) = False Or IsNothing(LizenzControl) = True Then
                Dim strCaption = "Fehler beim Laden des Lizenz-Moduls"
                CdMsgBox.ShowMsg(strCaption, "Fehlermeldung", strCaption & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Application.Current.Shutdown()
                Exit Sub
            End If

            ' LizenzenEinlesen reports problems through LastError, not through an exception, so
            ' LastError is checked right after it.
            LizenzControl.LizenzenEinlesen()

            If String.IsNullOrEmpty(LizenzControl.LastError) = False Then
                Dim strCaption = "Fehler beim Einlesen der Lizenz-Informationen"
                CdMsgBox.ShowMsg(strCaption, "Fehlermeldung", strCaption & vbNewLine & vbNewLine & LizenzControl.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                Application.Current.Shutdown()
                Exit Sub
            End If

            ' From here on the license object is shared through AppSettings, and the module checks
            ' below read it.
            AppSettings.Lizenzierung = LizenzControl

            ' Document-management setup runs only when module 1500 is active; otherwise DokuMan is
            ' not touched. The settings are loaded first, then the API object is created and
            ' initialized with the same SQL credentials and the current Benutzer. It is assigned
            ' to DokuMan only after Init leaves LastError empty.
            If AppSettings.Lizenzierung.IstModulAktiviert(1500) = True Then
                SynchroData.GeXWinArchivDMSGlobalEinstellungen(strErrMsg)

                If String.IsNullOrEmpty(strErrMsg) = False Then
                    Dim strCaption = "Die WinArchivDMS-Einstellungen konnten nicht geladen werden."
                    CdMsgBox.ShowMsg(strCaption, "Fehlermeldung", strCaption & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Application.Current.Shutdown()
                    Exit Sub
                End If

                Dim objDoku = DokumentenmanagementFactory.Create()
                objDoku.Init(AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, Benutzer.Name, Benutzer.Nummer, "PhotoAppSynchro")

                If String.IsNullOrEmpty(objDoku.LastError) = False Then
                    Dim strCaption = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                    CdMsgBox.ShowMsg(strCaption, "Fehlermeldung", strCaption & vbNewLine & vbNewLine & objDoku.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                    Application.Current.Shutdown()
                    Exit Sub
                End If

                DokuMan = objDoku
            End If

            ' Builds SQL Server settings from the same credentials for two settings databases,
            ' document management and business data, each with company 0 and scoped to the user on
            ' this machine. AppLicenseChecker keeps these, together with KundeGUID and KundeNr,
            ' for every later license check in this class.
            Dim cs = New DbConnectionSettings With {.DbProvider = DbProvider.SqlServer, .Server = AppSettings.DataAccess.Server, .UserId = AppSettings.DataAccess.User, .Password = AppSettings.DataAccess.Password}

            Dim codexSharedDbConnSettingsDocuments As New Calvario.Configuration.UserDbSettings(cs, 0, SettingsDb.Dokumentenmanagement, UserScope.UserLocalMachine)
            Dim codexSharedDbConnSettingsBusiness As New Calvario.Configuration.UserDbSettings(cs, 0, SettingsDb.Geschaeftsdaten, UserScope.UserLocalMachine)

            AppLicenseChecker = New Calvario.AppLicenseCheck.AppLicenseChecker(New INetConChecker(), codexSharedDbConnSettingsDocuments, codexSharedDbConnSettingsBusiness, KundeGUID, KundeNr)

            ' License checks never stop startup. A failed check (Success False) is only logged as
            ' a warning, and Licensed is stored either way.
            Dim resultCodexAppPro = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckModul)

            If resultCodexAppPro.Success = False Then
                Logger.WriteEntry("Fehler bei der CodexAppPro-Lizenz-Erkennung:" & vbNewLine & resultCodexAppPro.Message, TraceEventType.Warning)
            End If

            CalvarioAppProLizenziert = resultCodexAppPro.Licensed

            ' Runs two separate old-app checks, each with its own letter set. The result variable
            ' is reused, so each flag is taken right after its own call.
            Dim resultAppLicenseCheck = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"P", "F"})

            If resultAppLicenseCheck.Success = False Then
                Logger.WriteEntry("Fehler bei der Lizenz-Erkennung der alten PhotoApp:" & vbNewLine & resultAppLicenseCheck.Message, TraceEventType.Warning)
            End If

            AltePhotoAppLizenziert = resultAppLicenseCheck.Licensed

            resultAppLicenseCheck = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"K", "O"})

            If resultAppLicenseCheck.Success = False Then
                Logger.WriteEntry("Fehler bei der Lizenz-Erkennung der alten DokuApp:" & vbNewLine & resultAppLicenseCheck.Message, TraceEventType.Warning)
            End If

            AlteDokuAppLizenziert = resultAppLicenseCheck.Licensed

            ' Both files are deleted from the server sync folder before ControlFunctions.Start
            ' runs. PhotoAppSynchroPathServer is used as a plain prefix here.
            DeleteFile(PhotoAppSynchroPathServer & "PhotoAppSynchro.exe")
            DeleteFile(PhotoAppSynchroPathServer & "PhotoAppSynchro.exe.config")

            Await ControlFunctions.Start()

            ' ApplicationExitCode is read after Start returns. Any value other than
            ' StartPhotoAppNotifiyIconSuccess closes the window and skips the UI setup, the
            ' registration key check and WinMailPro.
            If ApplicationExitCode <> AppSettings.ReturnValues.StartPhotoAppNotifiyIconSuccess Then
                Me.Close()
                Exit Try
            End If

            ' Controls are locked first; only a valid registration key below unlocks them.
            ' Offline, or with an invalid key, the menus stay locked.
            ControlFunctions.SetStatusProgessBar(False)
            ControlFunctions.SetMenuItems()
            ControlFunctions.SetFirma(FirmenNrFromCmdLine)
            ControlFunctions.LockControls(True)

            ' The borNetwork border shows the connection state in red or green. Without a
            ' connection, both the key check and Abgleich are skipped.
            If Not INetConHelper.IsInternetConnectionAvailable Then
                Me.borNetwork.Background = New SolidColorBrush(Colors.Red)
                Me.borNetwork.ToolTip = "es besteht keine Internetverbindung"
                ControlFunctions.SetInfoText("es besteht KEINE Internetverbindung")
            Else
                Me.borNetwork.Background = New SolidColorBrush(Colors.Green)
                Me.borNetwork.ToolTip = "Internetverbindung verfügbar"
                ControlFunctions.SetInfoText("Bitte etwas Geduld, prüfe den Registrierungsschlüssel...")

                ' CheckPKey runs only when a connection is available. On success,
                ' PerformUpdatesAsync is started without Await, so the info text is set while
                ' updates may still be running.
                Dim result = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckPKey)

                If Not result.Licensed Then
                    ControlFunctions.SetInfoText(result.Message)
                Else
                    ControlFunctions.LockControls(False)
                    ControlFunctions.PerformUpdatesAsync()
                    ControlFunctions.SetInfoText("gültiger Registrierungsschlüssel, Schnittstelle wurde aktiviert.")
                End If

                ' Abgleich needs both the internet branch and the CodexAppPro flag set above, so
                ' it never starts offline, even when licensed.
                If CalvarioAppProLizenziert = True Then
                    Abgleich.StartAbgleich()
                End If
            End If


            ' ============================================= Codex - WinMailPro
            If AppSettings.Lizenzierung.IstModulAktiviert(1201) = True Then
                ' Unlike Abgleich, WinMailPro is launched whether or not an internet connection is
                ' available.
                WinMailPro.Launch(False)
            End If

            ' Reached only when no fatal branch ended the method, so Evt_ApplicationExit later
            ' reports 0. An exception anywhere above skips this line, and the exit code keeps its
            ' earlier value.
            ApplicationExitCode = 0

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the registration panel only when no action is running. The six spinners are reset to 0
    ''' and then filled from RegKeyCode right to left, so the last digit goes to K6: 1234 gives K1
    ''' to K6 as 0,0,1,2,3,4. Characters beyond the sixth from the right fall through the Select
    ''' Case. A non-digit makes CInt throw, and the Catch reports it, leaving the spinners filled so
    ''' far.
    ''' </summary>
    Private Sub Evt_imgRegister_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles imgRegister.MouseLeftButtonDown
        Try
            If ControlFunctions.IsBusy = False Then
                stpRegister.Visibility = Visibility.Visible
                txbMessage.Visibility = Visibility.Collapsed

                radnumK1.Value = 0
                radnumK2.Value = 0
                radnumK3.Value = 0
                radnumK4.Value = 0
                radnumK5.Value = 0
                radnumK6.Value = 0

                Dim intCount = 0

                If Not String.IsNullOrEmpty(RegKeyCode) Then
                    For i = RegKeyCode.Length To 1 Step -1
                        Dim strNr = RegKeyCode.Substring(i - 1, 1)
                        intCount += 1

                        Select Case intCount
                            Case 1
                                radnumK6.Value = CInt(strNr)
                            Case 2
                                radnumK5.Value = CInt(strNr)
                            Case 3
                                radnumK4.Value = CInt(strNr)
                            Case 4
                                radnumK3.Value = CInt(strNr)
                            Case 5
                                radnumK2.Value = CInt(strNr)
                            Case 6
                                radnumK1.Value = CInt(strNr)
                        End Select
                    Next
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refuses to close while ControlFunctions.IsBusy is True. This also covers the Close calls in
    ''' the startup sequence and the exit image.
    ''' </summary>
    Private Sub Evt_PhotoAppNotifyIcon_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If ControlFunctions.IsBusy = True Then
                e.Cancel = True
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_PhotoAppNotifyIcon_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            Logger.WriteEntry("Programm-Start", TraceEventType.Verbose)

            ' The window is hidden as soon as it has loaded; interaction goes through the notify
            ' icon.
            Me.Visibility = Visibility.Hidden

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Marked Obsolete. Opens the GPS window centered and modal only when an internet connection is
    ''' available, since the map features need it.
    ''' </summary>
    <Obsolete>
    Private Sub Evt_radbtnGPSTracking_Click(sender As Object, e As RoutedEventArgs)
        Try
            If INetConHelper.IsInternetConnectionAvailable = True Then
                Dim wndowGPS = New GPSTracking With {
                    .WindowStartupLocation = WindowStartupLocation.CenterScreen
                }

                wndowGPS.ShowDialog()
            Else
                ShowMsg("Aktuell liegt keine Internetverbindung vor." & vbNewLine &
                    "Diese ist für die GPS-Funktionen (Kartendarstellung etc.) erforderlich.", "prüfe Internetverbindung...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' A file-based distributed lock on Projektzuordnung.lock in the shared lock folder lets only
    ''' one user at a time open the assignment of unassigned images. TryAcquire returns Nothing when
    ''' another process holds the lock. Using disposes the handle only after the dialog closes, so
    ''' the lock is held for as long as the dialog is open.
    ''' </summary>
    Private Sub Evt_radmnuitmBilderZuordnen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmBilderZuordnen.Click
        Try
            Dim strMessage As String = ""

            Dim lockPath = AppSettings.LockFilesPathServer & "Projektzuordnung.lock"

            Dim lockFileInfo = New FileInfo(lockPath)
            Dim lock = New FileDistributedLock(lockFileInfo)

            Using lon = lock.TryAcquire()
                If IsNothing(lon) Then

                    ' The name shown is the NTAccount owner recorded in the lock file's access
                    ' control list. A Nothing anywhere in the chain falls back to the generic
                    ' wording.
                    Dim lockOwner = lockFileInfo.GetAccessControl()?.GetOwner(GetType(NTAccount))?.ToString()
                    Dim formattedLockOwner = If(String.IsNullOrEmpty(lockOwner), "Ein anderer Benutzer", $"Benutzer {lockOwner}")

                    strMessage = $"{formattedLockOwner} hat die Projektzuordnung zurzeit geöffnet."
                Else

                    Dim strSyncPath = AppSettings.PhotoAppSynchroPathServer
                    ' A backslash is added only if missing, followed by the KEIN PROJEKT folder:
                    ' both X:\Sync and X:\Sync\ give X:\Sync\KEIN PROJEKT\. The folder is created
                    ' when missing, so the listing below finds no files instead of failing.
                    strSyncPath &= If(strSyncPath.EndsWith("\"), String.Empty, "\") & "KEIN PROJEKT\"

                    If Directory.Exists(strSyncPath) = False Then
                        Directory.CreateDirectory(strSyncPath)
                    End If

                    Dim astrFiles() As String = Directory.GetFiles(strSyncPath)
                    Dim objFiles As New List(Of FileInfo)

                    For Each strFile As String In astrFiles
                        Dim objFileInfo As New FileInfo(strFile)

                        ' Extension includes the dot and is upper-cased before the lookup. A .jpg
                        ' file therefore matches only if ImageExtensions holds .JPG, and files
                        ' with any other extension are ignored.
                        If Array.IndexOf(AppSettings.ImageExtensions, objFileInfo.Extension.ToUpper) >= 0 Then
                            objFiles.Add(objFileInfo)
                        End If
                    Next

                    If objFiles.Count = 0 Then
                        strMessage = "Aktuell liegen keine Bilder ohne Projektzuordnung vor." & vbNewLine &
                            "Möglicherweise müssen Sie die Bilder erst herunterladen."
                    Else
                        ' The list window is shown modally inside the Using block. strMessage
                        ' stays empty in this branch, so no message box follows.
                        Dim objPhotoAuflistung = New PhotoAuflistung(objFiles, True)
                        objPhotoAuflistung.txbAuswahlLöschen.Visibility = Visibility.Collapsed

                        objPhotoAuflistung.Title = "Bilder ohne Projektzuordnung... "

                        Me.Cursor = Nothing
                        objPhotoAuflistung.ShowDialog()
                    End If
                End If
            End Using

            ' The message appears after the Using block, so the lock is already released while the
            ' box is open.
            If Not String.IsNullOrEmpty(strMessage) Then
                ShowMsg(strMessage, "Bilder ohne Projektzuordnung...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmGeräteNamen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmGeräteNamen.Click
        Try
            Dim objWindowGerätenamen = New GeräteNamen

            objWindowGerätenamen.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub ShowVersionInfo()
        Dim strInfo = "Codex App-Synchro-Tool" & vbNewLine & vbNewLine
        ' Reads the file version of the running program's own file.
        strInfo &= "Version: " & GetFileVersion(GetAppFilePath()) & vbNewLine

        ShowMsg(strInfo, "Codex App-Synchro-Tool - Informationen", MessageBoxButton.OK, MessageBoxImage.Information)
    End Sub

    Private Sub Evt_radmnuitmInfo_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmInfo.Click
        Try
            ShowVersionInfo()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmKolonnen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmKolonnen.Click
        Try
            Dim objKolonnen = New Kolonnen

            objKolonnen.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmKonfigurationZeitApp_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmKonfigurationZeitApp.Click
        Try
            Dim objKonfiguration = New Konfiguration

            objKonfiguration.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmLohnartenZuordnen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmLohnartenZuordnen.Click
        Try
            Dim objWindowLohnartenStandard = New LohnartenStandard

            objWindowLohnartenStandard.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmPausenFixed_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmPausenFixed.Click
        Try
            Dim objWindowPausenzeiten = New Pausenzeiten

            objWindowPausenzeiten.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmPositionsarten_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmPositionsarten.Click
        Try
            Dim objPositionsarten = New Positionsarten

            objPositionsarten.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmProjekteLöschen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmProjekteLöschen.Click
        Try
            ' Each opening gets its own ProjekteLöschenViewModel instance as DataContext.
            Dim Window = New ProjekteLöschen
            Window.DataContext = New ViewModels.ProjekteLöschenViewModel

            Window.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmProtokoll_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmProtokoll.Click
        Try
            Me.Cursor = Cursors.Wait

            ' GetProtokoll returning Nothing produces a single placeholder item; otherwise each
            ' entry becomes one list item. The list is cleared first, so only items added here
            ' appear.
            Dim strProtokolle = Protokoll.GetProtokoll

            Dim objProtokoll = New ProtokollAnsicht()

            objProtokoll.radlstProtokoll.Items.Clear()

            If IsNothing(strProtokolle) Then

                objProtokoll.radlstProtokoll.Items.Add(New RadListBoxItem With {.Content = "keine Protokolleinträge vorhanden..."})
            Else
                For Each strProtokoll In strProtokolle
                    objProtokoll.radlstProtokoll.Items.Add(New RadListBoxItem With {.Content = strProtokoll})
                Next
            End If

            Me.Cursor = Nothing

            objProtokoll.WindowStartupLocation = WindowStartupLocation.CenterScreen
            objProtokoll.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radmnuitmSupervisorEinstellungen_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmSupervisorEinstellungen.Click
        Try
            Dim objWindowEinstellungenSupervisor = New SupervisorEinstellungen
            ' Uses Show rather than ShowDialog, so this handler returns at once and the supervisor
            ' window stays open alongside. Every other dialog in this class is opened modally.
            objWindowEinstellungenSupervisor.Show()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_timgExit_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles imgExit.MouseLeftButtonDown
        Try
            ' Closing goes through Evt_PhotoAppNotifyIcon_Closing, so the exit image does nothing
            ' while an action is busy.
            Me.Close()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Application.Exit belongs to the application, not this window, so it is subscribed with
        ' AddHandler instead of a Handles clause.
        AddHandler Application.Current.Exit, AddressOf Evt_ApplicationExit
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    End Sub

    ''' <summary>
    ''' An empty or missing SQLServer entry in calsavex.ini selects Access, with the "Daten" folder
    ''' under VelvelorPathServer. Otherwise SQL Server is used, with user and password from the same
    ''' section. Errors are shown but not rethrown, so startup continues with whatever was already
    ''' set.
    ''' </summary>
    Private Sub SetPhotoAppSynchroDBProvider()
        Try
            ' An existing DataAccess object is kept, and only its fields are overwritten.
            If IsNothing(AppSettings.DataAccess) Then AppSettings.DataAccess = New Common.VB.Classes.DataAccess
            AppSettings.DataAccess.FirmenNr = FirmenNrFromCmdLine
            AppSettings.DataAccess.Server = ReadFromIni("Version", "SQLServer", "", VelvelorPathServer & "calsavex.ini")

            If String.IsNullOrEmpty(AppSettings.DataAccess.Server) = False Then
                AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL
            Else
                AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.Access
            End If

            ' User and password are read only for SQL Server, and DatabasePath is set only for
            ' Access, so fields belonging to the other database type keep any earlier values.
            If AppSettings.DataAccess.DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL Then
                AppSettings.DataAccess.User = ReadFromIni("Version", "SQLUser", "", VelvelorPathServer & "calsavex.ini")
                AppSettings.DataAccess.Password = ReadFromIni("Version", "SQLPasswort", "", VelvelorPathServer & "calsavex.ini")
            Else
                AppSettings.DataAccess.DatabasePath = VelvelorPathServer & "Daten"
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Function ShowMsg(pstrMessageboxText As String, pstrCaption As String, penuButton As MessageBoxButton, penuIcon As MessageBoxImage) As MessageBoxResult

        ' ServiceNotification shows the box on the active desktop without an owner window, which
        ' matters because this window is hidden. The default result is None.
        Return MessageBox.Show(pstrMessageboxText, pstrCaption, penuButton, penuIcon, MessageBoxResult.None, MessageBoxOptions.ServiceNotification)
    End Function

    Private Sub TaskbarItemVisibility(pbolVisible As Boolean)
        ' Collapsing the TaskbarIcon hides the tray icon; the exit handler calls this with False.
        Me.tasbarPhotoApp.Visibility = If(pbolVisible = True, Visibility.Visible, Visibility.Collapsed)
    End Sub

    ''' <summary>
    ''' ControlFunctions.Start with Aktion 6 runs only after Yes. On either answer, the controls are
    ''' locked and the registration panel is closed.
    ''' </summary>
    Private Async Sub Evt_radbtnRegisterDelete_Click(sender As Object, e As RoutedEventArgs) Handles radbtnRegisterDelete.Click
        Try
            Dim strMessage = "Wollen Sie den Registrierungsschlüssel zurücksetzen?"
            If ShowMsg(strMessage, "Registrierung...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Aktion = "6"
                Await ControlFunctions.Start()
            End If

            ControlFunctions.LockControls(True)

            Me.stpRegister.Visibility = Visibility.Collapsed
            Me.txbMessage.Visibility = Visibility.Visible
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves OK and Cancel: both close the panel, but only OK saves and rechecks. The
    ''' six spinner values are joined in K1 to K6 order, reversing the split done when the panel
    ''' opens. So 0,0,1,2,3,4 is saved as 001234 when each value's text is a single digit.
    ''' </summary>
    Private Async Sub Evt_radbtnRegisterOKCancel_Click(sender As Object, e As RoutedEventArgs) Handles radbtnRegisterOK.Click, radbtnRegisterCancel.Click
        Try
            Me.stpRegister.Visibility = Visibility.Collapsed
            Me.txbMessage.Visibility = Visibility.Visible

            If sender Is Me.radbtnRegisterOK Then
                Dim objEinstellungenGlobal = EinstellungenGlobal
                objEinstellungenGlobal.RegKeyCode = radnumK1.Value.ToString() & radnumK2.Value.ToString() & radnumK3.Value.ToString() & radnumK4.Value.ToString() & radnumK5.Value.ToString() & radnumK6.Value.ToString()

                Dim strErrMsg = ""
                ' Only the RegKeyCode column is written, as named in the field list. A save error
                ' ends the handler before any license check.
                SynchroData.UpdateXPASGlobalEinstellungen(EinstellungenGlobal, strErrMsg, New List(Of String) From {"RegKeyCode"})

                If Not String.IsNullOrEmpty(strErrMsg) Then
                    Dim strMessage = "Fehler beim Speichern des Registrierungsschlüssels."

                    CdMsgBox.ShowMsg(strMessage, "Fehlermeldung", strMessage & vbNewLine & vbNewLine & strErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error)

                    Exit Sub
                End If

                ' CheckAlteAppEinzeln without letters decides whether the new key is accepted at
                ' all; if not, both old-app flags are cleared and the controls locked. If it is,
                ' each flag is recomputed with its own letter set. Start then runs the
                ' PerformUpdate action for UpdateNrListe, and PerformUpdatesAsync is awaited
                ' before the success text is shown.
                Dim result = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln)

                If Not result.Licensed Then
                    AltePhotoAppLizenziert = False
                    AlteDokuAppLizenziert = False

                    ControlFunctions.LockControls(True)
                    ControlFunctions.SetInfoText(result.Message)
                Else
                    Dim resultAppLicenseCheck = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"P", "F"})

                    Dim resultAlteDokuApp = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"K", "O"})

                    AltePhotoAppLizenziert = resultAppLicenseCheck.Licensed
                    AlteDokuAppLizenziert = resultAlteDokuApp.Licensed

                    Aktion = "PerformUpdate"
                    UpdateNrListe = New List(Of String) From {"22.05.0"}
                    Await ControlFunctions.Start()
                    Await ControlFunctions.PerformUpdatesAsync()

                    ControlFunctions.SetInfoText("gültiger Registrierungsschlüssel, Schnittstelle wurde aktiviert.")
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Async Sub Evt_radbtnSynchro_Click(sender As Object, e As RoutedEventArgs) Handles radbtnSynchroPhotos.Click, radbtnSynchroZeitwerte.Click, radbtnSynchroDokumente.Click, radbtnSynchroWinMailPro.Click
        Try
            ' Maps the clicked button to an Aktion code, then runs ControlFunctions.Start. Only
            ' the four buttons in the Handles clause reach this handler, and each has its own
            ' Case.
            Select Case True
                Case sender Is Me.radbtnSynchroPhotos
                    Aktion = "4"
                Case sender Is Me.radbtnSynchroZeitwerte
                    Aktion = "8"
                Case sender Is Me.radbtnSynchroDokumente
                    Aktion = "14"
                Case sender Is Me.radbtnSynchroWinMailPro
                    Aktion = "OpenWinMailProUI"
            End Select

            Await ControlFunctions.Start()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Async Sub Evt_radmnuitmFirmenLogo_ClickAsync(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radmnuitmFirmenLogo.Click
        Try
            ' The logo upload requires the old-app check for A. When it is not licensed, Success
            ' separates the two cases: False means the check itself failed and is shown as an
            ' error, True means it ran and denied the upload, shown as information.
            Dim result = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"A"})

            If result.Licensed = False Then
                Dim strCaption = If(result.Success = False, "Fehlermeldung", "Firmen-Logo-Upload nicht möglich")

                ShowMsg(result.Message, strCaption, MessageBoxButton.OK, CType(If(result.Success = False, MessageBoxImage.Error, MessageBoxImage.Information), MessageBoxImage))

                Exit Try
            End If

            Dim windowFirmenLogoUpload = New FirmenLogoUpload

            windowFirmenLogoUpload.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Async Sub Evt_radmnuitmGerätMitarbeiter_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmGerätMitarbeiter.Click
        Try
            ' Aktion 71 runs first. The device-employee dialog opens only when ApplicationExitCode
            ' afterwards equals MitarbeiterLohnartUploadSuccess.
            Aktion = "71"
            Await ControlFunctions.Start()

            If ApplicationExitCode <> AppSettings.ReturnValues.MitarbeiterLohnartUploadSuccess Then Exit Try

            Dim objWindowMitarbeiter = New GerätMitarbeiter()

            objWindowMitarbeiter.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Async Sub Evt_radmnuitmSynchroMitarbeiterLohnarten_Click(sender As Object, e As RadRoutedEventArgs) Handles radmnuitmSynchroMitarbeiterLohnarten.Click
        Try
            ' Works in two steps: Aktion 71, then Aktion 72. Aktion 72 runs only if
            ' ApplicationExitCode equals MitarbeiterLohnartUploadSuccess and the check with Z, T
            ' and A is licensed. A denied license goes to the info text and the protocol, without
            ' an error box.
            Dim strMessage = "Wollen Sie die Mitarbeiter und Lohnarten jetzt an die SelreVex übertragen?"
            If ShowMsg(strMessage, "Schnittstelle SelreVex... ", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
                Aktion = "71"
                Await ControlFunctions.Start()

                If ApplicationExitCode <> AppSettings.ReturnValues.MitarbeiterLohnartUploadSuccess Then Exit Try

                Dim result = Await AppLicenseChecker.CheckAppLicenseAsync(AppLicenseCheckMode.CheckAlteAppEinzeln, {"Z", "T", "A"})

                If result.Licensed = False Then
                    ' Both line-break styles are normalized to CR and only the first line is kept:
                    ' "Not licensed" & vbNewLine & "Details" gives "Not licensed". A Nothing
                    ' message short-circuits the whole chain to Nothing, which the concatenation
                    ' below treats as empty.
                    Dim strText = result.Message?.Replace(vbNewLine, vbCr).Replace(vbLf, vbCr).Split(CChar(vbCr))(0)

                    ControlFunctions.SetInfoText("Upload Mitarbeiter erfolgreich. Lohnarten nicht hochgeladen. (Grund: " & strText & ")")

                    ' The entry starts with a separator line, then the date as dd.MM.yy and the
                    ' time as HH:mm. It carries the full message, while the info text holds only
                    ' its first line.
                    Protokoll.WriteProtokoll("============================================================================================================================================" & vbNewLine & DateTime.Today.ToString("dd.MM.yy") & " (" & DateTime.Now.ToString("HH:mm") & " Uhr)" & vbNewLine & "Aktion: Upload Lohnarten." & vbNewLine & "Lohnarten nicht hochgeladen." & vbNewLine & "Grund: " & result.Message)
                    Exit Try
                End If

                Aktion = "72"
                Await ControlFunctions.Start()

            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

End Class
