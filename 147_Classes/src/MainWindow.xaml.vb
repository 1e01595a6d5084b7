' Code-behind for the main window of a document-storage reorganisation tool. The constructor fills
' a view model from application settings, and every handler reaches that view model through the VM
' property. Three workflows share one shape: check preconditions, build a DMSService through
' DMSServiceErzeugen, read a list of documents, then re-save them while progress is reported into
' VM.ProgressVM. IsBusy is raised at the start and always cleared in Finally. The other buttons
' open the per-machine log file or start the external settings program, which gets the current SQL
' credentials.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports Common.VB.Classes.Logging
Imports Common.VB.Data.Entities
Imports Dokumentenmanagement.API
Imports ViewModels
Imports Classes
Imports Classes.DataService
Imports Common.VB.Classes
Imports System.Threading.Tasks

Partial Public Class MainWindow

    ''' <summary>
    ''' The getter casts DataContext on each access, so it only works after the constructor has
    ''' assigned a MainWindowViewModel.
    ''' </summary>
    <CodeAnalysis.SuppressMessage("Code Quality", "IDE0051:Nicht verwendete private Member entfernen", Justification:="<Ausstehend>")>
    Private ReadOnly Property VM As MainWindowViewModel
        Get
            Return CType(Me.DataContext, MainWindowViewModel)
        End Get
    End Property

    Private Sub Evt_btnLog_Click(sender As Object, e As RoutedEventArgs) Handles btnLog.Click
        Try
            ' The log name is unique per machine and user. For machine PC01 and user user1 it
            ' becomes "PC01.user1." followed by the fixed suffix.
            Dim LogFileName As String = String.Concat(Environment.MachineName, ".", Environment.UserName, ".WinArchivDMSReorgAppLog.svclog")
            ' The log folder is a sibling of the server path. For a server path of
            ' \\srv\App\Server, the combined "..\" path is normalised by GetFullPath to \\srv\App\
            ' plus the update folder's Log subfolder.
            Dim AppLogPath As String = Path.Combine(Classes.AppSettings.VelvelorServerPath, "..\WinArchivDMSUpdate\Log")
            AppLogPath = Path.GetFullPath(AppLogPath)
            If Not Directory.Exists(AppLogPath) Then
                Directory.CreateDirectory(AppLogPath)
            End If
            Dim fileName As String = Path.Combine(AppLogPath, LogFileName)
            ' If the log does not exist yet, the user only gets the folder in Explorer. The folder
            ' itself was created just above, so Explorer always has something to open.
            If Not File.Exists(fileName) Then
                MessageBox.Show("Die Log-Datei " & LogFileName & " wurde noch nicht angelegt.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information)
                System.Diagnostics.Process.Start("explorer.exe", $"""{AppLogPath}""")
            Else
                Dim progFilePath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Codex\Client\Velvelor\Tools\SvcTraceViewer\SvcTraceViewer.exe")
                ' Without the trace viewer under the common application data folder, this falls
                ' back to opening the log folder instead of the file.
                If Not File.Exists(progFilePath) Then
                    MessageBox.Show("Das Programm SvcTraceViewer konnte auf Ihrem PC nicht gefunden werden." & vbNewLine & "Dateipfad: " & Path.GetDirectoryName(progFilePath), "Log-Datei öffnen", MessageBoxButton.OK, MessageBoxImage.Information)
                    Process.Start("explorer.exe", $"""{AppLogPath}""")
                Else
                    Process.Start(progFilePath, $"""{fileName}""")
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Evt_btnSettings_Click(sender As Object, e As RoutedEventArgs) Handles btnSettings.Click
        Try
            Dim progPath As String = Path.Combine(My.Application.Info.DirectoryPath, "WinArchivDMSSettings.exe")
            If Not File.Exists(progPath) Then
                MessageBox.Show("Das Programm WinArchivDMSSettings konnte auf Ihrem PC nicht gefunden werden." & vbNewLine & "Dateipfad: " & Path.GetDirectoryName(progPath), "WinArchivDM-Einstellungen starten", MessageBoxButton.OK, MessageBoxImage.Exclamation)
                Return
            End If
            ' Each value is wrapped in double quotes so that server names or passwords containing
            ' spaces stay one argument. The user number is not quoted because it is formatted from
            ' a number.
            Dim Args As String = $"SQLServer=""{VM.SQLServer}"" SQLUser=""{VM.SQLUser}"" SQLPasswort=""{VM.SQLPassword}"" BenutzerNr={Classes.AppSettings.BenutzerNr.ToString()}"
            ' WaitForExit blocks the UI thread until the settings program closes, so the window
            ' does not respond meanwhile.
            Process.Start(progPath, Args).WaitForExit()
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Sub Evt_pwdPassword_PasswordChanged(sender As Object, e As RoutedEventArgs) Handles pwdPassword.PasswordChanged
        Try
            ' A PasswordBox cannot be data-bound, so this handler is the only path by which the
            ' typed password reaches the view model.
            VM.SQLPassword = pwdPassword.Password
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Public Sub New()
        InitializeComponent()
        ' The DataContext must be set before any handler runs, because VM casts it and would
        ' return Nothing otherwise.
        Me.DataContext = New MainWindowViewModel With {
            .FirmenNr = Classes.AppSettings.FirmenNr,
            .SQLServer = Classes.AppSettings.SQLServer,
            .SQLUser = Classes.AppSettings.SQLUser,
            .BenutzerNr = Classes.AppSettings.BenutzerNr
        }
        ' Setting the password here raises PasswordChanged, which copies it into VM.SQLPassword.
        ' That only works because the view model already exists.
        pwdPassword.Password = Classes.AppSettings.SQLPasswort
    End Sub

    Private Function DMSEinstellungenLaden() As XWinArchivDMSGlobalEinstellungen
        Dim ds As New DataService(VM.DA)
        Dim dmsEinstellungen As XWinArchivDMSGlobalEinstellungen
        Dim err As String = ""
        ' The service reports failure through err rather than by throwing. Any non-empty text is
        ' treated as failure, even if settings were returned.
        dmsEinstellungen = ds.GetDMSEinst(VM.BenutzerNr, err)
        If Not String.IsNullOrEmpty(err) Then
            MessageBox.Show("Fehler beim Laden der WinArchivDMS-Einstellungen" & vbNewLine & vbNewLine & err, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            ' Returning Nothing after showing the message tells callers to abort silently.
            Return Nothing
        End If
        Return dmsEinstellungen
    End Function

    Private Function DMSServiceErzeugen(pstrAngemeldeterUser As String, pbolOcrTextErkennung As Boolean) As DMSService
        Dim dms As IDokumentenmanagement = DokumentenmanagementFactory.Create()
        ' The label passed as the logged-in user lets each workflow identify itself, for example
        ' "Reorg: DB --> Dateisystem". Errors come back through LastError, not as exceptions.
        dms.Init(VM.DA.Server, VM.DA.User, VM.DA.Password, pstrAngemeldeterUser, 0, $"WinArchivDMS Reorganisation")
        If Not String.IsNullOrEmpty(dms.LastError) Then
            MessageBox.Show("Fehler beim Initialisieren der WinArchivDMS-Programmierschnittstelle" & vbNewLine & vbNewLine & dms.LastError, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return Nothing
        End If
        ' The OCR flag is applied only after a successful Init. Of the three workflows, only the
        ' OCR one passes True.
        dms.SharedOCRTextErkennung = pbolOcrTextErkennung
        Return New DMSService(dms)
    End Function

    Private Async Sub Evt_btnDBToFileSys_Click(sender As Object, e As RoutedEventArgs) Handles btnDBToFileSys.Click

        Try
            VM.IsBusy = True
            Dim DMSEinstellungen As XWinArchivDMSGlobalEinstellungen = DMSEinstellungenLaden()
            If IsNothing(DMSEinstellungen) Then
                Return
            End If
            ' Either flag alone blocks the move to the file system. For example, images off but
            ' documents on still shows the message and stops.
            If DMSEinstellungen.BilderInDBSpeichern Or DMSEinstellungen.DokuInDBSpeichern Then
                MessageBox.Show("Bitte deaktivieren Sie zuerst die Datenbank-Speicherung der Dokumente und Bilder in den WinArchivDMS-Einstellungen", "Dateisystem-Speicherung nicht aktiviert", MessageBoxButton.OK, MessageBoxImage.Information)
                ' Returning inside Try still runs Finally, so IsBusy is reset on every early exit.
                Return
            End If

            Dim DMSService As DMSService = DMSServiceErzeugen("Reorg: DB --> Dateisystem", False)
            If IsNothing(DMSService) Then
                Return
            End If
            VM.ProgressVM.Clear()
            VM.ProgressVM.ProgressMsg1 = "Lese die zu bearbeitenden Dokumente ein..."
            ' The list is read in full before any document is processed. The progress view is then
            ' cleared so that only the re-save progress remains visible.
            Dim DokumentenListe As List(Of Dokumentenmanagement.API.Dokument) = Await DMSService.InDBGespeicherteDokumenteEinlesenAsync(VM.FirmenNr, False, False)
            VM.ProgressVM.Clear()
            ' The same re-save step serves all three workflows. They differ only in which
            ' documents are selected and which settings are required beforehand.
            Await DMSService.DokumenteNeuAbspeichernAsync(DokumentenListe, VM.ProgressVM)
            VM.ProgressVM.ProgressMsg1 = "Fertig."
            VM.ProgressVM.ProgressMsg2 = "Alle Dokumente wurden bearbeitet."
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            ' The error is shown to the user and also logged, each with its own variant of the
            ' message text.
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            VM.ProgressVM.Clear()
        Finally
            VM.IsBusy = False
        End Try

    End Sub

    Private Async Sub Evt_btnFileSysToDB_Click(sender As Object, e As RoutedEventArgs) Handles btnFileSysToDB.Click

        Try
            VM.IsBusy = True
            Dim DMSEinstellungen As XWinArchivDMSGlobalEinstellungen = DMSEinstellungenLaden()
            If IsNothing(DMSEinstellungen) Then
                Return
            End If
            ' This is the mirror of the file-system check: both flags must be on. For example,
            ' images on but documents off still counts as not enabled and stops.
            If Not DMSEinstellungen.BilderInDBSpeichern Or Not DMSEinstellungen.DokuInDBSpeichern Then
                MessageBox.Show("Bitte aktivieren Sie zuerst die Datenbank-Speicherung der Dokumente und Bilder in den WinArchivDMS-Einstellungen", "DB-Speicherung nicht aktiviert", MessageBoxButton.OK, MessageBoxImage.Information)
                Return
            End If

            Dim DMSService As DMSService = DMSServiceErzeugen("Reorg: Dateisystem --> DB", False)
            If IsNothing(DMSService) Then
                Return
            End If
            VM.ProgressVM.Clear()
            VM.ProgressVM.ProgressMsg1 = "Lese die zu bearbeitenden Dokumente ein..."
            Dim DokumentenListe As List(Of Dokumentenmanagement.API.Dokument) = Await DMSService.AufDateiSysGespeicherteDokumenteEinlesenAsync(VM.FirmenNr, False, False)
            VM.ProgressVM.Clear()
            Await DMSService.DokumenteNeuAbspeichernAsync(DokumentenListe, VM.ProgressVM)
            VM.ProgressVM.ProgressMsg1 = "Fertig."
            VM.ProgressVM.ProgressMsg2 = "Alle Dokumente wurden bearbeitet."
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            VM.ProgressVM.Clear()
        Finally
            VM.IsBusy = False
        End Try

    End Sub

    Private Async Sub Evt_btnOCR_Click(sender As Object, e As RoutedEventArgs) Handles btnOCR.Click
        Try
            ' PerformOCR catches its own errors and does not rethrow them, so this Catch only sees
            ' exceptions raised outside its Try block.
            Await PerformOCR()
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    Private Async Sub Evt_MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try

            ' Starte Verarbeitung direkt beim Start der Anwendung
            Select Case Classes.AppSettings.StartAktion
                ' When the application is started with the OCR action, the run begins as soon as
                ' the window has rendered, so progress is visible.
                Case "OCR"
                    Await PerformOCR()
                    ' The window closes after the run whether it succeeded or failed, because
                    ' PerformOCR handles its own errors.
                    Me.Close()
                ' Any other StartAktion value, including an empty one, leaves the window open for
                ' manual use.
                Case Else
            End Select

        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ' Ausgelagerter OCR-Texterkennungs-Workflow
    Private Async Function PerformOCR() As Task
        Try
            ' IsBusy is set before the service is created, and Finally clears it even when
            ' DMSServiceErzeugen returns Nothing.
            VM.IsBusy = True
            Dim DMSService As DMSService = DMSServiceErzeugen("Reorg: ORC-Texterkennung", True)
            If IsNothing(DMSService) Then
                Return
            End If
            VM.ProgressVM.Clear()
            VM.ProgressVM.ProgressMsg1 = "Lese die zu bearbeitenden Dokumente ein..."
            ' Only PDF documents not yet processed by text recognition are selected. Re-saving
            ' them with the OCR flag set on the service is what runs recognition on them.
            Dim DokumentenListe As List(Of Dokumentenmanagement.API.Dokument) = Await DMSService.PdfDokumenteOhneOcrTextErkennungEinlesenAsync(VM.FirmenNr, False, False)
            VM.ProgressVM.Clear()
            Await DMSService.DokumenteNeuAbspeichernAsync(DokumentenListe, VM.ProgressVM)
            VM.ProgressVM.ProgressMsg1 = "Fertig."
            VM.ProgressVM.ProgressMsg2 = "Alle Dokumente wurden bearbeitet."
        Catch ex As Exception
            MessageBox.Show(ErrorHelper.GetErrMsg(ex, True), "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Logger.WriteEntry(ErrorHelper.GetErrMsg(ex, False), TraceEventType.Error, "")
            VM.ProgressVM.Clear()
        Finally
            VM.IsBusy = False
        End Try
    End Function

End Class
