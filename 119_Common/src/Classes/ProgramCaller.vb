' Starts external programs as separate processes, taking their paths from AppSettings and building
' their command lines from the given numbers and texts. Each method catches any exception and
' shows it through CdMsgBox.ShowErr instead of passing it on, so callers get no failure signal.
' CallVelvelor first makes sure firm and user are stored in two ini files, and it stops with a
' message box if either write fails. CallWinReport only hands its arguments to WinReportHelper.
Imports System.Windows
Imports Common.VB.Dialogs
Imports Common.VB.Classes.Reporting
Imports Common.VB.Classes

Namespace Classes
Public Class ProgramCaller
    Public Shared Sub CallOP(ByVal pstrKundenNr As String, ByVal pintUserNr As Integer, ByVal pintFirmenNr As Integer)
        Try
            Dim ps As New System.Diagnostics.ProcessStartInfo()
            ' VelvelorPfadClient must end with a path separator, because the file name is appended
            ' directly.
            ps.FileName = AppSettings.VelvelorPfadClient + "op.exe"
            ' Arguments are firm, user and customer separated by semicolons; for example, 3, 17
            ' and K100 give 3;17;K100.
            ps.Arguments = pintFirmenNr.ToString + ";" + pintUserNr.ToString + ";" + pstrKundenNr
            System.Diagnostics.Process.Start(ps)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Public Shared Sub CallOutlook()
        Try
            ' The bare name is handed to the system to resolve; no configured path is used.
            System.Diagnostics.Process.Start("Outlook")

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Public Shared Sub CallWinArchiv(ByVal pintFirmenNr As Integer, ByVal pstrKundenNr As String, pstrPrjNr As String, pstrTaetigkeit As String)
        Try
            Dim ps As New System.Diagnostics.ProcessStartInfo()

            ' winarchiv.exe 'firmennr' 'Kundennummer' 'ProjektnummerKomplett' 'Tätigkeitstext'
            ps.FileName = AppSettings.WinArchivPfad + "WinArchiv.exe"

            ' Each text argument is wrapped in double quotes so that spaces stay inside one
            ' argument; the firm number is not quoted. Example: 3, K1, P 2 and Text give 3 "K1" "P
            ' 2" "Text".
            ps.Arguments = pintFirmenNr.ToString + " """ + pstrKundenNr + """ """ + pstrPrjNr + """ """ + pstrTaetigkeit + """"
            System.Diagnostics.Process.Start(ps)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Shared Sub CallVelvelor(ByVal pstrPrjKZ As String, ByVal pstrPrjNr As String, ByVal pstrAdrKZ As String, ByVal pstrAdrNr As String, ByVal pintFirmenNr As Integer)
        Try
            ' Firm and user are passed to Velvelor through ini files, not on the command line, so
            ' both writes must succeed before the start.
            Dim cdwdiniServer = IO.Path.Combine(AppSettings.VelvelorPfadServer, "calsavex.ini")

            Dim strFirma As String = IniFileHelper.ReadFromIni("Letzte_Firma", "Firma", "", cdwdiniServer)
            Dim intFirma As Integer = 0
            ' A missing or non-numeric entry leaves intFirma at 0, which differs from any non-zero
            ' FirmenNr and so forces a write.
            Integer.TryParse(strFirma, intFirma)
            If intFirma <> AppSettings.DataAccess.FirmenNr Then
                If Not IniFileHelper.WriteToIni("Letzte_Firma", "Firma", AppSettings.DataAccess.FirmenNr.ToString, cdwdiniServer) Then
                    MessageBox.Show("Velvelor konnte nicht gestartet werden: Die Firma konnte nicht an Velvelor übergeben werden." + vbNewLine +
                                    "Bitte stellen Sie sicher, dass Sie Schreibrechte auf folgender Datei haben:" + vbNewLine + vbNewLine +
                                    cdwdiniServer, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                    ' Velvelor is not started with a firm other than the current one.
                    Return
                End If
            End If

            ' The client ini lies in the user's roaming application data folder, separate from the
            ' server ini.
            Dim cdwdiniClient = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & "\calsaVex.ini"

            ' The user number is stored in section Letzte_PID under the key Firma, and it is only
            ' rewritten when it differs.
            Dim strUser As String = IniFileHelper.ReadFromIni("Letzte_PID", "Firma", "", cdwdiniClient)
            Dim intUser As Integer = 0
            Integer.TryParse(strUser, intUser)
            If intUser <> AppSettings.UserNr Then
                If Not IniFileHelper.WriteToIni("Letzte_PID", "Firma", AppSettings.UserNr.ToString, cdwdiniClient) Then
                    MessageBox.Show("Velvelor konnte nicht gestartet werden: Der Benutzer konnte nicht an Velvelor übergeben werden." + vbNewLine +
                                    "Bitte stellen Sie sicher, dass Sie Schreibrechte auf folgender Datei haben:" + vbNewLine + vbNewLine +
                                    cdwdiniClient, "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
                    Return
                End If
            End If

            Dim ps As New System.Diagnostics.ProcessStartInfo()
            ' The executable name comes from VelvelorClientName, and the client path needs the
            ' same trailing separator as in CallOP.
            ps.FileName = AppSettings.VelvelorPfadClient + AppSettings.VelvelorClientName + ".exe"
            ' Project code and number are joined, then a comma, then address code and number; for
            ' example, P, 123, A and 45 give P123,A45.
            ps.Arguments = (pstrPrjKZ) + (pstrPrjNr) + "," + (pstrAdrKZ) + (pstrAdrNr)


            System.Diagnostics.Process.Start(ps)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
    Public Shared Sub CallWinReport(ByVal pstrCmdLineArgs As String, ByVal pbolWaitForExit As Boolean)
        Try
            ' Whether the caller waits for WinReport is decided by pbolWaitForExit, which is
            ' passed through; any exception is shown to the user.
            WinReportHelper.StartWinReport(pstrCmdLineArgs, pbolWaitForExit)
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub
End Class
End Namespace
