' Runs the start screen of a setup program: on load it checks the Windows version, prepares
' registry entries and two trace logs, reads the command line, and works out the install mode,
' source paths and setup permission. Load calls GetAppSettingsCommandLines first, because
' GetAppSettingsInstall builds the source folders from the mstrAppPath field it fills. The shared
' AppSettings values decide which buttons stay visible, or which message replaces them. The
' new-install and update buttons both hand over to ShowMainForm, which opens the main dialog
' modally. A valid support code typed into the text box enables those buttons.
Option Explicit On
Option Strict On

Imports Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs
Imports System.ComponentModel
Imports System.IO

Friend Class frmStart

    ''' <summary>
    ''' Setup source folder, always stored with exactly one trailing backslash;
    ''' GetAppSettingsInstall reads it, so it must be set first.
    ''' </summary>
    Private mstrAppPath As String = ""

    Private Sub Evt_cmdAbbrechen_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdAbbrechen.Click
        Me.Close()
    End Sub

    Private Sub Evt_cmdNeu_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdNeu.Click
        Dim vstrProgPfad As String = ""
        Try
            ' Only an Update mode is switched to a basic install; other modes, such as an
            ' additional workstation, are kept when the main form opens.
            If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update Then AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Grundinstallation
            ShowMainForm(vstrProgPfad)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Evt_cmdUpdate_Click(eventSender As Object, eventArgs As EventArgs) Handles cmdUpdate.Click
        Dim vstrProgPfad As String = ""
        Try
            ' Forces Update mode whatever GetAppSettingsInstall chose, before the main form reads
            ' the shared settings.
            AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update
            ShowMainForm(vstrProgPfad)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Each failing check either ends the program or leaves the form showing a message in lblInfo,
    ''' so every later step may assume the earlier ones passed.
    ''' </summary>
    Private Sub Evt_frmStart_Load(eventSender As Object, eventArgs As EventArgs) Handles MyBase.Load

        Dim strOSVersion As String = ""
        Dim blnPruefeSetup As Boolean = False
        Dim blnRegKeysOK As Boolean = False
        Dim strRegKeysOK As String = ""
        Try
            Me.lblTitel.Text = "Calvario Software " & AppSettings.AktuellesJahr.ToString
            strOSVersion = OSVersionHelper.GetWindowsVersion
            ' Major version 6 and above continue; anything lower shows the message and End stops
            ' the whole process at once, without closing forms normally.
            If OSVersionHelper.GetWindowsMajorVersion < 6 Then
                MsgBox("Setup kann nicht ausgeführt werden." & vbCrLf & _
                       "Ihr Betriebssystem ist nicht mit der Velvelor-Version ab 2013 kompatibel." & vbCrLf & _
                       strOSVersion & vbCrLf & _
                       "Bitte wenden Sie sich an Ihren Lieferanten oder an:" & vbCrLf & _
                       "Calvario Softwareentwicklung GmbH" & vbCrLf & _
                       "Telefon: 01234/567890" & vbCrLf & _
                       "Fax: 01234/567891", MsgBoxStyle.Critical, "Velvelor starten")
                End
            End If

            ' Returns whether the keys could be set; blnPruefeSetup comes back True when a restart
            ' is needed, and strRegKeysOK names the keys that failed.
            blnRegKeysOK = HelperFunctionsSetup.SetzeRegistryEintraegeVorStart(blnPruefeSetup, strRegKeysOK)
            ' The restart case is tested first, so it wins even when the keys also failed.
            If blnPruefeSetup Then
                MsgBox("Sie müssen den PC neu starten, um das Setup durchführen zu können." & vbCrLf & _
                       "Starten Sie danach das Setup erneut", MsgBoxStyle.OkOnly, "Setup erfordert Neu-Start")
                ' Application.Exit does not leave this handler, so the handler returns here
                ' explicitly.
                Application.Exit()
                Exit Sub
            ElseIf blnRegKeysOK = False Then
                MsgBox("Sie können das Setup nicht ausführen." & vbCrLf & _
                       "Folgende RegKeys konnten nicht gesetzt werden: " & strRegKeysOK & vbCrLf & _
                       "Bitte wenden Sie sich an Ihren Lieferanten oder an:" & vbCrLf & _
                       "Calvario Softwareentwicklung GmbH" & vbCrLf & _
                       "Telefon: 01234/567890" & vbCrLf & _
                       "Fax: 01234/567891", MsgBoxStyle.OkOnly, "Setup")
                Application.Exit()
                Exit Sub
            End If

            ' Example: on machine PC1 with user U the file is PC1.U.SetupAppLog.svclog in the temp
            ' folder, so several users on one machine get separate logs.
            Dim vstrLogPath As String = IO.Path.Combine(PathHelper.GetTempPath, Environment.MachineName & "." & Environment.UserName & ".SetupAppLog.svclog")
            Dim vobjTraceSourceSetupAppLog As TraceSource = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", True)
            ' Each listener caps its file at 3 MB.
            Dim vobjTraceListenerSetupApp As New CdTraceListener(vstrLogPath) With {.MaxFileSizeMB = 3}
            vobjTraceSourceSetupAppLog.Listeners.Add(vobjTraceListenerSetupApp)
            Logger.AddTraceSource(vobjTraceSourceSetupAppLog, True)

            vstrLogPath = IO.Path.Combine(PathHelper.GetTempPath, Environment.MachineName & "." & Environment.UserName & ".SetupFehlerLog.svclog")
            ' The source name SetupFehlerSource is the one that later WriteEntry calls pass to
            ' send warnings into this second log.
            Dim vobjTraceSourceSetupFehlerLog As TraceSource = TraceSourceHelper.CreateTraceSource("SetupFehlerSource", "SetupFehlerSwitch", "Information", True)
            ' The variable is reused, but a new listener is created, so each source writes to its
            ' own file.
            vobjTraceListenerSetupApp = New CdTraceListener(vstrLogPath) With {.MaxFileSizeMB = 3}
            vobjTraceSourceSetupFehlerLog.Listeners.Add(vobjTraceListenerSetupApp)
            Logger.AddTraceSource(vobjTraceSourceSetupFehlerLog, False)

            ' False only when parsing threw, for example on a repeated argument name; the error
            ' has already been shown, so the form just closes.
            If GetAppSettingsCommandLines(Environment.GetCommandLineArgs) = False Then
                Me.Close()
                Exit Sub
            Else
                If GetAppSettingsInstall() Then
                    ' The update button is offered only when an existing installation was found;
                    ' otherwise only the new-install path remains.
                    If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update Then
                        Me.cmdUpdate.Visible = True
                    Else
                        Me.cmdUpdate.Visible = False
                    End If
                    ' Only the database warning status asks for extra confirmation; other
                    ' permitted statuses go straight on with the buttons as set above.
                    If AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigtJET Then
                        'Setup ist berechtigt. Hinweis ausgeben, dass die JET-DB nicht mehr unterstützt wird
                        'und User wählen lassen, ob er weiter machen will oder nicht. 
                        'Ist sowohl für Setup mit TS als auch für manuelles Setup relevant (nach Eingabe von Support-Code)
                        If MessageBox.Show("Bitte unbedingt beachten: " & vbCrLf & vbCrLf & _
                                           "Sie arbeiten mit der Microsoft-JET Datenbank" & vbCrLf & _
                                           "Schon in früheren Newslettern haben wir darauf hingewiesen, dass dieses Datenbanksystem seitens Microsoft nicht mehr unterstützt wird. " & _
                                           "Deshalb gibt es ab diesem Jahresupdate Programmteile, welche nach der Installation nicht mehr aufrufbar sind." & vbCrLf & _
                                           "Wenn Sie mit der Installation fortfahren, werden folgende Punkte in Velvelor nicht mehr funktionieren:" & vbCrLf & _
                                           "- Rechnungsausgangsbuch" & vbCrLf & _
                                           "- XRechnung: Weitergabe von digitalisierten Rechnungen" & vbCrLf & _
                                           "- Vorschau per Mail versenden (im Bereich Projekt)" & vbCrLf & _
                                           vbCrLf & vbCrLf & _
                                           "Möchten Sie dennoch die Installation fortsetzen?", "Hinweis zur Microsoft-JET Datenbank",
                                           MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.No Then
                            ' Declining hides every input, marks the setup finished and logs the
                            ' choice to the error log, then leaves the handler.
                            Me.cmdNeu.Visible = False
                            Me.cmdUpdate.Visible = False
                            Me.lblHinweis.Visible = False
                            Me.lblSupportCode.Visible = False
                            Me.txtSupportCode.Visible = False
                            Me.lblInfo.Visible = True
                            Me.lblInfo.Text = "Sie haben sich entschieden, das Setup nicht auszuführen"
                            AppSettings.Status = AppSettings.EnumSetupStatus.Fertig
                            Logger.WriteEntry("Setup-Berechtigung-JET" & vbCrLf & _
                                              "Installation fortsetzen NEIN: " & AppSettings.Status.ToString, TraceEventType.Warning, "SetupFehlerSource")

                            Exit Sub
                        Else
                            ' Accepting is logged too, with the same warning level, so both
                            ' answers can be traced.
                            Logger.WriteEntry("Setup-Berechtigung-JET" & vbCrLf & _
                                              "Installation fortsetzen JA: " & AppSettings.Status.ToString, TraceEventType.Warning, "SetupFehlerSource")
                        End If
                    End If

                Else
                    ' Failure path: all inputs are hidden and the text depends on the status that
                    ' GetAppSettingsInstall or the permission check left behind.
                    Me.cmdNeu.Visible = False
                    Me.cmdUpdate.Visible = False
                    Me.lblHinweis.Visible = False
                    Me.lblSupportCode.Visible = False
                    Me.txtSupportCode.Visible = False
                    Me.lblInfo.Visible = True
                    Select Case AppSettings.Status
                        Case AppSettings.EnumSetupStatus.SetupRegistriert
                            Me.lblInfo.Text = "Sie sind bereits für das Setup registriert." & vbCrLf & _
                                                   "Bitte warten Sie auf eine Mitteilung per Mail" & vbCrLf & _
                                                   "von Ihrem Calvario-Support und führen Sie dann das Setup erneut aus."
                        Case AppSettings.EnumSetupStatus.NeueRegistrierungWebServer
                            Me.lblInfo.Text = "Sie wurden für das Setup neu registiert." & vbCrLf & _
                                                   "Bitte warten Sie auf eine Mitteilung per Mail" & vbCrLf & _
                                                   "von Ihrem Calvario-Support und führen Sie dann das Setup erneut aus."
                        Case AppSettings.EnumSetupStatus.SetupNichtBerechtigt
                            Me.lblInfo.Text = "Sie haben keine Berechtigung das Setup auszuführen." & vbCrLf & _
                                                   "Bitte wenden Sie sich an Ihren zuständigen Calvario-Außendienst-Mitarbeiter"
                        Case AppSettings.EnumSetupStatus.KeineFirmenAdresse
                            Me.lblInfo.Text = "Bitte starten Sie das Setup neu und geben Sie Ihre Firmenadresse ein" & vbCrLf & _
                                               "Ohne Firmenadresse kann das Setup nicht ausgeführt werden"
                        Case AppSettings.EnumSetupStatus.KeinInternet
                            Me.lblInfo.Text = "Kein Internet verfügbar. Sie können das Setup derzeit nicht ausführen." & vbCrLf & _
                                                   "Bitte wenden Sie sich an Ihren Calvario-Support"
                        Case AppSettings.EnumSetupStatus.FehlerSetupPruefung
                            Me.lblInfo.Text = "Setup kann nicht ausgeführt werden. Es ist ein Fehler aufgetreten." & vbCrLf & _
                                                   "Weitere Informationen finden Sie in Ihrem Temp\CalvarioSetup-Verzeichnis"
                        ' Reached for any status not listed, including Install, which stays set
                        ' when the restore folder is missing or the installed-programs lookup
                        ' fails; only this branch also marks the setup finished.
                        Case Else
                            Me.lblInfo.Text = "Setup kann nicht ausgeführt werden, die Installationsinformationen konnten nicht gelesen werden" & vbCrLf & _
                                              "Laufwerk und Pfad für Velvelor.exe konnte nicht gefunden werden" & vbCrLf & _
                                              "oder es ist ein Fehler aufgetreten."
                            AppSettings.Status = AppSettings.EnumSetupStatus.Fertig
                    End Select
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try

    End Sub

    ''' <summary>
    ''' Making the two labels children of the background picture places them on top of it and
    ''' positions them relative to it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.lblTitel.Parent = Me.imgBackground
        Me.lblHinweis.Parent = Me.imgBackground

    End Sub

    ''' <summary>
    ''' Splits each argument at its first equals sign into name and value; an argument without one
    ''' becomes a name with an empty value. Returns True only if the whole parse ran through.
    ''' </summary>
    Private Function GetAppSettingsCommandLines(pCmdLineArgs() As String) As Boolean

        Dim blnReturn As Boolean = False
        Try
            Dim vstrAdminPfad As String = ""
            ' Names compare case-insensitively, so apppath=... and AppPath=... both match; a name
            ' given twice makes Add throw, which the handler turns into False.
            Dim vdicCmdLineArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            Dim i As Int32
            For i = 0 To pCmdLineArgs.Length - 1
                Dim arg As String = pCmdLineArgs(i)
                ' Example: "AppPath=D:\Setup" gives index 7, name "AppPath" and value "D:\Setup";
                ' any later equals signs stay in the value.
                Dim index As Int32 = arg.IndexOf("=")
                Dim name As String = If(index < 0, arg, arg.Substring(0, index))
                Dim value As String = If(index < 0, "", arg.Substring(index + 1))
                vdicCmdLineArgs.Add(name, value)
            Next

            Dim vstrAppPfad As String = ""
            ' Default is the folder of the running executable, used when no AppPath argument is
            ' given.
            vstrAppPfad = My.Application.Info.DirectoryPath
            If vdicCmdLineArgs.TryGetValue("AppPath", vstrAdminPfad) Then
                vstrAppPfad = vstrAdminPfad
            End If
            ' Trimming before appending normalises the end: "D:\Setup" and "D:\Setup\\" both
            ' become "D:\Setup\".
            mstrAppPath = vstrAppPfad.TrimEnd("\"c) & "\"
            blnReturn = True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Decides the install mode and all target and source paths, then checks the source restore
    ''' folder, the setup permission and the already installed programs. Returns True only if every
    ''' step passed; on False the caller shows a message chosen by AppSettings.Status.
    ''' </summary>
    Private Function GetAppSettingsInstall() As Boolean

        Dim blnReturn As Boolean = False
        Try
            Dim blnInstallOK As Boolean
            Dim strFehlerMeldung As String
            Dim vstrCDPfad As String

            ' Status is reset to Install here, so any early return before the permission check
            ' leaves Install for the caller to read.
            AppSettings.Status = AppSettings.EnumSetupStatus.Install

            ' The install-path helper is called twice, once for the empty test and once for the
            ' value.
            If String.IsNullOrEmpty(HelperFunctionsSetup.GetVelvelorInstallPath) Then
                AppSettings.VelvelorPfad = ""
            Else
                AppSettings.VelvelorPfad = HelperFunctionsSetup.GetVelvelorInstallPath.TrimEnd("\"c) & "\"
            End If

            ' An empty VelvelorPfad fails Directory.Exists, so a missing install path always leads
            ' to the selection dialog.
            If Not Directory.Exists(AppSettings.VelvelorPfad) Then
                vstrCDPfad = ""
                Dim vfrmVorAuswahl As New frmVorAuswahl
                vfrmVorAuswahl.ShowDialog()

                ' Select Case True takes the first checked option; if none is checked, the mode
                ' and paths set before stay unchanged.
                Select Case True
                    Case vfrmVorAuswahl.radArbeitplatz.Checked
                        AppSettings.InstallationsModus = AppSettings.EnumInstallModus.WeitererArbeitsplatz
                    Case vfrmVorAuswahl.radInstallation.Checked
                        AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Grundinstallation
                        ' A basic install chosen here leaves all target paths empty, to be filled
                        ' later.
                        AppSettings.VelvelorPfad = ""
                        AppSettings.VelvelorPfadClient = ""
                        AppSettings.VelvelorPfadRestore = ""
                        AppSettings.VelvelorPfadSetup = ""
                    Case vfrmVorAuswahl.radNotebook.Checked
                        AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Grundinstallation
                        AppSettings.VelvelorPfad = "C:\Calvario\Programme\Velvelor\"
                        AppSettings.VelvelorPfadClient = "C:\Calvario\Programme\Velvelor\Setups\Clients\"
                        AppSettings.VelvelorPfadRestore = "C:\Calvario\Programme\Velvelor\Setups\Restore\"
                        AppSettings.VelvelorPfadSetup = "C:\Calvario\Programme\Velvelor\Setups\"

                End Select
                vfrmVorAuswahl.Close()

                ' For an additional workstation the user must point to the folder holding the
                ' executable; the target and Setups subfolders are derived from it.
                If AppSettings.InstallationsModus = AppSettings.EnumInstallModus.WeitererArbeitsplatz Then
                    vstrCDPfad = PathHelper.OpenFolderBrowser("", False, "Suche Laufwerk und Pfad für Velvelor.exe")
                    If File.Exists(IO.Path.Combine(vstrCDPfad, "Velvelor.exe")) Then
                        AppSettings.InstallationsModus = AppSettings.EnumInstallModus.WeitererArbeitsplatz
                        AppSettings.VelvelorPfad = vstrCDPfad.TrimEnd("\"c) & "\"
                        ' Example: E:\Velvelor gives E:\Velvelor\Setups\Restore\.
                        AppSettings.VelvelorPfadRestore = IO.Path.Combine(vstrCDPfad.TrimEnd("\"c) & "\", "Setups\Restore\")
                        AppSettings.VelvelorPfadClient = IO.Path.Combine(vstrCDPfad.TrimEnd("\"c) & "\", "Setups\Clients\")
                        AppSettings.VelvelorPfadSetup = Path.Combine(vstrCDPfad.TrimEnd("\"c) & "\", "Setups\")
                    Else
                        '' --- wird kein CD-Pfad gefunden, kann auch keine Installation gemacht werden 
                        AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Grundinstallation
                        AppSettings.VelvelorPfad = ""
                        AppSettings.VelvelorPfadClient = ""
                        AppSettings.VelvelorPfadRestore = ""
                        AppSettings.VelvelorPfadSetup = ""
                    End If
                End If
            Else
                ' An existing install path means an update, and the Setups, Restore and Clients
                ' subfolders are derived from it the same way as above.
                AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update
                AppSettings.VelvelorPfadRestore = IO.Path.Combine(AppSettings.VelvelorPfad.TrimEnd("\"c) & "\", "Setups\Restore\")
                AppSettings.VelvelorPfadClient = IO.Path.Combine(AppSettings.VelvelorPfad.TrimEnd("\"c) & "\", "Setups\Clients\")
                AppSettings.VelvelorPfadSetup = Path.Combine(AppSettings.VelvelorPfad.TrimEnd("\"c) & "\", "Setups\")
            End If

            ' Example: with mstrAppPath "D:\Setup\" this gives D:\Setup\Clients\ and
            ' D:\Setup\Restore\; it depends on GetAppSettingsCommandLines having run first.
            AppSettings.CDPfadClients = Path.Combine(mstrAppPath, "Clients\")
            AppSettings.CDPfad = mstrAppPath.TrimEnd("\"c) & "\"
            AppSettings.CDPfadRestore = Path.Combine(mstrAppPath, "Restore\")

            ' Without the source restore folder the setup cannot start; the warning goes to the
            ' error log and to the user.
            If Directory.Exists(AppSettings.CDPfadRestore) = False Then
                Dim strMsg As String = "Der Pfad " & AppSettings.CDPfadRestore & " ist nicht vorhanden"
                Logger.WriteEntry(strMsg, TraceEventType.Warning, "SetupFehlerSource")
                MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, "Setup kann nicht gestartet werden")
                Return False
            End If

            ' The permission check may change AppSettings.Status, which Load reads afterwards to
            ' pick the warning or failure message.
            blnInstallOK = HelperTransmitter.PruefeSetupBerechtigung
            If AppSettings.Status = AppSettings.EnumSetupStatus.SchnellInstallation Then
                blnInstallOK = HelperTransmitter.PruefeSetupBerechtigung
            End If

            If blnInstallOK = False Then
                Return False
            End If

            ' Filled only once the permission is confirmed, so the restore list and installed
            ' programs are never read for a setup that cannot run.
            AppSettings.ListerAllerClientRestoreZips = HelperFunctionsSetup.GetListeAllerClientRestoreZips

            strFehlerMeldung = ""
            ' The helper reports problems through the ByRef message, not the return value; any
            ' non-empty text aborts with False.
            AppSettings.ProgrammeInstallieren = HelperFunctionsSetup.ErmittleInstallierteProgramme(AppSettings.VelvelorPfad, strFehlerMeldung)
            If Not String.IsNullOrEmpty(strFehlerMeldung) Then
                Logger.WriteEntry("Fehler beim Ermitteln der bereits installierten Programme.", TraceEventType.Warning, "SetupFehlerSource")
                MsgBox("Fehler beim Ermitteln der bereits installierten Programme." & vbCrLf & vbCrLf &
                        strFehlerMeldung, MsgBoxStyle.Critical, "Fehlermeldung")
                Return False
            End If
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try

        ' Reached only after an exception, so it is always False.
        Return blnReturn

    End Function

    ''' <summary>
    ''' The start form is hidden while the main form runs modally with it as owner; the Using block
    ''' disposes the main form when it closes.
    ''' </summary>
    Private Sub ShowMainForm(pstrProgPfad As String)
        Try
            FormHide(Me)
            Using fifrmVelvelorSetup As New frmMain
                fifrmVelvelorSetup.ShowDialog(Me)
            End Using

            ' If the main form left the status at Install, the start form closes as well; any
            ' other status brings it back so the user can choose again.
            If AppSettings.Status = AppSettings.EnumSetupStatus.Install Then
                Me.Close()
            Else
                FormAnzeigenNachHide(Me)
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Enter is turned into Tab, so focus moves on and the Leave handler checks the code.
    ''' </summary>
    Private Sub txtSupportCode_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSupportCode.KeyDown
        If e.KeyCode = Keys.Enter Then
            SendKeys.Send("{TAB}")
        End If
    End Sub

    ''' <summary>
    ''' An empty box is ignored; a wrong code only shows a notice and leaves the buttons as they
    ''' are.
    ''' </summary>
    Private Sub txtSupportCode_Leave(sender As Object, e As EventArgs) Handles txtSupportCode.Leave
        Try
            If Not String.IsNullOrEmpty(txtSupportCode.Text) Then
                'generelles Passwort und Passwort aus Eingabefeld vergleichen
                Dim gstrGeneralPwd As String = GeneralPwd.CreateGeneralPwd
                If Me.txtSupportCode.Text <> gstrGeneralPwd Then
                    MsgBox("Ungültiger Supportcode", MsgBoxStyle.Information, "Setup Berechtigung")
                Else
                    AppSettings.Status = AppSettings.EnumSetupStatus.SetupBerechtigt
                    ' The update button is enabled only if Load made it visible, which happens
                    ' only in Update mode.
                    If Me.cmdUpdate.Visible Then
                        Me.cmdUpdate.Enabled = True
                    End If
                    Me.cmdNeu.Enabled = True
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

End Class
