' Runs the setup copy run in a status window and reports how it went. Once the form is shown, the
' Shown handler calls KopiervorgangMitMessage, which works through the install steps in a fixed
' order. These steps are creating the paths, copying clients and Restore, reading the version,
' finding the programs, cleaning, copying program files, running installations, writing the INI
' files and, in local mode, starting the launcher. Each step writes into one shared error list,
' and the same steps update the labels and progress bar through the Warte* helpers. The handler
' then shows a success or error screen whose button ends the process, or in local mode exits at
' once.
Option Explicit On

Imports System.Windows
Imports Setup.Classes
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Namespace Setup
Friend Class frmStatusMessage
    Private Const MODUL As String = "frmStatusMessage"

    ''' <summary>
    ''' Marks the setup as finished in AppSettings before closing, then ends the whole process with
    ''' exit code 0, whatever the outcome shown on screen was.
    ''' </summary>
    Private Sub Evt_cmdBeenden_Click(ByVal eventSender As System.Object,
                                   ByVal eventArgs As System.EventArgs) Handles cmdBeenden.Click
        AppSettings.Status = AppSettings.EnumSetupStatus.Fertig
        Me.Close()
        Environment.Exit(0)

    End Sub
    ''' <summary>
    ''' The copy run starts in Shown rather than Load so that the window is already painted before
    ''' the first status text appears.
    ''' </summary>
    Private Sub Evt_frmStatusMessage_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Für die Fehlerprotokollierung
            Dim lisLogMsgFehler As New List(Of String)
            ' LokalArbeiten is read once here so the same value drives both the copy run and the
            ' decision whether to exit straight away afterwards.
            Dim bolLokalArbeitn As Boolean = AppSettings.LokalArbeiten

            'Es wird verlangt, dass das Programm weiterarbeitet und kein verzögertes Fenster erscheint

            If KopiervorgangMitMessage(lisLogMsgFehler, bolLokalArbeitn) Then
                    ' Erfolgsmeldung ausgeben
                    If bolLokalArbeitn Then
                        ' In local mode Velvelor.exe has already been started by the copy run, so
                        ' the process exits at once without a success screen or waiting for the
                        ' button.
                        Environment.Exit(0)
                    Else
                        ' The success screen does not end the program by itself; the process keeps
                        ' running until the user clicks the button.
                        WarteProgrammBeendenMessage()
                    End If

                Else
                    ' Fehlermeldung ausgeben
                    WarteProgrammBeendenFehler(lisLogMsgFehler)
                End If

        Catch ex As Exception
            ' Reached only if something outside the copy run throws, because
            ' KopiervorgangMitMessage catches its own exceptions and returns False instead.
            CdMsgBox.ShowErr(ex)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
        End Try
    End Sub

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        Me.InitializeComponent()


        'Labels sind transparent und liegen auf dem Bild
        lblGeduld.Parent = imgBackground
        ' Reparenting the labels onto the picture box makes their transparent background show the
        ' image beneath them instead of the form's own background.
        lblInfo.Parent = imgBackground
        lblWasWirdGetan.Parent = imgBackground
    End Sub

    ''' <summary>
    ''' Returns False as soon as a step reports an aborting failure, leaving the step texts in
    ''' plisLogMsgFehler for the error screen. True can still come back with entries in the list,
    ''' because a helper's error string alone never ends the run, and the caller then shows the
    ''' success screen.
    ''' </summary>
    Public Function KopiervorgangMitMessage(plisLogMsgFehler As List(Of String),
                         pbolLokalKopieren As Boolean) As Boolean

        ' The caller's list is filled in place, so a missing list is rejected before any UI or
        ' file work begins.
        If plisLogMsgFehler Is Nothing Then Throw New ArgumentNullException("plisLogMsgFehler")

        ' Clearing first keeps entries from an earlier call from showing up on this run's error
        ' screen.
        plisLogMsgFehler.Clear()

        ' An error string from a helper is logged and the run continues. Only a non-empty failure
        ' list, a failed program lookup or a failed Velvelor start aborts. The delete list is the
        ' exception: it never aborts.
        Try
            ' The cursor is reset in Finally, so it also returns to normal on every early Return
            ' False.
            Me.Cursor = Cursors.WaitCursor
            Me.WarteMessageStart("Installieren wird vorbereitet")

            ' Installationspfade anlegen
            Dim strTempError As String = ""
            Dim lisTempList As New List(Of String)
            ' Each helper returns its list of failed items and reports a general problem through
            ' the ByRef string. This is why strTempError is reset to empty before every call.
            lisTempList = HelperFunctionsSetup.InstallationsPfadeAnlegen(strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Installationspfade anlegen " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last, TraceEventType.Error)
            End If

            ' For example, a returned list of C:\A and C:\B gives the heading line followed by
            ' C:\A and C:\B on their own lines. Failure lists are logged as Information under the
            ' SetupFehlerSource source, while helper error strings are logged as Error.
            If lisTempList.Count > 0 Then
                ' Es sind Pfade nicht angelegt worden
                Dim strFehler As String = "Folgende Pfade konnten nicht angelegt werden: " & vbNewLine & String.Join(vbNewLine, lisTempList)
                plisLogMsgFehler.Add(strFehler)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last, TraceEventType.Information, "SetupFehlerSource")
                Return False
            End If

            ' Clients kopieren
            Me.WarteMessageStart("Kopieren")
            strTempError = ""
            Dim lisClientErrorList As New List(Of String)
            ' progBarMessage and WarteInfoMessage are handed to the helper so that it can report
            ' its progress on this form while the copy runs.
            lisClientErrorList = HelperFunctionsSetup.KopiereClients(progBarMessage, AddressOf WarteInfoMessage, strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Kopiere Clients " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If
            If lisClientErrorList.Count > 0 Then
                ' Es sind Programme nicht oder nicht vollständig kopiert worden
                Dim strFehler As String = "Folgende Clients konnten nicht kopiert werden: " & vbNewLine & String.Join(vbNewLine, lisClientErrorList)
                plisLogMsgFehler.Add(strFehler)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Information, "SetupFehlerSource")
                Return False
            End If

            ' Restore kopieren
            strTempError = ""
            Dim lisRestoreErrorList As New List(Of String)
            lisRestoreErrorList = HelperFunctionsSetup.KopiereRestore(progBarMessage, AddressOf WarteInfoMessage, strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Kopiere Restore " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If
            If lisRestoreErrorList.Count > 0 Then
                ' Es sind Dateien nicht oder nicht vollständig kopiert worden
                Dim strFehler As String = "Folgende Dateien konnten nicht nach Restore kopiert werden: " & vbNewLine & String.Join(vbNewLine, lisRestoreErrorList)
                plisLogMsgFehler.Add(strFehler)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Information, "SetupFehlerSource")
                Return False
            End If

            strTempError = ""
            ' The version read from Version.ini in the Restore path is stored in AppSettings for
            ' later steps. A failed read is logged but does not stop the run.
            AppSettings.VelvelorVersionRestoreIni = HelperFunctionsSetup.GetFileVersionFromRestoreIni("Velvelor", _
                                                                                              "Version.ini", _
                                                                                              AppSettings.VelvelorPfadRestore, _
                                                                                              False, _
                                                                                              strTempError)

            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Version auslesen aus Version.ini (Restore)  " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            ' Zu kopierende Programme sowie ggf. Installationsvoraussetzungen ermitteln
            strTempError = ""
            ' The result is kept in AppSettings.ProgrammeZuKopieren because the delete and copy
            ' steps below both work from this list. A failure here aborts, since without the list
            ' neither step can run.
            AppSettings.ProgrammeZuKopieren = HelperFunctionsSetup.ErmittleZuKopierendeProgramme(progBarMessage, AddressOf WarteInfoMessage, _
                                                                                             strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Ermittle zu kopierende Programme " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
                Return False
            End If

            ' Dateien auf Server löschen
            Me.WarteMessageStart("Programmdateien bereinigen")
            strTempError = ""
            Dim lisDeleteErrorList As New List(Of String)
            ' Files are removed from the install path before the copy that follows, both based on
            ' the same program list.
            lisDeleteErrorList = HelperFunctionsSetup.DeleteFilesFromInstallPath(AppSettings.VelvelorPfad, _
                                                                                 AppSettings.ProgrammeZuKopieren, _
                                                                                 progBarMessage, AddressOf WarteInfoMessage, _
                                                                                 strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Lösche Dateien auf Server " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            ' Unlike the other lists, failed deletions are recorded and logged but do not abort,
            ' so the copy step still runs.
            If lisDeleteErrorList.Count > 0 Then
                ' Es sind Programme nicht oder nicht vollständig gelöscht worden
                Dim strFehler As String = "Folgende Programme konnten nicht gelöscht werden: " & vbNewLine & String.Join(vbNewLine, lisDeleteErrorList)
                plisLogMsgFehler.Add(strFehler)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Information, "SetupFehlerSource")
            End If

            Me.WarteMessageStart("Programmdateien kopieren")
            strTempError = ""
            Dim lisFileErrorList As New List(Of String)
            ' Copies from AppSettings.VelvelorPfadRestore into AppSettings.VelvelorPfad, so the
            ' Restore copy above has to be finished before this step.
            lisFileErrorList = HelperFunctionsSetup.CopyFilesAndFolders(AppSettings.VelvelorPfadRestore, _
                                                                        AppSettings.VelvelorPfad, _
                                                                        AppSettings.ProgrammeZuKopieren, _
                                                                        progBarMessage, AddressOf WarteInfoMessage, _
                                                                        strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Programmdateien kopieren " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            If lisFileErrorList.Count > 0 Then
                ' Es sind Programme nicht oder nicht vollständig kopiert worden
                Dim strFehler As String = "Folgende Programme konnten nicht kopiert werden: " & vbNewLine & String.Join(vbNewLine, lisFileErrorList)
                plisLogMsgFehler.Add(strFehler)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Information, "SetupFehlerSource")
                Return False
            End If

            WarteMessageStart("Installationen ausführen")
            strTempError = ""
            ' The form itself is passed to this helper and to the two INI writers that follow.
            ' Errors from all three are recorded but never abort the run.
            HelperFunctionsSetup.InstallationStarten(Me, strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: Installation Starten " & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            strTempError = ""
            HelperFunctionsSetup.SchreibeSetupINIDateien(Me, strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: INI-Dateien schreiben" & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            strTempError = ""
            HelperFunctionsSetup.SchreibeInstallInfoINIDateien(Me, strTempError)
            If Not String.IsNullOrEmpty(strTempError) Then
                plisLogMsgFehler.Add("Fehler: InstallInfoINI-Datei schreiben" & strTempError)
                Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
            End If

            ' Velvelor.exe is started only after the INI files are written.
            If pbolLokalKopieren = True Then
                ' Velvelor.exe aufrufen, in der dann die Programme lokal umgesetzt wird
                WarteMessageStart("Programme lokal Kopieren")
                strTempError = ""
                ' This is the only one of the last steps whose failure makes the run return False,
                ' because in local mode the remaining work depends on the started program.
                HelperFunctionsSetup.VelvelorStartAufrufen(AppSettings.VelvelorPfad, strTempError)
                If Not String.IsNullOrEmpty(strTempError) Then
                    plisLogMsgFehler.Add("Velvelor.exe konnte nicht gestartet werden, um Programme lokal umzukopieren " & strTempError)
                    Logging.Logger.WriteEntry(plisLogMsgFehler.Last(), TraceEventType.Error)
                    Return False
                End If
            End If

            ' The progress bar is hidden only on success; the failure screen hides it on its own,
            ' and the Catch block hides it as well.
            progBarMessage.Visible = False

            Return True

        Catch ex As Exception
            ' The exception message is added to the list as well as shown and logged, so that the
            ' error screen the caller shows also lists it.
            progBarMessage.Visible = False
            CdMsgBox.ShowErr(ex)
            plisLogMsgFehler.Add(ex.Message)
            Logging.Logger.WriteEntry(ErrorHelper.GetErrMsg(ex), TraceEventType.Error)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

    ''' <summary>
    ''' Used as the progress callback for the helpers. DoEvents lets the window repaint and handle
    ''' input while the copy run keeps the UI thread busy, and hiding the button stops the user from
    ''' ending the process in the middle of a step.
    ''' </summary>
    Public Sub WarteInfoMessage(pstrMessage As String)
        lblInfo.Text = pstrMessage
        cmdBeenden.Visible = False
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Clears both status lines and repaints once, without pumping messages as the other helpers
    ''' do.
    ''' </summary>
    Public Sub WarteMessageEnde()
        lblWasWirdGetan.Text = ""
        lblInfo.Text = ""
        cmdBeenden.Visible = False
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Sets the heading for a new phase and clears the detail line, so a message left over from the
    ''' previous phase does not stay under the new heading.
    ''' </summary>
    Public Sub WarteMessageStart(pstrMessage As String)
        lblWasWirdGetan.Text = pstrMessage
        lblInfo.Text = ""
        cmdBeenden.Visible = False

        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Entries are joined with a blank line between them. For example, the two entries Fehler:
    ''' Kopiere Clients x and Fehler: Installation Starten y appear as two paragraphs in txtFehler.
    ''' </summary>
    Public Sub WarteProgrammBeendenFehler(plisLogMsgFehler As List(Of String))
        lblGeduld.Text = "Programm wird beendet"
        lblWasWirdGetan.Text = "Während des Setups sind Fehler aufgetreten. Möglicherweise wurden nicht alle Codex-Programme vollständig installiert."

        'Fehlerprotokoll anzeigen
        txtFehler.Text = String.Join(vbNewLine & vbNewLine, plisLogMsgFehler)
        txtFehler.Visible = True
        progBarMessage.Visible = False
        lblInfo.Visible = False
        lblFehler.Visible = True

        ' Showing the button is the only way out of the error screen; clicking it ends the process
        ' through the click handler.
        cmdBeenden.Visible = True
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Replaces the phase heading with the closing text and empties the detail line, then shows the
    ''' button that ends the process.
    ''' </summary>
    Public Sub WarteProgrammBeendenMessage()
        lblGeduld.Text = "Programm wird beendet"
        lblWasWirdGetan.Text = "Die gewünschten Installationen wurden durchgeführt!" & vbNewLine & _
                                            vbNewLine & _
                                            "Viel Spaß mit Ihrer Codex-Software" & _
                                            vbNewLine & _
                                            vbNewLine & _
                                            "wünscht Ihnen Ihr Codex-Team"

        lblInfo.Text = ""

        cmdBeenden.Visible = True
        Me.Refresh()
        System.Windows.Forms.Application.DoEvents()

    End Sub
End Class
End Namespace
