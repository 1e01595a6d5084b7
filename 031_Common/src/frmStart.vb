' Imports documents from a folder-based archive into a document-management interface. The archive
' holds one folder per area, each with one subfolder per address number, and the form may only be
' used by BenutzerNr 999. Load reads Key=Value command-line arguments, the install path from the
' registry and the SQL connection from calsavex.ini into one AppSettings object, ends the process
' when a start check fails, and then fills the form; with AutoStart the import runs straight from
' Shown. DokumenteImportieren turns the ticked areas and categories into a filtered folder list,
' stores an import-history entry and calls InArchivEinfuegen for each folder, which hands files to
' DokumentImportierer methods according to the subfolder they lie in. btnStart.Enabled doubles as
' the "import running" flag for the cancel button and the Closing handler, and
' Application.DoEvents in the file loop keeps both responsive while the import runs on the UI
' thread.
Imports System.ComponentModel
Imports System.IO
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Data.Entities
Imports Common.VB.Dialogs

Public Class frmStart
    ''' <summary>
    ''' Assigned in Load only after VelvelorPathServer has been found; until then it is Nothing.
    ''' </summary>
    Private _AppSettings As Classes.AppSettings = Nothing
    ''' <summary>
    ''' Cancel request raised by Evt_btnAbbrechen_Click and polled by DokumenteImportieren at the
    ''' start of each folder, where it ends the run with a Benutzer-Abbruch history entry.
    ''' </summary>
    Private _ImportAbbrechen As Boolean = False
    ''' <summary>
    ''' Created on the first address search from the DataAccess and theme in _AppSettings and reused
    ''' for every later search.
    ''' </summary>
    Private _SuchMaskenService As Classes.SuchMaskenService = Nothing

    Private Sub Evt_btnAbbrechen_Click(sender As Object, e As EventArgs) Handles btnAbbrechen.Click
        ' btnStart is disabled exactly for the span of DokumenteImportieren, so this is the
        ' running-import test; outside an import the button does nothing. The click is only
        ' processed mid-import because InArchivEinfuegen pumps messages with Application.DoEvents.
        If Not btnStart.Enabled AndAlso
                MessageBox.Show("Möchten Sie den laufenden Import-Vorgang wirklich abbrechen?" & vbCrLf & vbCrLf &
                                "Dies kann zu Dokument-Verdoppelungen bei einem erneuten Import führen.",
                                "Import-Vorgang abbrechen?", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
            ' The flag is read between folders, so the folder that is running when the user
            ' confirms is still imported completely.
            _ImportAbbrechen = True
        End If
    End Sub

    ''' <summary>
    ''' Starts the separate settings program found next to this executable and hands it the
    ''' connection as typed in the text boxes, which can differ from _AppSettings.DataAccess until
    ''' Start copies the boxes over.
    ''' </summary>
    Private Sub Evt_btnEinstellungen_Click(sender As Object, e As EventArgs) Handles btnEinstellungen.Click
        Dim strExeName As String = "WinArchivDMSSettings.exe"
        Dim strExePath As String = Path.Combine(Application.StartupPath, strExeName)
        ' A missing program is reported and nothing is started.
        If Not File.Exists(strExePath) Then
            '' exe-Datei nicht gefunden
            CdMsgBox.ShowMsg("Das Programm " & Path.GetFileNameWithoutExtension(strExeName) & " konnte auf Ihrem PC nicht gefunden werden." & vbCrLf &
                             "Dateipfad: " & Application.StartupPath,
                             "WinArchivDM-Einstellungen starten",
                             System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None)
            Return
        End If
        Dim psiUiSettings As ProcessStartInfo = Nothing
        psiUiSettings = New ProcessStartInfo()
        psiUiSettings.FileName = Path.Combine(Application.StartupPath, strExeName)
        ' Each connection value is wrapped in double quotes so a server name or password
        ' containing spaces stays one argument; only the user number is passed unquoted.
        psiUiSettings.Arguments = "SQLServer=""" & txtSQLServer.Text & """" &
                " SQLUser=""" & txtSQLUser.Text & """" &
                " SQLPasswort=""" & txtmskSQLPasswort.Text & """" &
                " BenutzerNr=" & _AppSettings.BenutzerNr.ToString()    ' Benutzer-Nummer hinzufügen!
        Dim process = New Process() With {
                    .StartInfo = psiUiSettings
                }
        ' The process is started and not awaited, so this form stays usable while the settings
        ' program runs.
        process.Start()
    End Sub

    ''' <summary>
    ''' Opens the application log kept per machine and user; the file name joins both, e.g. machine
    ''' PC01 and user user1 give PC01.user1.WinArchivDMSUpdateAppLog.svclog.
    ''' </summary>
    Private Sub Evt_btnFehlerProtokoll_Click(sender As Object, e As EventArgs) Handles btnFehlerProtokoll.Click
        Try
            ' VelvelorPathServer ends with "\", so ".." moves to its parent. For example,
            ' "C:\Apps\Prog\" gives "C:\Apps\WinArchivDMSUpdate\Log".
            Dim strLogDirectory As String = Path.GetFullPath(Path.Combine(_AppSettings.VelvelorPathServer, "..\WinArchivDMSUpdate\Log"))
            Dim strLogFileName As String = Environment.MachineName & "." & Environment.UserName & ".WinArchivDMSUpdateAppLog.svclog"
            Dim strLogFilePath As String = Path.Combine(strLogDirectory, strLogFileName)

            ' ShowSvcLogFile chooses between opening the viewer, opening the folder in Explorer,
            ' or reporting that the file does not exist yet.
            ShowSvcLogFile(strLogFilePath)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_btnImportHistorie_Click(sender As Object, e As EventArgs) Handles btnImportHistorie.Click
        Try
            ' The history dialog gets DataAccess as it currently stands, so connection edits in
            ' the text boxes only reach it after Start has copied them.
            Dim objImportHist As New frmImportHistorie(_AppSettings.DataAccess)
            objImportHist.ShowDialog()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same resolution as the error-log button, but for the Protokoll folder and the ProtokollLog
    ''' file suffix.
    ''' </summary>
    Private Sub Evt_btnLogDatei_Click(sender As Object, e As EventArgs) Handles btnLogDatei.Click
        Try
            Dim strLogDirectory As String = Path.GetFullPath(Path.Combine(_AppSettings.VelvelorPathServer, "..\WinArchivDMSUpdate\Protokoll"))
            Dim strLogFileName As String = Environment.MachineName & "." & Environment.UserName & ".WinArchivDMSUpdateProtokollLog.svclog"
            Dim strLogFilePath As String = Path.Combine(strLogDirectory, strLogFileName)

            ShowSvcLogFile(strLogFilePath)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the connection fields, runs the import, optionally starts OCR and closes the form.
    ''' DokumenteImportieren returns True only when every folder was processed, while its ByRef
    ''' argument turns True as soon as the Import-Start history entry is stored; here the return
    ''' value gates OCR and the ByRef value gates closing.
    ''' </summary>
    Private Sub Evt_btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        Try
            ' The text box values override the connection data read from calsavex.ini. This must
            ' happen before the import, because Init, DataService and the OCR arguments all read
            ' DataAccess.
            With _AppSettings.DataAccess
                .Server = txtSQLServer.Text
                .User = txtSQLUser.Text
                .Password = txtmskSQLPasswort.Text
            End With

            Dim bolErfolg As Boolean = False

            ' bolStarten receives the complete-run result and bolErfolg the started flag; go by
            ' the code, not the names.
            Dim bolStarten As Boolean = DokumenteImportieren(bolErfolg)
            If bolStarten AndAlso chkOcrTexterkennung.Checked Then
                ' The OCR program is looked up next to the running executable; if it is missing,
                ' the method returns before the Close at the end, so the form stays open.
                Dim strExe As String = Path.Combine(My.Application.Info.DirectoryPath, "WinArchivDMSReorg.exe")
                If Not File.Exists(strExe) Then
                    MessageBox.Show("Das Programm WinArchivDMSReorg konnte auf Ihrem PC nicht gefunden werden." &
                                     vbCrLf & "Dateipfad: " & Path.GetDirectoryName(strExe),
                                     "WinArchivDM-Einstellungen starten", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                End If
                ' The arguments repeat the connection the import just used, including the text-box
                ' values written into DataAccess above, each quoted like in the settings launch.
                Dim strArguments As String = $"StartAktion=OCR FirmenNr={_AppSettings.VelvelorFirmenNr} SQLServer=""{_AppSettings.DataAccess.Server}"""
                strArguments &= $" SQLUser=""{_AppSettings.DataAccess.User}"" SQLPasswort=""{_AppSettings.DataAccess.Password}"" BenutzerNr={_AppSettings.BenutzerNr}"
                ' The OCR process is started and not awaited; the form may close right after.
                Process.Start(strExe, strArguments)
            End If

            ' Closes once the import had stored its Import-Start entry, even if it later failed or
            ' was cancelled; an import that never started leaves the form open for corrections.
            If bolErfolg Then Me.Close()
        Catch ex As Exception
            ' Unexpected errors are both logged and shown, and the form stays open.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Each search button passes its area's group code to AdressNrSuche; an empty result from a
    ''' cancelled or failed search empties the number field, which does not untick the area.
    ''' </summary>
    Private Sub Evt_btnSucheArchitekt_Click(sender As Object, e As EventArgs) Handles btnSucheArchitekt.Click
        txtArchitektNr.Text = AdressNrSuche("SARCHI")
    End Sub

    Private Sub Evt_btnSucheDokumentePfad_Click(sender As Object, e As EventArgs) Handles btnSucheDokumentePfad.Click
        Try
            ' An empty result from the folder dialog leaves the current path unchanged.
            Dim strPfad As String = PathHelper.OpenFolderBrowser("", False, "Suche Velvelor-Dokumente-Pfad")

            If Not String.IsNullOrEmpty(strPfad) Then
                ' The picked folder is normalised to exactly one trailing backslash, e.g. D:\Doku
                ' and D:\Doku\ both become D:\Doku\, because DokumenteImportieren trims and
                ' re-adds it before appending area names.
                txtDokuPfad.Text = strPfad.TrimEnd("\"c) & "\"
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    Private Sub Evt_btnSucheInteressent_Click(sender As Object, e As EventArgs) Handles btnSucheInteressent.Click
        txtInteressentNr.Text = AdressNrSuche("SINTER")
    End Sub

    Private Sub Evt_btnSucheKundeNr_Click(sender As Object, e As EventArgs) Handles btnSucheKundeNr.Click
        txtKundenNr.Text = AdressNrSuche("SKUNDE")
    End Sub

    Private Sub Evt_btnSucheLieferant_Click(sender As Object, e As EventArgs) Handles btnSucheLieferant.Click
        txtLieferantNr.Text = AdressNrSuche("SLIEFE")
    End Sub

    Private Sub Evt_btnSucheMitarbeiter_Click(sender As Object, e As EventArgs) Handles btnSucheMitarbeiter.Click
    End Sub

    Private Sub Evt_btnSucheSonstige_Click(sender As Object, e As EventArgs) Handles btnSucheSonstige.Click
        txtSonstigeNr.Text = AdressNrSuche("SADRES")
    End Sub

    Private Sub Evt_btnSucheVelvelorPFad_Click(sender As Object, e As EventArgs) Handles btnSucheVelvelorPFad.Click
        Try
            ' Same picker and normalisation as the documents path.
            Dim strPfad As String = PathHelper.OpenFolderBrowser("", False, "Suche Velvelor-Pfad ")

            If Not String.IsNullOrEmpty(strPfad) Then
                txtVelvelorPfad.Text = strPfad.TrimEnd("\"c) & "\"
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
        End Try
    End Sub

    ''' <summary>
    ''' Copies the master state to all six area boxes; each unticked area box then clears its number
    ''' field through its own CheckedChanged handler.
    ''' </summary>
    Private Sub Evt_chkAlleBereiche_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlleBereiche.CheckedChanged
        Try
            chkKunden.Checked = chkAlleBereiche.Checked
            chkInteressenten.Checked = chkAlleBereiche.Checked
            chkLieferanten.Checked = chkAlleBereiche.Checked
            chkArchitekten.Checked = chkAlleBereiche.Checked
            chkSonstige.Checked = chkAlleBereiche.Checked
            chkMitarbeiter.Checked = chkAlleBereiche.Checked
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the master state to all thirteen category boxes, whose codes GetKategorienAuswahl
    ''' builds.
    ''' </summary>
    Private Sub Evt_chkAlleKategorien_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlleKategorien.CheckedChanged
        Try
            chkProjektÜbersicht.Checked = chkAlleKategorien.Checked
            chkNotiz.Checked = chkAlleKategorien.Checked
            chkTelefonnotiz.Checked = chkAlleKategorien.Checked
            chkSprachnotiz.Checked = chkAlleKategorien.Checked
            chkOPMahnung.Checked = chkAlleKategorien.Checked
            chkBild.Checked = chkAlleKategorien.Checked
            chkMail.Checked = chkAlleKategorien.Checked
            chkBrief.Checked = chkAlleKategorien.Checked
            chkBautagebuch.Checked = chkAlleKategorien.Checked
            chkDokuApp.Checked = chkAlleKategorien.Checked
            chkEingangsrechnungen.Checked = chkAlleKategorien.Checked
            chkEigeneKategorien.Checked = chkAlleKategorien.Checked
            chkVorlagen.Checked = chkAlleKategorien.Checked
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Unticking an area drops its single-address filter, so ticking it again imports every address
    ''' folder of that area; the TextChanged handlers do the reverse and tick the area when a number
    ''' is typed.
    ''' </summary>
    Private Sub Evt_chkArchitekten_CheckedChanged(sender As Object, e As EventArgs) Handles chkArchitekten.CheckedChanged
        Try
            If Not chkArchitekten.Checked Then txtArchitektNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_chkInteressenten_CheckedChanged(sender As Object, e As EventArgs) Handles chkInteressenten.CheckedChanged
        Try
            If Not chkInteressenten.Checked Then txtInteressentNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_chkKunden_CheckedChanged(sender As Object, e As EventArgs) Handles chkKunden.CheckedChanged
        Try
            If Not chkKunden.Checked Then txtKundenNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_chkLieferanten_CheckedChanged(sender As Object, e As EventArgs) Handles chkLieferanten.CheckedChanged
        Try
            If Not chkLieferanten.Checked Then txtLieferantNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Mitarbeiter is the area whose address kind in DokumenteImportieren has two letters, MA.
    ''' </summary>
    Private Sub Evt_chkMitarbeiter_CheckedChanged(sender As Object, e As EventArgs) Handles chkMitarbeiter.CheckedChanged
        Try
            If Not chkMitarbeiter.Checked Then txtMitarbeiterNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Guards against re-entry: setting Checked inside this handler raises CheckedChanged again,
    ''' and the Static flag makes that nested call return at once.
    ''' </summary>
    Private Sub Evt_chkOrdnerAnlegen_CheckedChanged(sender As Object, e As EventArgs) Handles chkOrdnerAnlegen.CheckedChanged
        Static s_blnInAendern As Boolean = False
        If s_blnInAendern Then Exit Sub

        s_blnInAendern = True
        Try
            ' An untick is first reverted so the box stays ticked unless the user confirms; only a
            ' Yes answer unticks it, and with the guard still set that assignment raises no second
            ' prompt.
            If Not chkOrdnerAnlegen.Checked Then
                chkOrdnerAnlegen.Checked = True

                If MessageBox.Show("Möchten Sie wirklich keine Ordner anlegen?",
                                   "Nachfrage", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    chkOrdnerAnlegen.Checked = False
                End If
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
        ' Reset after the Try so the guard is cleared even when an exception was shown by the
        ' Catch.
        s_blnInAendern = False
    End Sub


    Private Sub Evt_chkSonstige_CheckedChanged(sender As Object, e As EventArgs) Handles chkSonstige.CheckedChanged
        Try
            If Not chkSonstige.Checked Then txtSonstigeNr.Text = ""
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps DataAccess.FirmenNr equal to the selected company's RecordNr for later DataService
    ''' calls. It also fires while Load assigns DataSource and SelectedItem.
    ''' </summary>
    Private Sub Evt_cmbFirma_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbFirma.SelectedIndexChanged
        Try
            Dim objFirma As VelvelorFirma = TryCast(cmbFirma.SelectedItem, VelvelorFirma)
            ' A Nothing selection, e.g. after selecting a number that is not in the list, leaves
            ' the previous FirmenNr in place.
            If Not IsNothing(objFirma) Then _AppSettings.DataAccess.FirmenNr = objFirma.RecordNr
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' A user change of the start date turns on the lower bound; the date part of Value later
    ''' becomes UebernahmeAb.
    ''' </summary>
    Private Sub Evt_dtpUebernahmeAb_ValueChanged(sender As Object, e As EventArgs)
        chkAbZeitraum.Checked = True
    End Sub

    ''' <summary>
    ''' Likewise for the end date and UebernahmeBis.
    ''' </summary>
    Private Sub Evt_dtpUebernahmeBis_ValueChanged(sender As Object, e As EventArgs)
        chkBisZeitraum.Checked = True
    End Sub

    ''' <summary>
    ''' Any property change of the shared ProgressViewModel refreshes both the file label and the
    ''' file bar; ProgressPercent has to lie within the bar's range, since ProgressBar.Value throws
    ''' otherwise.
    ''' </summary>
    Private Sub Evt_FileProgressVM_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        Dim objVM As ProgressViewModel = TryCast(sender, ProgressViewModel)
        If Not IsNothing(objVM) Then
            lblFileProgress.Text = objVM.ProgressMsg1
            progBarFileProgress.Value = objVM.ProgressPercent
        End If
    End Sub

    ''' <summary>
    ''' Blocks closing while an import runs. The Finally in DokumenteImportieren enables btnStart
    ''' again before Start or Shown call Close, so their own closes pass.
    ''' </summary>
    Private Sub Evt_frmStart_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If Not btnStart.Enabled Then
            MessageBox.Show("Bitte warten Sie, bis der Import-Vorgang abgeschlossen ist.",
                            "Import-Vorgang läuft...", MessageBoxButtons.OK, MessageBoxIcon.Information)

            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Each start check ends the whole process with End, so later code can rely on command-line
    ''' arguments, the local program folder, a found install path and, when required, a license and
    ''' user number 999.
    ''' </summary>
    Private Sub Evt_frmStart_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Skip(1) drops the executable path that GetCommandLineArgs puts first; at least one
            ' real argument is required.
            Dim strCmdLineArgs = Environment.GetCommandLineArgs.Skip(1).ToArray()
            If strCmdLineArgs.Count = 0 Then
                MessageBox.Show("Dieses Programm kann nicht direkt im Explorer gestartet werden." & vbCrLf & vbCrLf &
                                "Bitte starten Sie das Programm über die Velvelor-Konfiguration.",
                                "WinArchivDMSUpdate - Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End
            End If

            '' Fehlermeldung, wenn WinArchivDMS nicht installiert ist
            If Not Directory.Exists("C:\ProgramData\Codex\Client\WinArchivDMS") Then
                CdMsgBox.ShowMsg("Der Pfad zu WinArchivDMS konnte nicht gefunden werden, bitte installieren Sie erst WinArchivDMS",
                                 "WinArchivDMS nicht installiert",
                                 System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None)
                End
            End If

            ' GetAppSettings also loads the license, so the license flags are known before the
            ' checks below.
            Dim objAppSettings As Classes.AppSettings = GetAppSettings(strCmdLineArgs)
            ' Like the checks around it, this one ends the process.
            If String.IsNullOrEmpty(objAppSettings.VelvelorPathServer) Then
                MessageBox.Show("Velvelor konnte nicht gefunden werden. Bitte überprüfen Sie die Einträge in der Registry.")
                End
            Else
                _AppSettings = objAppSettings
            End If

            ' The license is enforced unless the WinArchivDMSLizenzPruefen argument was exactly 0.
            If _AppSettings.WinArchivDMSLizenzPruefen AndAlso Not _AppSettings.IsWinArchivDMSLizenziert Then
                CdMsgBox.ShowMsg("WinArchivDMS ist nicht lizenziert. Sie können das Update nicht ausführen.",
                                 "WinArchivDMS nicht lizenziert",
                                 System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.None, System.Windows.MessageBoxResult.None)
                End
            End If

            ' Only user number 999 may continue; an unreadable BenutzerNr argument becomes 0
            ' through TryParse and fails here too.
            If _AppSettings.BenutzerNr <> 999 Then
                MessageBox.Show("Dieses Programm darf nur vom Supervisor gestartet werden", "WinArchivDMSUpdate - Benutzerrechteprüfung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End
            End If

            Logger.WriteEntry("ProgrammStart", TraceEventType.Verbose, "")

            ' From here on the documents path and SQL text boxes, not _AppSettings, are what Start
            ' and the settings button read.
            txtVelvelorPfad.Text = _AppSettings.VelvelorPathServer
            txtDokuPfad.Text = _AppSettings.VelvelorDokuPath

            txtSQLServer.Text = _AppSettings.DataAccess.Server
            txtSQLUser.Text = _AppSettings.DataAccess.User
            txtmskSQLPasswort.Text = _AppSettings.DataAccess.Password

            chkOcrTexterkennung.Checked = _AppSettings.OCR

            ' The designer defaults of the area and category boxes are kept unless the command
            ' line named at least one code.
            If _AppSettings.BereichsAuswahl.Count > 0 Then
                SetBereichsAuswahl(_AppSettings.BereichsAuswahl)
            End If
            If _AppSettings.KategorienAuswahl.Count > 0 Then
                SetKategorienAuswahl(_AppSettings.KategorienAuswahl)
            End If

            Dim strError As String = ""
            Dim liFirmen As List(Of VelvelorFirma) = Classes.DataService.GetListVelvelorFirmen(_AppSettings.DataAccess, strError)
            ' The form stays open, so the SQL connection can be corrected in its fields.
            If Not String.IsNullOrEmpty(strError) Then
                Logger.WriteEntry("Die Firmen konnten nicht eingelesen werden." & vbCrLf & vbCrLf & strError, TraceEventType.Error, "")
                MessageBox.Show("Die Firmen konnten nicht eingelesen werden." & vbCrLf & strError,
                                "WinArchivDMSUpdate - Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Dim firmaNr As Integer = _AppSettings.VelvelorFirmenNr
            ' Binding the list normally selects its first company, which raises
            ' SelectedIndexChanged and writes that RecordNr into DataAccess.FirmenNr.
            cmbFirma.DataSource = liFirmen

            ' firmaNr 0 means no company was given; otherwise the matching company is selected,
            ' and a number not in the list selects nothing.
            If firmaNr <> 0 Then
                cmbFirma.SelectedItem = liFirmen.FirstOrDefault(Function(f) f.RecordNr = firmaNr)
            End If

            dtpUebernahmeAb.CustomFormat = "MMMM, yyyy"
            ' Default window: the lower bound is 1 January ten years before the current year, the
            ' upper bound is today; both stay inactive until their checkbox is ticked.
            dtpUebernahmeAb.Value = New DateTime(DateTime.Today.Year - 10, 1, 1)
            ' The handlers are attached only after the defaults are set, so these assignments do
            ' not tick chkAbZeitraum or chkBisZeitraum; only later changes do.
            AddHandler dtpUebernahmeAb.ValueChanged, AddressOf Evt_dtpUebernahmeAb_ValueChanged
            dtpUebernahmeBis.CustomFormat = "MMMM, yyyy"
            dtpUebernahmeBis.Value = DateTime.Today
            AddHandler dtpUebernahmeBis.ValueChanged, AddressOf Evt_dtpUebernahmeBis_ValueChanged

            ' Progress bars and labels stay hidden until DokumenteImportieren shows them, and its
            ' Finally hides them again.
            progBarFolderProgress.Visible = False
            lblFolderProgress.Visible = False

            progBarFileProgress.Visible = False
            lblFileProgress.Visible = False
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' With AutoStart=1 the import runs without user input as soon as the form is visible. The form
    ''' is disabled meanwhile and closed afterwards whatever the result, so OCR is not started on
    ''' this path.
    ''' </summary>
    Private Sub Evt_frmStart_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If _AppSettings.AutoStart Then
                Me.Enabled = False
                Dim bolErfolg As Boolean = False
                DokumenteImportieren(bolErfolg)
                Me.Enabled = True

                Me.Close()
            End If
        Catch ex As Exception
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtArchitektNr_TextChanged(sender As Object, e As EventArgs) Handles txtArchitektNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtArchitektNr.Text) Then
                chkArchitekten.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtInteressentNr_TextChanged(sender As Object, e As EventArgs) Handles txtInteressentNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtInteressentNr.Text) Then
                chkInteressenten.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtKundenNr_TextChanged(sender As Object, e As EventArgs) Handles txtKundenNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtKundenNr.Text) Then
                chkKunden.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtLieferantNr_TextChanged(sender As Object, e As EventArgs) Handles txtLieferantNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtLieferantNr.Text) Then
                chkLieferanten.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtMitarbeiterNr_TextChanged(sender As Object, e As EventArgs) Handles txtMitarbeiterNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtMitarbeiterNr.Text) Then
                chkMitarbeiter.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Evt_txtSonstigeNr_TextChanged(sender As Object, e As EventArgs) Handles txtSonstigeNr.TextChanged
        Try
            If Not String.IsNullOrWhiteSpace(txtSonstigeNr.Text) Then
                chkSonstige.Checked = True
            End If
        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the address search for one group code such as SKUNDE and returns the bare address
    ''' number, or an empty string on error or when nothing is chosen.
    ''' </summary>
    Private Function AdressNrSuche(pstrAdressGruppe As String) As String
        Dim strRueckgabe As String = String.Empty
        Try
            Dim strError As String = ""

            Dim objFirma As VelvelorFirma = TryCast(cmbFirma.SelectedItem, VelvelorFirma)
            ' The selected company is written to DataAccess before the search service is created
            ' or used.
            _AppSettings.DataAccess.FirmenNr = objFirma.RecordNr

            ' The service is built once and kept in _SuchMaskenService for all later searches.
            If IsNothing(_SuchMaskenService) Then
                _SuchMaskenService = New Classes.SuchMaskenService(_AppSettings.DataAccess, _AppSettings.TelerikTheme)
            End If

            '' Gesucht nach einzelnem Kunden
            Dim strAdressNr As String = _SuchMaskenService.AdressSuche(pstrAdressGruppe, strError)

            ' A search error is shown and Exit Try skips to the return with an empty result.
            If Not String.IsNullOrEmpty(strError) Then
                MessageBox.Show("Fehler bei der Adress-Suche:" & vbCrLf & strError,
                                "WinArchivDMSUpdate - Fehlermeldung",
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Try
            End If

            If Not String.IsNullOrEmpty(strAdressNr) Then
                ' Keeps the text between the first character and the first comma: K4711,Some Name
                ' gives 4711. Without a comma the Substring length becomes negative, which throws
                ' and ends in the Catch, returning an empty string.
                strAdressNr = strAdressNr.Substring(1, strAdressNr.IndexOf(",") - 1)
            End If

            strRueckgabe = strAdressNr
        Catch ex As Exception

            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
        End Try

        Return strRueckgabe
    End Function

    ''' <summary>
    ''' Runs one full import on the UI thread. Returns True only after every listed folder was
    ''' processed and Import-Ende was written; prefbolImportGestartet turns True only once
    ''' Import-Start was stored, and that decides whether a closing Benutzer-Abbruch or
    ''' Fehler-Abbruch entry has to follow.
    ''' </summary>
    Private Function DokumenteImportieren(ByRef prefbolImportGestartet As Boolean) As Boolean
        prefbolImportGestartet = False

        Dim objImportHistEintrag As Classes.ImportHistorienEintrag = Nothing
        Try
            ' Disabling btnStart marks the import as running for the cancel and Closing handlers;
            ' the Finally enables it on every exit.
            btnStart.Enabled = False

            lblFolderProgress.Text = ""
            lblFolderProgress.Visible = True

            progBarFolderProgress.Visible = True
            progBarFolderProgress.ForeColor = Color.Red

            lblFileProgress.Text = ""
            lblFileProgress.Visible = True

            progBarFileProgress.Visible = True
            progBarFileProgress.ForeColor = Color.Green

            ' A provisional 1 to 100 range until the number of folders is known.
            Classes.ProgressBarHelper.SetProgressBar(progBarFolderProgress, 1, 100, 1, 1)

            '' DokuMan-Interface-Objekt initialisieren
            Dim objDokuMan As Dokumentenmanagement.API.IDokumentenmanagement = Dokumentenmanagement.API.DokumentenmanagementFactory.Create()
            ' The interface is initialised with the connection that Start copied from the text
            ' boxes; a non-empty LastError afterwards aborts before any history entry exists.
            objDokuMan.Init(_AppSettings.DataAccess.Server, _AppSettings.DataAccess.User, _AppSettings.DataAccess.Password, "", 0, "Datenübernahme aus WinArchiv")

            ' letzten Fehler prüfen
            If Not String.IsNullOrEmpty(objDokuMan.LastError) Then
                '' Fehlermeldung
                Dim strErrMsg = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                CdMsgBox.ShowMsg(strErrMsg, "Fehlermeldung",
                                 strErrMsg & vbCrLf & vbCrLf & objDokuMan.LastError,
                                 "Details", System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
                Return False
            End If

            '' DokuMan-Interface-Objekt im App-Settings-Objekt speichern
            _AppSettings.DokuMan = objDokuMan

            '' Zeiträume einstellen
            _AppSettings.UebernahmeAb = If(Not chkAbZeitraum.Checked, CType(Nothing, Date?), dtpUebernahmeAb.Value.Date)
            ' An unticked period box stores Nothing, meaning no bound on that side; otherwise only
            ' the date part of the picker is kept. Both bounds are passed to every
            ' DokumentImportierer call.
            _AppSettings.UebernahmeBis = If(Not chkBisZeitraum.Checked, CType(Nothing, Date?), dtpUebernahmeBis.Value.Date)

            '' die eigenen Kategorien einlesen
            Dim strError = ""
            ' A failure here is only written to the protocol and the import continues; only the
            ' own-category routing in InArchivEinfuegen uses this list.
            Dim liEigeneKategorien As List(Of Classes.Data.Entities.VelvelorArchivKategorien) = Classes.DataService.GetListVelvelorArchivKategorien(_AppSettings.DataAccess, strError)
            If Not String.IsNullOrEmpty(strError) Then
                Classes.Protokoll.WriteEntry("Eigene Kategorien konnten nicht gelesen werden: " & strError, TraceEventType.Information)
            End If

            '' nur eigene Kategorien einlesen, die nicht "Eingangsrechnung" heißen, da damit die Lieferantenrechnungen eingelesen werden
            liEigeneKategorien = liEigeneKategorien.
                Where(Function(k) Trim(UCase(k.Bezeichnung)) <> "EINGANGSRECHNUNG" And Trim(UCase(k.Bezeichnung)) <> "EINGANGSRECHNUNGEN").
                ToList()

            '' Adress-Nummern einlesen
            Dim liAdressNummern As List(Of String) = Classes.DataService.GetListAdressNummern(_AppSettings.DataAccess, strError)
            ' Without the address numbers no folder can be validated, so the import stops before
            ' any history entry is written.
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Die Adress-Nummern konnten nicht eingelesen werden."
                MessageBox.Show(strMsg, "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Logger.WriteEntry(strMsg & vbCrLf & vbCrLf & strError, TraceEventType.Error, "")
                Return False
            End If

            '' Projekt- und Reparatur-Nummern einlesen
            Dim liAuftragsNummern As List(Of String) = Classes.DataService.GetListAuftragsNummern(_AppSettings.DataAccess, strError)
            ' The order numbers let InArchivEinfuegen skip project and repair subfolders with
            ' unknown numbers; without them the import stops.
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Die Projekt- und Reparatur-Nummern konnten nicht eingelesen werden."
                MessageBox.Show(strMsg, "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Logger.WriteEntry(strMsg & vbCrLf & vbCrLf & strError, TraceEventType.Error, "")
                Return False
            End If

            '' Dokumenten-Ordner einlesen: für jede Adressnummer der Lieferanten, Kunden, Interessenten einen Pfad erstellen
            Dim liDokuPfadeMitAdressNr As New List(Of String)
            ' Areas and categories are read once here, so ticking boxes during the run does not
            ' change this import's folder list or routing.
            Dim liBereichsAuswahl As List(Of Dictionary(Of String, String)) = GetBereichsAuswahl()
            Dim liKategorienAuswahl As List(Of String) = GetKategorienAuswahl()

            '' die ausgewählten Adress-Nummern der jeweiligen Bereiche einlesen
            For Each dctAuswahl As Dictionary(Of String, String) In liBereichsAuswahl
                ' Each area maps to a folder with its name under the documents path: D:\Doku\ and
                ' Kunden give D:\Doku\Kunden. A typed number narrows it to D:\Doku\Kunden\4711
                ' without checking that folder; otherwise every subfolder is taken.
                Dim strDokuPfadMitAdressNr As String = txtDokuPfad.Text.TrimEnd("\"c) & "\" & dctAuswahl("Bereich")
                ' An area whose folder is missing contributes no folders and produces no message.
                If Directory.Exists(strDokuPfadMitAdressNr) Then
                    If Not String.IsNullOrEmpty(dctAuswahl("Nr")) Then
                        '' es wurde nur eine Kunden-Nr ausgewählt --> nur diese einlesen
                        liDokuPfadeMitAdressNr.Add(strDokuPfadMitAdressNr & "\" & dctAuswahl("Nr"))
                    Else
                        '' alle Kunden-Nummern einlesen
                        liDokuPfadeMitAdressNr.AddRange(Directory.GetDirectories(strDokuPfadMitAdressNr))
                    End If
                End If
            Next


            '' übernimmt die im Quellverzeichnis vorhandenen Ordner aus der alten Archivstruktur in die DokuMan-Struktur
            Dim strAdressArtUcase As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From
                    {
                        {"Kunden", "K"}, {"Lieferanten", "L"}, {"Architekten", "A"}, {"Interessenten", "I"}, {"Sonstige", "S"}, {"Mitarbeiter", "MA"}
                    }
            Dim strPfad As String = ""
            Dim strAdressArt As String = ""
            Dim strAdressNr As String = ""

            '' Nach Archivstruktur sortieren - damit alle Komponenten mit archivstrukturen.xml arbeiten können.
            For i As Integer = liDokuPfadeMitAdressNr.Count - 1 To 0 Step -1
                strPfad = liDokuPfadeMitAdressNr(i)
                ' TrimEnd before Split keeps a trailing backslash from producing an empty last
                ' element.
                Dim arrPfad = strPfad.TrimEnd("\"c).Split("\"c)
                strAdressNr = arrPfad(arrPfad.Count - 1)
                Dim strAdressGruppe = arrPfad(arrPfad.Count - 2)
                ' The group comes from the area names of GetBereichsAuswahl, all of which are keys
                ' of strAdressArtUcase.
                strAdressArt = strAdressArtUcase(strAdressGruppe)
                '' die Adress-Nummer wird aus den Nr des jeweiligen PRJREP-Bereiches ausgewählt
                If Not liAdressNummern.Contains(strAdressArt & strAdressNr) Then
                    Dim strFolderMsg As String = "Folgender Ordner wird nicht eingelesen, weil zu Firma " & _AppSettings.VelvelorFirmenNr.ToString() & " keine entsprechende Adresse in der Datenbank vorliegt." & vbCrLf & strPfad
                    Classes.Protokoll.WriteEntry(strFolderMsg, TraceEventType.Information)
                    liDokuPfadeMitAdressNr.RemoveAt(i)
                End If
            Next

            ' The templates folder is added after the address check because it has no address
            ' number; it is imported only when category V is ticked and the folder exists.
            Dim strDruckDokuPfad As String = txtDokuPfad.Text.TrimEnd("\"c) & "\Vorlagen\DruckDokumente"
            If liKategorienAuswahl.Contains("V") AndAlso Directory.Exists(strDruckDokuPfad) Then liDokuPfadeMitAdressNr.Add(strDruckDokuPfad)

            ' Returning here leaves prefbolImportGestartet False, so the Start handler keeps the
            ' form open.
            If liDokuPfadeMitAdressNr.Count = 0 Then
                Dim strFolderMsg As String = "Kein Import durchgeführt. Die Anzahl der einzulesenden Dokumenten-Ordner betrifft 0."
                MessageBox.Show(strFolderMsg, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Classes.Protokoll.WriteEntry(strFolderMsg, TraceEventType.Information)
                Return False
            End If

            ' Timing state for the remaining-time estimate shown in the folder label.
            Dim swFolder As New Stopwatch()
            Dim iFolderIndex As Integer = 0
            Dim dblFolderTotalHours As Double = 0.0
            Dim strAvgFolderTotalRemaining As String = ""

            If liDokuPfadeMitAdressNr.Count > 0 Then
                ' From here the folder bar has one step per folder.
                Classes.ProgressBarHelper.SetProgressBar(progBarFolderProgress, 1, liDokuPfadeMitAdressNr.Count, 1, 1)
            End If

            ' One view model serves every folder; InArchivEinfuegen restarts its counters per
            ' folder and clears it in its Finally.
            Dim ProgressVM = New ProgressViewModel()
            AddHandler ProgressVM.PropertyChanged, AddressOf Evt_FileProgressVM_PropertyChanged

            '' den Import starten:
            '' Import-Historieneintrag vorbereiten, bevor mit dem archivieren begonnen wird.
            objImportHistEintrag = New Classes.ImportHistorienEintrag With
                {
                    .Aktion = "Import-Start",
                    .ImportStart = DateTime.Now,
                    .Benutzer = Environment.MachineName & "\" & Environment.UserName
                }
            ' The entry records company, period, options and readable category and area names as
            ' the form stands now, before Import-Start is stored.
            ImportHistorienEintragInitialisieren(objImportHistEintrag, objDokuMan.GetAlleKategorien())

            '' und in Import-Historie eintragen
            If Not ImportHistorienEintragHinzufuegen(objImportHistEintrag) Then Return False

            ' From here on each exit path writes a second history entry with the final Aktion.
            prefbolImportGestartet = True

            '' Dokumente hinzufügen
            For Each strLieferantKundePfad As String In liDokuPfadeMitAdressNr
                ' Each folder is timed on its own; the elapsed hours feed the running average
                ' below.
                swFolder.Restart()
                iFolderIndex += 1
                ' Counts folders still waiting after this one, e.g. the 3rd of 10 leaves 7.
                Dim iFolderRemaining As Integer = liDokuPfadeMitAdressNr.Count - iFolderIndex

                Dim arrPfad = strLieferantKundePfad.TrimEnd("\"c).Split("\"c)
                Dim strAdressOrdner As String
                Dim strAdressNr_ As String
                Dim strAdressGruppe As String
                Dim strADressGrpUcase As String
                ' The templates path carries no address, so group, number and kind are empty and
                ' InArchivEinfuegen recognises it by its path alone.
                If String.Equals(strDruckDokuPfad, strLieferantKundePfad, StringComparison.OrdinalIgnoreCase) Then
                    strAdressOrdner = "Vorlagen"
                    strAdressNr_ = ""
                    strAdressGruppe = ""
                    strADressGrpUcase = ""
                Else
                    strAdressOrdner = arrPfad(arrPfad.Count - 1)
                    strAdressNr_ = strAdressOrdner
                    strAdressGruppe = arrPfad(arrPfad.Count - 2)
                    strADressGrpUcase = strAdressArtUcase(strAdressGruppe)
                End If
                '' neue Lieferanten- / Kundennummer aufsplitten

                '' ### Achtung: Das setzt voraus, dass die Unterordner exakt mit der archivstrukturen.xml übereinstimmen!!
                lblFolderProgress.Text = "Adressgruppe: " & strAdressGruppe & vbCrLf &
                                         "Aktueller Ordner: " & strAdressOrdner & vbCrLf &
                                         "Restdauer: " & If(String.IsNullOrEmpty(strAvgFolderTotalRemaining), "Berechnung...", strAvgFolderTotalRemaining) & vbCrLf &
                                         "Verbleibende Ordner: " & iFolderRemaining.ToString()
                Classes.ProgressBarHelper.ProgressBarPerformStep(progBarFolderProgress, Me)

                ' Cancel is only honoured here, between folders, and is written to the history
                ' before returning False.
                If _ImportAbbrechen Then
                    objImportHistEintrag.Aktion = "Benutzer-Abbruch"
                    objImportHistEintrag.ImportEnde = DateTime.Now
                    ImportHistorienEintragHinzufuegen(objImportHistEintrag)

                    Dim strFolderMsg As String = "Der Import wurde durch den Benutzer abgebrochen."
                    MessageBox.Show(strFolderMsg, "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Classes.Protokoll.WriteEntry(strFolderMsg, TraceEventType.Information)
                    Return False
                End If

                '' eigentliche Dokumenten-Import-Methode aufrufen
                Classes.Protokoll.WriteEntry("Importiere Dokumente des " & strAdressGruppe & "-Ordners " & strAdressOrdner, TraceEventType.Information)

                ' A failure in one folder stops the whole import: the entry becomes
                ' Fehler-Abbruch, the message names the folder, and the method returns False
                ' without reaching the outer Catch.
                Try
                    ' chkOrdnerAnlegen is read anew for each folder, so changing it mid-run
                    ' affects the following folders.
                    InArchivEinfuegen(strAdressNr_, strADressGrpUcase, strLieferantKundePfad,
                                      liEigeneKategorien, liKategorienAuswahl, liAuftragsNummern,
                                      chkOrdnerAnlegen.Checked, ProgressVM)

                Catch ex As Exception
                    objImportHistEintrag.Aktion = "Fehler-Abbruch"
                    objImportHistEintrag.ImportEnde = DateTime.Now
                    ImportHistorienEintragHinzufuegen(objImportHistEintrag)

                    strAdressArt = "Fehler beim Import der Dokumente des " & strAdressGruppe & "-Ordners " & strAdressOrdner
                    Logger.WriteEntry(strAdressArt & vbCrLf & vbCrLf & ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
                    CdMsgBox.ShowErr(ex, strAdressArt, System.Windows.MessageBoxButton.OK)
                    Return False
                End Try

                ' The estimate is average hours per finished folder times folders left: 4 folders
                ' in 0.1 hours average 90 s, and with 6 left that is 540 s, shown as Ungefähr 9
                ' Minuten und 0 Sekunden.
                dblFolderTotalHours += swFolder.Elapsed.TotalHours
                Dim avgFolderTotal As Double = dblFolderTotalHours / iFolderIndex
                Dim tsFolderRemaining As TimeSpan = TimeSpan.FromHours(iFolderRemaining * avgFolderTotal)
                strAvgFolderTotalRemaining = "Ungefähr " & If(tsFolderRemaining.Hours > 0, tsFolderRemaining.Hours.ToString() & " Stunden und " & tsFolderRemaining.Minutes.ToString() & " Minuten",
                                             If(tsFolderRemaining.Minutes > 0, tsFolderRemaining.Minutes.ToString() & " Minuten und " & tsFolderRemaining.Seconds.ToString() & " Sekunden",
                                             tsFolderRemaining.Seconds.ToString() & " Sekunden"))
            Next

            '' den Import-Historieneintrag in der Datenbank abschließen
            objImportHistEintrag.Aktion = "Import-Ende"
            ' The same entry object is stored again with its final action and end time.
            objImportHistEintrag.ImportEnde = DateTime.Now
            ImportHistorienEintragHinzufuegen(objImportHistEintrag)

            Dim tsFolderTotal As TimeSpan = TimeSpan.FromHours(dblFolderTotalHours)
            ' Same formatting as the estimate; 1.5 hours gives 1 Stunden und 30 Minuten.
            Dim strTotalFolderTime As String = If(tsFolderTotal.Hours > 0, tsFolderTotal.Hours.ToString() & " Stunden und " & tsFolderTotal.Minutes.ToString() & " Minuten",
                                             If(tsFolderTotal.Minutes > 0, tsFolderTotal.Minutes.ToString() & " Minuten und " & tsFolderTotal.Seconds.ToString() & " Sekunden",
                                             tsFolderTotal.Seconds.ToString() & " Sekunden"))
            Classes.Protokoll.WriteEntry("Fertig" & vbCrLf & "Dauer: " & strTotalFolderTime, TraceEventType.Information)

            Return True
        Catch ex As Exception
            ' A closing entry is only written when Import-Start was stored; failures before that
            ' have no entry to close.
            If Not IsNothing(objImportHistEintrag) And prefbolImportGestartet Then
                objImportHistEintrag.Aktion = "Fehler-Abbruch"
                objImportHistEintrag.ImportEnde = DateTime.Now
                ImportHistorienEintragHinzufuegen(objImportHistEintrag)
            End If

            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Return False
        Finally
            ' Runs on every return path, including the early Returns, so the UI is restored and
            ' the Closing handler lets the form close.
            progBarFolderProgress.Visible = False
            progBarFileProgress.Visible = False
            btnStart.Enabled = True
            lblFolderProgress.Visible = False
            lblFileProgress.Visible = False
        End Try
    End Function

    ''' <summary>
    ''' Builds the settings from the command line, registry, calsavex.ini and license. Arguments are
    ''' Key=Value: FirmenNr=3 gives key FirmenNr with value 3, and a bare AutoStart gives an empty
    ''' value. Keys compare case-insensitively, and a repeated key makes Dictionary.Add throw.
    ''' </summary>
    Private Function GetAppSettings(parrCmdLineArgs As String()) As Classes.AppSettings
        '' Kommandozeilen-Argumente einlesen
        Dim dctCmdLineArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For i As Integer = 0 To parrCmdLineArgs.Length - 1
            Dim strArgument As String = parrCmdLineArgs(i)
            ' Only the first equals sign splits, so a value may itself contain one.
            Dim iPosGleich As Integer = strArgument.IndexOf("=")
            Dim strKey = If(iPosGleich < 0, strArgument, strArgument.Substring(0, iPosGleich))
            Dim strValue = If(iPosGleich < 0, "", strArgument.Substring(iPosGleich + 1))
            dctCmdLineArgs.Add(strKey, strValue)
        Next

        '' App-Settings einlesen
        Dim uiSettings As New Classes.AppSettings

        With uiSettings
            ' strValue is shared: TryGetValue sets it to Nothing for a missing key, so each test
            ' below sees Nothing rather than the previous key's value.
            Dim strValue As String = ""
            Dim strErrorMsg As String

            If dctCmdLineArgs.TryGetValue("BenutzerNr", strValue) Then
                Integer.TryParse(strValue, .BenutzerNr)
            End If

            dctCmdLineArgs.TryGetValue("Bereiche", strValue)
            ' Codes are separated by semicolons, e.g. Bereiche=K;L ticks customers and suppliers
            ' in SetBereichsAuswahl; an absent key gives an empty list.
            .BereichsAuswahl = If(String.IsNullOrEmpty(strValue), New List(Of String), strValue.Split(";"c).ToList())

            dctCmdLineArgs.TryGetValue("Kategorien", strValue)
            ' Kategorien=I50;E works the same way with the codes of GetKategorienAuswahl.
            .KategorienAuswahl = If(String.IsNullOrEmpty(strValue), New List(Of String), strValue.Split(";"c).ToList())

            '' true: Archivvorgang beim Aufrufen startet, ohne dass eine Benutzerinteraktion benötigt wird.
            dctCmdLineArgs.TryGetValue("AutoStart", strValue)
            ' Only the exact value 1 enables it; VB compares a Nothing string as empty, so a
            ' missing key gives False.
            .AutoStart = (strValue = "1")

            '' true: Texterkennung ist vorhanden und wird auch verwendet. Der Haken ist standardmäßig aktiviert. Benutzer kann deaktivieren.
            dctCmdLineArgs.TryGetValue("OCR", strValue)
            ' A missing key compares as empty, which is not 0, so the option is on unless the
            ' argument is exactly 0.
            .OCR = (strValue <> "0")

            dctCmdLineArgs.TryGetValue("WinArchivDMSLizenzPruefen", strValue)
            ' Same rule: license checking is on unless the argument is exactly 0.
            .WinArchivDMSLizenzPruefen = (strValue <> "0")

            If String.IsNullOrEmpty(GetVelvelorInstallPath()) Then
                .VelvelorPathServer = ""
            Else
                ' The path is normalized to exactly one trailing "\" because later code appends
                ' "calsavex.ini", "Dokumente\" and "Daten" without a separator.
                .VelvelorPathServer = GetVelvelorInstallPath.TrimEnd("\"c) & "\"
            End If

            Dim regCalsavexText As String = "calsavex.ini"
            Dim regCalsavexSub As String = "Version"
            Dim regDokuPathKey As String = "SQLDokuPath"

            .TelerikTheme = "Vista"
            '' Pfad zum Dokumente-Verzeichnis
            .VelvelorDokuPath = IniFileHelper.ReadFromIni(regCalsavexSub, regDokuPathKey, "", .VelvelorPathServer & regCalsavexText)
            ' Without an SQLDokuPath entry the documents folder is Dokumente under the install
            ' path, e.g. C:\Apps\Prog\ gives C:\Apps\Prog\Dokumente\.
            If String.IsNullOrEmpty(.VelvelorDokuPath) Then
                .VelvelorDokuPath = .VelvelorPathServer & "Dokumente\"
            End If

            '' Data-Access-Objekt für die Datenbankzugriffe
            Dim strSQLServer As String = ""
            Dim strSQLUser As String = ""
            Dim strSQLPassWort As String = ""
            Dim strLizMsg As String = ""
            Dim intFirmenNr As Integer = 0
            ' The company number stays 0 when the argument is missing or unreadable.
            If dctCmdLineArgs.TryGetValue("FirmenNr", strValue) Then Integer.TryParse(strValue, intFirmenNr)
            ' Server, user and password come from the Version section of calsavex.ini under the
            ' install path.
            GetSQLServerInfos(.VelvelorPathServer, strSQLServer, strSQLUser, strSQLPassWort, strErrorMsg)
            .DataAccess = New DataAccess()
            With .DataAccess
                .DatabasePath = $"{uiSettings.VelvelorPathServer}\Daten"
                .Server = strSQLServer
                .User = strSQLUser
                .Password = strSQLPassWort
                ' An empty SQLServer entry in calsavex.ini selects the Access database type.
                .DBType = If(String.IsNullOrEmpty(strSQLServer), DataAccess.EnumDBType.MSAccess, DataAccess.EnumDBType.MSSQL)
                .FirmenNr = intFirmenNr
            End With

            '' ### Folgender Code ist aus Parametrierung.frmKonfiguration.ladeLizenzDaten() übernommen
            '' Lizenzierung laden
            Dim objLizenz As LIC_Check_Interfaces.ILizenzierung = Lizenzierung.LizenzierungLaden("C:\ProgramData\Codex\Client\WinLizenzierung\", $"{uiSettings.VelvelorPathServer}Daten", strSQLServer, strSQLUser, strSQLPassWort, strLizMsg)
            ' A load failure is only logged; both license flags then keep their initial values,
            ' and the license check in Load decides whether the program may run.
            If Not String.IsNullOrEmpty(strLizMsg) Or IsNothing(objLizenz) Then
                Classes.Protokoll.WriteEntry("Fehler beim Laden der Lizenz-Informationen" & vbCrLf & strLizMsg, TraceEventType.Error)
            End If
            If Not IsNothing(objLizenz) Then
                ' Modules are read before they are queried; module 1500 sets
                ' IsWinArchivDMSLizenziert and module 500 sets IsOPLizenziert, which is passed on
                ' to the preview and supplier-invoice imports.
                objLizenz.LizenzenEinlesen()
                If Not String.IsNullOrEmpty(objLizenz.LastError) Then
                    Classes.Protokoll.WriteEntry("Fehler beim Einlesen der Lizenz-Informationen" & vbCrLf & strLizMsg, TraceEventType.Error)
                End If

                strLizMsg = ""
                If objLizenz.IstModulAktiviert(1500) Then
                    .IsWinArchivDMSLizenziert = True
                Else
                    Classes.Protokoll.WriteEntry("WinArchivDMS nicht lizenziert", TraceEventType.Information)
                End If

                strLizMsg = ""
                If objLizenz.IstModulAktiviert(500) Then
                    .IsOPLizenziert = True
                Else
                    Classes.Protokoll.WriteEntry("OP nicht lizenziert", TraceEventType.Information)
                End If
            End If
        End With

        Return uiSettings
    End Function

    ''' <summary>
    ''' Each entry has key Bereich, the area folder name that DokumenteImportieren appends to the
    ''' documents path, and key Nr, the trimmed single-address number or an empty string for every
    ''' address of that area.
    ''' </summary>
    Private Function GetBereichsAuswahl() As List(Of Dictionary(Of String, String))
        '' übergibt die Auswahl des Ordner-Bereichs in Form eines verständlichen Ordnernamens und der AdressNr, falls diese angegeben wurde
        Dim dict As New List(Of Dictionary(Of String, String))
        If chkKunden.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Kunden"}, {"Nr", (If(txtKundenNr.Text, "").Trim())}})
        If chkLieferanten.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Lieferanten"}, {"Nr", (If(txtLieferantNr.Text, "").Trim())}})
        If chkArchitekten.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Architekten"}, {"Nr", (If(txtArchitektNr.Text, "").Trim())}})
        If chkInteressenten.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Interessenten"}, {"Nr", (If(txtInteressentNr.Text, "").Trim())}})
        If chkSonstige.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Sonstige"}, {"Nr", (If(txtSonstigeNr.Text, "").Trim())}})
        If chkMitarbeiter.Checked Then dict.Add(New Dictionary(Of String, String) From {{"Bereich", "Mitarbeiter"}, {"Nr", (If(txtMitarbeiterNr.Text, "").Trim())}})

        Return dict
    End Function

    ''' <summary>
    ''' These codes are what InArchivEinfuegen tests when routing files and what
    ''' ImportHistorienEintragInitialisieren matches against KategorieID; E and V are added to the
    ''' history by name.
    ''' </summary>
    Private Function GetKategorienAuswahl() As List(Of String)
        '' übergibt die Auswahl der Kategorien
        '' eine rein ASCII-basierte und daher vor allem sortier-bare Dokumenten-Kategorie
        Dim liste As New List(Of String)
        If chkProjektÜbersicht.Checked Then liste.Add("I00")
        If chkNotiz.Checked Then liste.Add("I50")
        If chkTelefonnotiz.Checked Then liste.Add("I51")
        If chkSprachnotiz.Checked Then liste.Add("I52")
        If chkOPMahnung.Checked Then liste.Add("I53")
        If chkBild.Checked Then liste.Add("I54")
        If chkMail.Checked Then liste.Add("I55")
        If chkBrief.Checked Then liste.Add("I56")
        If chkBautagebuch.Checked Then liste.Add("I57")
        If chkDokuApp.Checked Then liste.Add("I60")
        If chkEingangsrechnungen.Checked Then liste.Add("I65")
        If chkEigeneKategorien.Checked Then liste.Add("E")
        If chkVorlagen.Checked Then liste.Add("V")

        Return liste
    End Function


    ''' <summary>
    ''' All three values come from [Version] in calsavex.ini. The path must end with "\" because the
    ''' file name is appended directly.
    ''' </summary>
    Private Sub GetSQLServerInfos(pstrVelvelorPfad As String,
                                       ByRef pstrSQLServer As String,
                                       ByRef pstrSQLUser As String,
                                       ByRef pstrSQLPassWord As String,
                                       ByRef prefstrErrorMsg As String)

        ' On an exception the outputs not yet read keep the values the caller passed in, and only
        ' the message comes back.
        prefstrErrorMsg = ""
        Try
            pstrSQLServer = IniFileHelper.ReadFromIni("Version", "SQLServer", "", pstrVelvelorPfad & "calsavex.ini")
            pstrSQLUser = IniFileHelper.ReadFromIni("Version", "SQLUser", "", pstrVelvelorPfad & "calsavex.ini")
            pstrSQLPassWord = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", pstrVelvelorPfad & "calsavex.ini")

        Catch ex As Exception
            prefstrErrorMsg = ex.Message.ToString
        End Try
    End Sub

    ''' <summary>
    ''' Tries the registry value for VelveLor, then the "WinFarbe" value, then the fixed default
    ''' folder. Returns "" when none of them exists.
    ''' </summary>
    Private Function GetVelvelorInstallPath() As String
        '' Basis-ordner suchen (--> Programme...->Velvelor)
        Dim strDefaultPath As String = ""

        Try
            Dim strInstallPath As String = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine,
                                        "Software\Codex\Pfade", Modul.GetProgramKey(EnumModul.VelveLor), False)

            If String.IsNullOrEmpty(strInstallPath) Then
                strInstallPath = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine,
                                        "Software\Codex\Pfade", "WinFarbe", False)
            End If
            strDefaultPath = strInstallPath


            '' Installationspfad steht in Registry -> "Software\Codex\Pfade"
            If Directory.Exists(strDefaultPath) Then
                ' Paths are returned as found, with or without a trailing backslash;
                ' GetAppSettings adds exactly one.
                Return strDefaultPath
            End If

            '' Kein Pfad in Registry gefunden
            strDefaultPath = "C:\Codex\Programme\Velvelor\"
            ' The fixed default folder is tried when the registry values are missing or point to
            ' no existing folder.
            If Directory.Exists(strDefaultPath) Then
                Return strDefaultPath
            End If

            '' Kein Velvelor im Standardverzeichnis C:\Codex\Programme\Velvelor
            If Directory.Exists(strInstallPath) Then
                Dim strIniFilePath As String = IO.Path.Combine(strInstallPath, "Setups")
                strDefaultPath = IniFileHelper.ReadFromIni("INSTALL", "Pfad", "", IO.Path.Combine(strIniFilePath, Modul.GetSetupIniFileName(EnumModul.VelveLor)))
            End If

            If Directory.Exists(strDefaultPath) Then
                Return strDefaultPath
            End If

        Catch ex As Exception
            ' Any exception is shown and yields an empty path, which makes Load end the process.
            CdMsgBox.ShowErr(ex, "", System.Windows.MessageBoxButton.OK)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            Return ""
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Stores the entry's current state through DataService. DokumenteImportieren calls it once
    ''' with Import-Start and again on the same object with the final Aktion and ImportEnde; on
    ''' failure it logs, shows the details and returns False, and only the Import-Start call's
    ''' result stops the import.
    ''' </summary>
    Private Function ImportHistorienEintragHinzufuegen(pEintrag As Classes.ImportHistorienEintrag) As Boolean
        Dim strError = ""
        Classes.DataService.InsertImportHistorienEintrag(_AppSettings.DataAccess, pEintrag, strError)
        If Not String.IsNullOrEmpty(strError) Then
            Dim strAdressArt As String = $"Fehler beim Hinzufügen des {pEintrag.Aktion}-Eintrags in die Import-Historie."
            Logger.WriteEntry(strAdressArt & vbCrLf & vbCrLf & strError, TraceEventType.Error, "")
            CdMsgBox.ShowMsg(strAdressArt, "Fehlermeldung", strAdressArt & vbCrLf & vbCrLf & strError, "Details",
                             System.Windows.MessageBoxButton.OK, System.Windows.MessageBoxImage.Error, System.Windows.MessageBoxResult.None)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Fills the summary fields of a history entry from the form. Category names follow the order
    ''' of plisAlleKategorien, e.g. selected I55 and E give the interface's name for I55 followed by
    ''' Eigene Kategorien; areas read like Kunden: 4711, Lieferanten.
    ''' </summary>
    Private Sub ImportHistorienEintragInitialisieren(ByRef prefEintrag As Classes.ImportHistorienEintrag, plisAlleKategorien As List(Of Dokumentenmanagement.API.Kategorie))
        If IsNothing(prefEintrag) Then Throw New ArgumentNullException("prefEintrag")

        Dim objFirma As VelvelorFirma = TryCast(cmbFirma.SelectedItem, VelvelorFirma)
        Dim liAusgewaehlteKategorien = GetKategorienAuswahl()
        Dim liSortedKategorien As List(Of Dokumentenmanagement.API.Kategorie) =
            plisAlleKategorien.Where(Function(k) liAusgewaehlteKategorien.Contains(k.KategorieID)).ToList()
        Dim liKategorienNamen = liSortedKategorien.Select(Function(k) k.Bezeichnung).ToList()
        If liAusgewaehlteKategorien.Contains("E") Then liKategorienNamen.Add("Eigene Kategorien")
        If liAusgewaehlteKategorien.Contains("V") Then liKategorienNamen.Add("Vorlagen")
        Dim kategorien As String = String.Join(", ", liKategorienNamen)
        Dim liAusgewaehlteBereiche As List(Of Dictionary(Of String, String)) = GetBereichsAuswahl()
        '' übergibt die Auswahl des Ordner-Bereichs in Form eines verständlichen Ordnernamens und der AdressNr, falls diese angegeben wurde
        Dim liBereicheNamen As List(Of String) = liAusgewaehlteBereiche.Select(Function(d) d("Bereich") & If(String.IsNullOrEmpty(d("Nr")), "", ": ") & d("Nr")).ToList()
        Dim bereiche As String = String.Join(", ", liBereicheNamen)

        With prefEintrag
            ' With no company selected the entry records 0 and an empty name.
            .FirmenNr = If(IsNothing(objFirma), 0, objFirma.RecordNr)
            .FirmenName = If(IsNothing(objFirma), "", objFirma.Firmenname)
            ' The period is derived exactly as in DokumenteImportieren, so the history matches the
            ' bounds the import uses.
            .DokumenteAb = If(Not chkAbZeitraum.Checked, CType(Nothing, Date?), dtpUebernahmeAb.Value.Date)
            .DokumenteBis = If(Not chkBisZeitraum.Checked, CType(Nothing, Date?), dtpUebernahmeBis.Value.Date)
            .OrdnerAnlegen = chkOrdnerAnlegen.Checked
            .OcrTexterkennung = chkOcrTexterkennung.Checked
            .Kategorien = kategorien
            .Bereiche = bereiche
        End With
    End Sub

    ''' <summary>
    ''' Imports one address folder, or the templates folder, file by file. Files under unknown
    ''' project or repair numbers are dropped first; each remaining file is then handed to one
    ''' DokumentImportierer method according to the upper-cased subfolder below the address folder,
    ''' provided the matching category code is ticked.
    ''' </summary>
    Private Sub InArchivEinfuegen(pstrAdressNr As String,
                                  pstrAdressArt As String,
                                  pstrDokuPfadMitAdressNr As String,
                                  plisEigeneKategorien As List(Of Classes.Data.Entities.VelvelorArchivKategorien),
                                  plisKategorien As List(Of String),
                                  plisAuftragsNummern As List(Of String),
                                  pblnOrdnerAnlegen As Boolean,
                                  pProgressVM As ProgressViewModel)
        ' The I51 branch below runs once per folder call, before any file of this folder, and gets
        ' the address number and kind rather than a path.
        Try
            '#################### Dokumente einfügen ###################################################
            If plisKategorien.Contains("I51") Then
                '' Telefonnotizen "..._Anrufliste_••••....htm" für beliebige Bereiche werden grundsätzlich aus einem globalen Ordner eingelesen
                '' weil dieser Dokument-Typ nicht genau in einen Ordner einsortiert werden kann und deshalb nicht in der Archivstruktur vorkommt
                '' und freie filter- und durchsuchbar sein soll
                Classes.DokumentImportierer.AnruflisteEinfuegen(pstrAdressNr, pstrAdressArt,
                                                        _AppSettings.DataAccess, _AppSettings.DokuMan,
                                                        _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pProgressVM)
            End If

            ' Lists every file below the folder, nested subfolders included; a folder that does
            ' not exist makes GetFiles throw, which DokumenteImportieren reports as
            ' Fehler-Abbruch.
            Dim liDateiPfade As List(Of String) = Directory.GetFiles(pstrDokuPfadMitAdressNr, "*.*", SearchOption.AllDirectories).ToList()
            ' A backslash is appended before the test so a path ending in Vorlagen\DruckDokumente
            ' matches; ToUpper makes the test case-insensitive.
            Dim blnIstDruckDokuPfad As Boolean = (pstrDokuPfadMitAdressNr.ToUpper() & "\").Contains("\VORLAGEN\DRUCKDOKUMENTE\")

            If Not blnIstDruckDokuPfad Then
                Dim liRepPrjNrAusPfad As New List(Of String)
                Dim strRepPrjNr As String
                Dim bolProjekt As Boolean
                Dim bolReparatur As Boolean

                '' nur für Kunden und Interessenten
                If pstrAdressArt = "K" Or pstrAdressArt = "I" Then
                    ' Runs backwards so RemoveAt keeps unvisited indices valid; only customer and
                    ' prospect folders are checked, and only files under their Projekt or
                    ' Reparatur subfolder.
                    For i As Integer = liDateiPfade.Count - 1 To 0 Step -1
                        Dim strRepPrjPfad As String = liDateiPfade(i)
                        '' prüfen, auf welchen Bereich sich der Pfad bezieht: Projekt oder Reparatur
                        bolProjekt = strRepPrjPfad.StartsWith(pstrDokuPfadMitAdressNr & "\Projekt\", StringComparison.OrdinalIgnoreCase)
                        bolReparatur = strRepPrjPfad.StartsWith(pstrDokuPfadMitAdressNr & "\Reparatur\", StringComparison.OrdinalIgnoreCase)
                        '' Reparatur-/Projektnummer auslesen
                        If bolProjekt Or bolReparatur Then
                            ' A file whose number is found but not in the order list is dropped;
                            ' an empty number keeps the file.
                            strRepPrjNr = Classes.DokumentImportierer.GetRepPrjNrFromPath(strRepPrjPfad, bolProjekt)
                            If Not String.IsNullOrEmpty(strRepPrjNr) And Not plisAuftragsNummern.Contains(strRepPrjNr) Then
                                '' wenn Projekt/Reparatur 1. nicht existiert oder 2. nicht gewünscht wird dann, Pfad aus der filesList entfernen
                                '' dann wird das Element aus der jeweiligen filesList nicht abgearbeitet.
                                liDateiPfade.RemoveAt(i)

                                ' Each number is collected once, so the protocol gets one line per
                                ' missing project or repair, not one per file.
                                If Not liRepPrjNrAusPfad.Contains(strRepPrjNr) Then
                                    liRepPrjNrAusPfad.Add(strRepPrjNr)
                                End If
                            End If
                        End If
                    Next
                End If

                '' Fehlermeldungen ausgeben, falls Projekt- bzw. Reparatur-Nummern für gewisse Ordner-Pfade nicht existieren
                For Each strRepPrjNr In liRepPrjNrAusPfad
                    ' The first character picks the folder: R123 gives the address folder plus
                    ' Reparatur\123, any other prefix gives Projekt followed by the rest.
                    Dim strRepPrjPfad As String = pstrDokuPfadMitAdressNr & "\" & If(Strings.Left(strRepPrjNr, 1) = "R", "Reparatur", "Projekt") & "\" & Mid(strRepPrjNr, 2)
                    Classes.Protokoll.WriteEntry("Folgender Ordner wird nicht eingelesen, weil zu Firma " & _AppSettings.VelvelorFirmenNr.ToString() &
                                         " kein entsprechendes " & If(Strings.Left(strRepPrjNr, 1) = "R", "Reparatur-", "") &
                                         "Projekt in der Datenbank vorliegt." & vbCrLf & strRepPrjPfad, TraceEventType.Information)
                Next
            End If

            ' Step counters restart for each folder that has files.
            If liDateiPfade.Count > 0 Then
                pProgressVM.StepsCount = liDateiPfade.Count
                pProgressVM.CurrentStep = 0
            End If
            For Each strPfad As String In liDateiPfade
                ' The message is built before the increment, so it shows how many files are
                ' already done, e.g. (0/5) while the first of five is processed.
                pProgressVM.ProgressMsg1 = $"Aktuelle Datei ({pProgressVM.CurrentStep}/{pProgressVM.StepsCount}): {strPfad}"
                pProgressVM.CurrentStep += 1
                ' Pumps pending window messages so labels repaint and the cancel button and
                ' checkboxes react while the import runs on the UI thread.
                System.Windows.Forms.Application.DoEvents()

                ' Templates are imported only when V is ticked, matching the condition under which
                ' DokumenteImportieren adds this folder.
                If blnIstDruckDokuPfad Then
                    '' für alle Dokumente aus dem DokumentDruck-Ordner
                    If plisKategorien.Contains("V") Then Classes.DokumentImportierer.VorlageEinfuegen(strPfad, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis)
                Else
                    '' für alle Dokumente aus den normalen Dokumenten-Ordnern
                    Dim strADressOrdner As String = IO.Path.GetDirectoryName(strPfad)
                    ' Keeps the part below the address folder in upper case with a trailing
                    ' backslash: for address folder D:\Doku\Kunden\4711 and a file in its
                    ' Briefe\2020 subfolder this gives \BRIEFE\2020\.
                    Dim strAdressSubFolderUcase As String = UCase(strADressOrdner.Substring(Len(pstrDokuPfadMitAdressNr)))
                    strAdressSubFolderUcase = strAdressSubFolderUcase.TrimEnd("\"c) & "\"
                    ' The ElseIf chain is tested in order and the first true branch wins; a known
                    ' folder name whose category is unticked falls through to later tests,
                    ' including the own-category match. Files lying directly in the address folder
                    ' give a single backslash and match no folder name.
                    If (strAdressSubFolderUcase.Contains("\BRIEFE\") And plisKategorien.Contains("I56")) Then
                        Classes.DokumentImportierer.BriefeEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\DOKUAPP\") And plisKategorien.Contains("I60")) Then
                        Classes.DokumentImportierer.DokuAppEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\PREVIEW\") And plisKategorien.Contains("I00")) Then
                        Classes.DokumentImportierer.PreviewDateiEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, _AppSettings.IsOPLizenziert)
                    ElseIf (strAdressSubFolderUcase.Contains("\BILDER\") And plisKategorien.Contains("I54")) Then
                        '' bei Notizen werden die Ordner "Bilder" nach der Kategorien-Abfrage ebenfalls übergeben werden, weil bei Notizen Bilder-Unterordner vorkommen, die deshalb nicht extra abgehandelt werden muss.
                        Classes.DokumentImportierer.BilderEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\EMAIL\") And plisKategorien.Contains("I55")) Then
                        Classes.DokumentImportierer.EMailEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\EINGANGSRECHNUNG\") And plisKategorien.Contains("I65")) Then
                        ' Both spellings reach the same import with the spelling passed along; own
                        ' categories with these names were removed in DokumenteImportieren, so
                        ' such folders are only handled here.
                        Classes.DokumentImportierer.LieferantenRechnungEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, "EINGANGSRECHNUNG", _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, _AppSettings.VelvelorDokuPath, _AppSettings.IsOPLizenziert, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\EINGANGSRECHNUNGEN\") And plisKategorien.Contains("I65")) Then
                        Classes.DokumentImportierer.LieferantenRechnungEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, "EINGANGSRECHNUNGEN", _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, _AppSettings.VelvelorDokuPath, _AppSettings.IsOPLizenziert, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\MAHNUNGEN\") And plisKategorien.Contains("I53")) Then
                        Classes.DokumentImportierer.OPMahnungLLDateiEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\BAUTAGEBÜCHER\") And plisKategorien.Contains("I57")) Then
                        Classes.DokumentImportierer.BautagebuchEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\SPRACHNOTIZEN\") And plisKategorien.Contains("I52")) Then
                        Classes.DokumentImportierer.SprachnotizEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf (strAdressSubFolderUcase.Contains("\JOURNAL\") And plisKategorien.Contains("I50")) Then
                        Classes.DokumentImportierer.NotizEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, _AppSettings.DataAccess, _AppSettings.DokuMan, _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis, pblnOrdnerAnlegen)
                    ElseIf plisKategorien.Contains("E") Then
                        '' für alle eigenen Kategorien
                        '' Stimmt die Dokumenten-Pfad-Kategorie mit einem Namen einer eigenen Kategorie überein?
                        Dim objKateg = plisEigeneKategorien.FirstOrDefault(Function(k) strAdressSubFolderUcase.Contains("\" & Trim(UCase(k.Bezeichnung)) & "\") And k.Typ = "D")
                        '' eigene DokuMan-Kategorien: alle Kategorien einlesen, deren Bezeichnungen mit eigenen WinArchiv-Kategorien übereinstimmen und der Typ="D" ist / sind.
                        If Not IsNothing(objKateg) Then
                            ' The first own category of type D whose trimmed, upper-cased name
                            ' appears as a whole folder segment wins, e.g. a category Pläne
                            ' matches \PLÄNE\ in \PROJEKT\PLÄNE\2020\; files without a match are
                            ' skipped.
                            Classes.DokumentImportierer.DokumentEigeneKategorieEinfuegen(strPfad, pstrAdressNr, pstrAdressArt, objKateg.Bezeichnung?.Trim(),
                                                                                 objKateg.IconPath, _AppSettings.DataAccess, _AppSettings.DokuMan,
                                                                                 _AppSettings.UebernahmeAb, _AppSettings.UebernahmeBis,
                                                                                 pblnOrdnerAnlegen)
                        End If
                    End If
                End If
            Next

        Finally
            ' Runs even when an import method throws, so the shared view model is reset before the
            ' exception reaches DokumenteImportieren.
            pProgressVM.Clear()
            System.Windows.Forms.Application.DoEvents()
        End Try
    End Sub

    ''' <summary>
    ''' Unticking the master box first clears every area through its handler if it was ticked; each
    ''' box is then set from K, L, A, I, S or MA, the same kinds DokumenteImportieren uses for
    ''' address numbers.
    ''' </summary>
    Private Sub SetBereichsAuswahl(plisBereiche As List(Of String))
        chkAlleBereiche.Checked = False
        ' übergibt die Auswahl des Ordner-Bereichs
        chkKunden.Checked = plisBereiche.Contains("K")
        chkLieferanten.Checked = plisBereiche.Contains("L")
        chkArchitekten.Checked = plisBereiche.Contains("A")
        chkInteressenten.Checked = plisBereiche.Contains("I")
        chkSonstige.Checked = plisBereiche.Contains("S")
        chkMitarbeiter.Checked = plisBereiche.Contains("MA")
    End Sub

    ''' <summary>
    ''' Same pattern for categories; the codes equal those of GetKategorienAuswahl, so a Kategorien
    ''' argument comes back as the same selection.
    ''' </summary>
    Private Sub SetKategorienAuswahl(plisKategorien As List(Of String))
        chkAlleKategorien.Checked = False
        ' übergibt die Auswahl der Kategorien
        ' eine rein ASCII-basierte und daher vor allem sortier-bare Dokumenten-Kategorie
        chkProjektÜbersicht.Checked = plisKategorien.Contains("I00")
        chkNotiz.Checked = plisKategorien.Contains("I50")
        chkTelefonnotiz.Checked = plisKategorien.Contains("I51")
        chkSprachnotiz.Checked = plisKategorien.Contains("I52")
        chkOPMahnung.Checked = plisKategorien.Contains("I53")
        chkBild.Checked = plisKategorien.Contains("I54")
        chkMail.Checked = plisKategorien.Contains("I55")
        chkBrief.Checked = plisKategorien.Contains("I56")
        chkBautagebuch.Checked = plisKategorien.Contains("I57")
        chkDokuApp.Checked = plisKategorien.Contains("I60")
        chkEingangsrechnungen.Checked = plisKategorien.Contains("I65")
        chkEigeneKategorien.Checked = plisKategorien.Contains("E")
        chkVorlagen.Checked = plisKategorien.Contains("V")
    End Sub

    ''' <summary>
    ''' Opens a log file in the trace viewer, falling back to Explorer on its folder; the folder is
    ''' created first so Explorer has something to open.
    ''' </summary>
    Private Sub ShowSvcLogFile(pstrLogFilePath As String)
        '---- Öffnen der LogDatei anzeigen

        '' 1. Ordner existiert?
        Dim strLogDirectory As String = Path.GetDirectoryName(pstrLogFilePath)
        Dim strLogFile As String = Path.GetFileName(pstrLogFilePath)
        If Not Directory.Exists(strLogDirectory) Then Directory.CreateDirectory(strLogDirectory)

        '' 2. svclog-Datei existiert?
        If Not File.Exists(pstrLogFilePath) Then
            '' Ordner öffnen, wenn Datei noch nicht existiert
            MessageBox.Show("Die Log-Datei " & strLogFile & " wurde noch nicht angelegt.", "Hinweis", MessageBoxButtons.OK, MessageBoxIcon.Information)
            ' The path is quoted so a folder with spaces reaches Explorer as one argument.
            Process.Start("explorer.exe", """" & strLogDirectory & """")
            Exit Sub
        End If

        '' 3. SvcTraceViewer existiert?
        Dim strProgramPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Codex\Client\Velvelor\Tools\SvcTraceViewer\SvcTraceViewer.exe")
        ' The viewer is expected under the common application data folder; without it the user is
        ' shown the log folder instead.
        If Not File.Exists(strProgramPath) Then
            '' zum Log-Ordner navigieren
            MessageBox.Show("Das Programm SvcTraceViewer konnte auf Ihrem PC nicht gefunden werden." & vbCrLf & "Dateipfad: " & Path.GetDirectoryName(strProgramPath), "Log-Datei öffnen", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Process.Start("explorer.exe", """" & strLogDirectory & """")
            Exit Sub
        End If

        '' 4. Datei öffnen
        Process.Start(strProgramPath, """" & pstrLogFilePath & """")
    End Sub

End Class
