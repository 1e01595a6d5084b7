' Reads settings from the command line into AppSettings.Instance, opens the trace log files, and
' then runs a fixed chain of startup checks. The checks cover setup paths, the DB provider,
' program lists, installed programs, admin needs, folders, start permission and version. Most
' failed checks log to SetupFehlerSource, show a message box, call Shutdown and leave the Startup
' handler. When admin rights are needed but missing, RestartAsAdmin closes the trace sources and
' launches the same executable elevated, and this process quits. In the end the handler either
' starts the main program and exits, or takes the update branch and, after the open-program checks
' pass, leaves the application running.
Imports Common.VB.Classes.Logging
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Classes
Imports System.Threading
Imports System.Windows
Imports Diagnostics = System.Diagnostics
Imports System.Windows.Threading
Imports System.Security.Principal

Partial Public Class Application

  'SynchronizationContext von UI-Thread für asynchrone Aufrufe in VM
  'z.B. wenn der Minmax über ein event getriggert wird und das UI zurückgesetzt wird
  Public Shared ReadOnly Property UISyncContext As SynchronizationContext

  ''' <summary>
  ''' Catches exceptions raised on the UI dispatcher. OK keeps the application running; Cancel shuts
  ''' it down.
  ''' </summary>
  Private Sub Evt_Application_DispatcherUnhandledException(
    ByVal sender As Object,
    ByVal e As DispatcherUnhandledExceptionEventArgs) _
    Handles Me.DispatcherUnhandledException

    If (CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) = MessageBoxResult.Cancel) Then
      Me.Shutdown()
    End If
    ' Set on both paths, so the exception never falls through to WPF's default crash handling.
    ' Shutdown is the only way this handler ends the application.
    e.Handled = True

  End Sub

  ''' <summary>
  ''' Every failure path below calls Shutdown and then Exit Sub, so no later step runs after a
  ''' failed check. The order of the steps matters: the paths and the DB provider must be set before
  ''' the checks that read them.
  ''' </summary>
  Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

    ' Stored first, while the handler runs on the UI thread, so code elsewhere can post work back
    ' to that thread through UISyncContext.
    Application._UISyncContext = SynchronizationContext.Current

    Try
      'Kommandozeilenparameter auslesen
      'Parameter können durch Velvelor beim Neustart übergeben werden
      '--------------------------------------------------------------
      HelperFunctions.GetAppSettingsCommandLines(Environment.GetCommandLineArgs())
      ' TrimEnd stops a doubled separator: a directory of C:\App\ and one of C:\App both give
      ' C:\App\Setups\Log\.
      AppSettings.Instance.LogPfad = My.Application.Info.DirectoryPath.TrimEnd("\"c) & "\Setups\Log\"

      'Trace-Sources
      'Nur in einem Log
      '-------------------------------------------------------
      Dim LogTxt As String = AppSettings.Instance.LogPfad &
                           Environment.MachineName & "." &
                           Environment.UserName &
                           ".VelvelorStartAppLog.svclog"
      'Trace-Source
      Dim appLogSource As TraceSource = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", True)
      ' Caps the log file at 3 MB. This listener is also attached to SetupFehlerSource below, so
      ' startup and setup-error entries share one file.
      Dim listener = New CdTraceListener(LogTxt) With {.MaxFileSizeMB = 3}
      appLogSource.Listeners.Add(listener)
      ' The flag passed here is True, while the two later sources pass False.
      Logger.AddTraceSource(appLogSource, True)

      'Trace-Source
      Dim velvelorSetupFehlerSource As TraceSource = TraceSourceHelper.CreateTraceSource("SetupFehlerSource", "SetupFehlerSwitch", "Information", True)
      ' Reuses the same listener object, not a new one, so setup errors land in the StartAppLog
      ' file.
      velvelorSetupFehlerSource.Listeners.Add(listener)
      Logger.AddTraceSource(velvelorSetupFehlerSource, False)

      'NotCopied-Files-Log
      '-------------------------------------------------------
      LogTxt = AppSettings.Instance.LogPfad &
                           Environment.MachineName & "." &
                           Environment.UserName &
                           ".VelvelorStartNotCopied.svclog"
      'Trace-Source
      Dim notCopiedSource As TraceSource = TraceSourceHelper.CreateTraceSource("NotCopiedSource", "NotCopiedSwitch", "Information", True)
      ' The variable now points to a new listener for the NotCopied file. The first listener stays
      ' attached to the two earlier sources.
      listener = New CdTraceListener(LogTxt) With {.MaxFileSizeMB = 3}
      notCopiedSource.Listeners.Add(listener)
      Logger.AddTraceSource(notCopiedSource, False)

      'PfadMgr
      'Setup-Pfade als Laufwerksbuchstabe ermitteln
      '------------------------------------------------
      Dim strError As String = String.Empty
      ' strError is filled by the helper, and non-empty text marks failure. Each later helper call
      ' is checked the same way.
      HelperFunctions.SetupPfadeErmitteln(strError)
      If Not String.IsNullOrEmpty(strError) Then
        Logger.WriteEntry("Die Setup-Pfade konnten nicht ermittelt werden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
               "Die Setup-Pfade konnten nicht ermittelt werden." & vbNewLine &
               strError, MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      'Immer aktuellen DbProvider setzen
      'Hier setzen, damit PfadMgr über die Setup-Pfade des aktuellen DbProviders verfügt
      'Wenn Velvelor über eine Velvelor-Verknüpfung gestartet wird, wird der zuletzt benutzte DbProvider ermittelt
      '--------------------------------------------------------------------------------
      AppSettings.Instance.DbProvider = HelperFunctions.GetDbProvider(AppSettings.Instance.VelvelorPfadNetz)

      'Liste aller Programme speichern
      '---------------------------------------
      AppSettings.Instance.ListeAllerCodexProgramme = HelperFunctions.GetListeAllerCodexProgramme()

      'Liste aller registrierten Programme
      'und deren Pfade merken in AppSettings
      '-----------------------------------------------------------------
      AppSettings.Instance.ListeAllerRegistryProgrammEintraege = HelperFunctions.GetListeAllerRegistryProgrammEintraege()

      'Pruefen, welche Programme installiert sind
      '-------------------------------------------
      AppSettings.Instance.ProgrammeInstalliert = HelperFunctions.ErmittleInstallierteProgramme(AppSettings.Instance.VelvelorPfadNetzSetup, strError)
      ' Without the list of installed programs the admin check below has no input, so startup
      ' stops here.
      If Not String.IsNullOrEmpty(strError) Then
        Logger.WriteEntry("Die installierten Programme konnten nicht ermittelt werden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
               "Die installierten Programme konnten nicht ermittelt werden." & vbNewLine &
               strError, MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      'Pruefen, ob Administrator-Rechte erforderlich sind:
      '-------------------------------------------------------------------------------
      Dim AdminRechteErforderlich As Boolean = HelperFunctions.PruefeAdminRechteErforderlich(
        AppSettings.Instance.ProgrammeInstalliert,
        AppSettings.Instance.ListeAllerRegistryProgrammEintraege,
        AppSettings.Instance.VelvelorPfadNetzRestore,
        AppSettings.Instance.VelvelorPfadLokal,
        AppSettings.Instance.VelvelorPfadNetz,
        AppSettings.Instance.DbProvider,
        AppSettings.Instance.AppPathOfCaller,
        AppSettings.Instance.RestartedAsAdmin,
        strError)
      ' Unlike the other checks, an error here only shows a warning. Startup goes on with whatever
      ' AdminRechteErforderlich was returned.
      If Not String.IsNullOrEmpty(strError) Then
        Logger.WriteEntry("Fehler beim Prüfen, ob Administrator-Rechte erforderlich sind.", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Prüfen, ob Administrator-Rechte erforderlich sind." &
             vbNewLine & "Eventuell kann Velvelor nicht ordnungsgemäß gestartet werden", MsgBoxStyle.OkOnly, "Fehlermeldung")
      End If


      ' Registry entries must be written before reinstalling. That needs an elevated process, so a
      ' non-elevated one relaunches or quits.
      If AdminRechteErforderlich Then

        If ProcessHelper.HasCurrentProgramAdminRights = False Then
          'Setzen der Registry-Keys wird nicht klappen
          'Vor Neustart von Velvelor erst alle Objekte schließen, da Benutzerverwaltung
          'und damit der Anmeldevorgang noch nicht ausgeführt wurde
          'und immer noch der Mutex für das erste Neustart-Programm besetzt sein kann
          Dim AdminRestartSucceeded As Boolean = False
          ' RestartedAsAdmin is True only in a copy started by RestartAsAdmin. Skipping the
          ' relaunch there keeps an instance that is still not elevated from starting itself again
          ' and again.
          If AppSettings.Instance.RestartedAsAdmin = False Then
            'Erst mal alles schließen (alle noch offenen SingleInstance-Objekte)
            '------------------------------------------------------------------------------
            Logger.CloseTraceSources()
            'Velvelor-Neustart und Update als Admin
            '----------------------------------------------
            AdminRestartSucceeded = RestartAsAdmin()
          End If
          ' The hint appears both when the relaunch failed and when this is already the relaunched
          ' copy without rights.
          If AdminRestartSucceeded = False Then
            MsgBox("Bitte starten Sie Velvelor als Administrator, damit das Velvelor-Update ausgeführt werden kann.", MsgBoxStyle.Information, "Velvelor-Update")
          End If
          ' Quits even after a successful relaunch; the elevated copy continues the work.
          Application.Current.Shutdown()
          Exit Sub
        End If

        'Setze alle Regitry-Einträge, die vor einem Neustart gesetzt werden sollen
        'Wird bspw. beim Ersetzen des RestoreService benötigt
        '------------------------------------------------------------------------------------
        Dim Reboot = False
        Dim RegKeyNotSet As String = ""
        ' Reboot and RegKeyNotSet are output values. The return value reports whether all keys
        ' were set.
        Dim SetzeRegistryEintraege = HelperFunctions.SetzeRegistryEintraegeVorNeuInstallation(Reboot, RegKeyNotSet)
        ' A pending reboot is checked first, so it wins over a False return value.
        If Reboot Then
          RegKeyNotSet = "PC-Neustarten nach Setzen Reg-Einträge"
          Logger.WriteEntry(RegKeyNotSet, Diagnostics.TraceEventType.Information, "SetupFehlerSource")
          MsgBox("Sie müssen den PC neu starten, um die Installation durchführen zu können." & vbNewLine &
                   "Starten Sie danach das Setup erneut", MsgBoxStyle.OkOnly, "Setup erfordert Neu-Start")
          Application.Current.Shutdown()
          Exit Sub

        ElseIf SetzeRegistryEintraege = False Then
          RegKeyNotSet = "Reg-Keys konnten nicht gesetzt werden"
          Logger.WriteEntry(RegKeyNotSet, Diagnostics.TraceEventType.Information, "SetupFehlerSource")
          MsgBox("Sie können die Installation nicht ausführen." & vbNewLine &
               "Folgende RegKeys konnten nicht gesetzt werden: " & RegKeyNotSet & vbNewLine &
               "Bitte wenden Sie sich an Ihren Lieferanten oder an:" & vbNewLine &
               "Musterfirma AG" & vbNewLine &
               "Telefon: 01234/567890" & vbNewLine &
               "Fax: 01234/567899", MsgBoxStyle.OkOnly, "Setup")
          Application.Current.Shutdown()
          Exit Sub
        End If
      End If

      'Pfade mit Laufwerksbuchstaben: mssql
      '--------------------------------------------
      If System.IO.Directory.Exists(AppSettings.Instance.VelvelorPfadNetz) = False Then
        ' A missing network path is reported as 'not installed yet'.
        Logger.WriteEntry("Velvelor-Pfad Netz nicht vorhanden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
             "Velvelor wurde noch nicht installiert." & vbNewLine &
             "Bitte führen Sie zunächst das Setup-Programm aus oder wenden Sie sich an die Musterfirma-Kundenbetreuung unter Telefon: 01234-567890",
             MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      'Existiert Verzeichnis \Velvelor auf lokalem Laufwerk?
      '-----------------------------------------------------
      If System.IO.Directory.Exists(AppSettings.Instance.VelvelorPfadLokal) = False Then
        'Verzeichnis nicht vorhanden: Verzeichnis anlegen
        'Verzeichnis lokal anlegen
        If FileHelper.CreateDirectory(AppSettings.Instance.VelvelorPfadLokal) = False Then
          'Verzeichnis lokal anlegen
          Logger.WriteEntry("Velvelor-Pfad lokal konnte nicht angelegt werden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
          ' Without the local folder nothing can be copied, so startup stops.
          MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
                 "Verzeichnis konnte nicht angelegt werden." & vbNewLine &
                 vbNewLine &
                 AppSettings.Instance.VelvelorPfadLokal, MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
          Application.Current.Shutdown()
          Exit Sub
        End If
        'Lokales Verzeichnis vorhanden
        If ProcessHelper.HasCurrentProgramAdminRights = False Then
          ' A freshly created local folder leads into the same relaunch-or-quit path as the admin
          ' branch. A first run without elevation therefore always ends this process.
          Dim AdminRestartSucceeded As Boolean = False
          If AppSettings.Instance.RestartedAsAdmin = False Then
            'Erst mal alles schließen (alle noch offenen SingleInstance-Objekte)
            '------------------------------------------------------------------------------
            Logger.CloseTraceSources()
            'Velvelor-Neustart und Update als Admin
            '----------------------------------------------
            AdminRestartSucceeded = RestartAsAdmin()
          End If
          If AdminRestartSucceeded = False Then
            MsgBox("Bitte starten Sie Velvelor als Administrator, damit das Velvelor-Update ausgeführt werden kann.", MsgBoxStyle.Information, "Velvelor-Update")
          End If
          Application.Current.Shutdown()
          Exit Sub
        End If
      End If

      'PfadMgr: alle Velvelor-Ordner für BenutzerGruppe = authenticated users
      '                                        PermissionenRechte = Change
      'Benötigt Zugriff u.a. auf Programmteile, die hier umkopiert (aktualisiert) werden
      '---------------------------------------------------------------------------------------------------------------------
      If ProcessHelper.HasCurrentProgramAdminRights Then
        ' Called only when elevated. Otherwise the folders keep their current permissions and
        ' startup continues.
        HelperFunctions.SetFolderPermission()
      End If

      'Prüfen, ob Velvelor-Start durch Administrator erlaubt ist
      '---------------------------------------------------------
      Dim bolStartErlaubt As Boolean = HelperFunctions.PruefeStartErlaubnis(strError)
      ' Failing to run the check and being refused are separate cases: non-empty strError means
      ' the check itself failed, while False at the next test means start was refused.
      If Not String.IsNullOrEmpty(strError) Then
        Logger.WriteEntry("Velvelor-Starterlaubnis konnte nicht geprüft werden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
               "Fehler beim Überprüfen der Velvelor-Starterlaubnis." &
               strError, MsgBoxStyle.OkOnly, "Velvelor-StartErlaubnis Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      If bolStartErlaubt = False Then
        MsgBox("Velvelor kann nicht gestartet werden" & vbNewLine &
               "Bitte überprüfen Sie Ihre Pfade und Verknüpfungen zu Velvelor." & vbNewLine &
               "oder wenden Sie sich an Musterfirma-Support", MsgBoxStyle.OkOnly, "Velvelor-StartErlaubnis Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      'Prüfen, ob neue Version verfügbar ist
      '--------------------------------------
      Dim VersionsVergleichsPruefung As Boolean = HelperFunctions.PruefeNeueVersionenVorhanden(strError)
      ' VersionsVergleichsPruefung is True when a newer version exists, which sends startup into
      ' the update branch below.
      If Not String.IsNullOrEmpty(strError) Then
        Logger.WriteEntry("Velvelor-Version konnte nicht geprüft werden", Diagnostics.TraceEventType.Information, "SetupFehlerSource")
        MsgBox("Fehler beim Starten von Velvelor" & vbNewLine &
               "Fehler beim Überprüfen der Velvelor-Version." &
               strError, MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
        Application.Current.Shutdown()
        Exit Sub
      End If

      ' A normal start happens only when no admin step is needed, no new version exists and
      ' VelvelorNichtStarten is not set. Any of these leads to the update branch.
      If Not (AdminRechteErforderlich Or
              VersionsVergleichsPruefung Or
              AppSettings.Instance.VelvelorNichtStarten) Then
        'NormalerStart, kein Update
        '------------------------------
        strError = ""
        ' strError is cleared here because the helper reports launch failures through it.
        HelperFunctions.StarteVelvelor(strError)
        If Not String.IsNullOrEmpty(strError) Then
          'Velvelor konnte nicht gestartet werden
          MsgBox("Velvelor konnte nicht gestartet werden" & vbNewLine & strError, MsgBoxStyle.OkOnly, "Velvelor-Starten Fehler")
        End If
        ' After a successful launch this process exits. If the launch failed, the message was
        ' shown and the handler ends without Shutdown, so the application stays running.
        If String.IsNullOrEmpty(strError) Then
          Application.Current.Shutdown()
          Exit Sub
        End If
      Else
        'Velvelor-Update-Vorgang
        '-------------------------

        'Prüfen, ob kein Office-Prog offen ist
        '--------------------------------------------
        Dim ProgNamen As String = String.Empty
        ' Non-empty ProgNamen means at least one such program is open, and its text is used
        ' directly as the message.
        HelperFunctions.PruefeOfficeProgrammeOffen(ProgNamen)
        If Not String.IsNullOrEmpty(ProgNamen) Then
          MsgBox(ProgNamen, MsgBoxStyle.Information, "Umkopieren neuer Velvelor-Komponenten nicht möglich")
          Application.Current.Shutdown()
          Exit Sub
        End If

        'Prüfen: Ist ein Programm noch offen
        '-------------------------------------------------
        Dim OffeneProgramme As List(Of String) = AppSettings.Instance.ListeAllerCodexProgramme.Where(Function(prog) ProcessHelper.IsProcessRunning(prog)).ToList()
        ' Example: if two of the listed programs are running, ProgNamen becomes "A,B" and the user
        ' is asked about both.
        If OffeneProgramme.Count > 0 Then
          'Programm noch offen
          '-------------------------
          ProgNamen = String.Join(",", OffeneProgramme.ToArray())
          Dim MB = MsgBox("Sollen folgende Programme automatisch geschlossen werden, damit alle von Musterfirma-Software benötigten Dateien umkopiert werden können?" & vbNewLine & ProgNamen, MsgBoxStyle.YesNo, "Umkopieren neuer Velvelor-Komponenten nicht möglich")

          ' No quits. Yes only lets the handler finish, and this method does not close those
          ' programs itself.
          If MB = MsgBoxResult.No Then
            Application.Current.Shutdown()
            Exit Sub
          End If
        End If
      End If

    Catch ex As Exception
      ' Any exception during startup shows an error box and is logged with an empty source name;
      ' then the application quits.
      CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), Diagnostics.TraceEventType.Information, "")
      Application.Current.Shutdown()
    End Try
  End Sub

  ''' <summary>
  ''' Starts the same executable again, elevated, and returns True when StartProcess left strError
  ''' empty.
  ''' </summary>
  Private Function RestartAsAdmin() As Boolean

    ' The trailing backslash is trimmed because a path such as "C:\App\" would have its closing
    ' quote escaped by Windows command-line parsing. A Nothing path becomes empty text inside the
    ' quotes.
    Dim appPath = AppSettings.Instance.AppPath?.TrimEnd(CChar("\"))
    Dim appPathOfCaller = AppSettings.Instance.VelvelorPfadNetz?.TrimEnd(CChar("\"))

    ' RestartedAsAdmin stops the new instance from restarting again. VelvelorNichtStarten is passed
    ' on so the new instance still takes the update branch.
    Dim strArgs As String = $"AppPath=""{appPath}"" AppPathOfCaller=""{appPathOfCaller}"" RestartedAsAdmin"
    If AppSettings.Instance.VelvelorNichtStarten = True Then
      strArgs = strArgs & " VelvelorNichtStarten"
    End If

    Dim strError As String = ""
    Dim intExitCode As Integer = 0

    ' Location of the entry assembly, i.e. the running executable, so the relaunch runs the same
    ' program.
    Dim AppLocation = System.Reflection.Assembly.GetEntryAssembly().Location()
    ProcessHelper.StartProcess(AppLocation, strArgs, False, intExitCode, strError, ProcessWindowStyle.Normal, 0, True)
    If String.IsNullOrEmpty(strError) Then
      Return True
    Else
      Return False
    End If

  End Function

End Class
