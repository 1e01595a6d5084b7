' Startup reads the key=value command-line arguments into the shared AppSettings singleton and
' validates each required one in a fixed order. It then starts logging and shows MainWindow
' modally. GetAppSettings must succeed before InitLogging, because the log path is built from
' VelvelorPfad. DataAccess must also be filled before the two UserDBSettings objects that take it
' are built. A failed check shows a German message box and returns False, and every path through
' the startup handler ends in Shutdown, so the application lives only as long as the dialog.
Imports System.Windows
Imports Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Dialogs


Class Application

    '################################################################################
    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) _
        Handles Me.Startup
        Try
            ' When a check fails, its message has already been shown, so leaving here goes
            ' straight to the Finally block and shuts down without writing any log entry.
            If Not GetAppSettings(e.Args) Then
                Exit Sub
            End If
            ' Logging starts only after the settings are read, because the log file path is built
            ' from VelvelorPfad.
            InitLogging()
            Logger.WriteEntry("> Application_Startup", TraceEventType.Verbose, "")
            ' ShowDialog blocks until MainWindow closes, so the Shutdown in Finally runs only
            ' after the user is done with the window.
            Dim mw = New MainWindow
            mw.ShowDialog()
        Catch ex As Exception
            ' This catches exceptions from logging setup or from the window itself, showing the
            ' full exception text including the stack trace before Finally shuts down.
            MessageBox.Show(ex.ToString, "Fehlermeldung",
                            MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            ' Shutdown runs in every case: after the window closes, after a failed parameter
            ' check, or after an exception.
            Shutdown()
        End Try
    End Sub

    '################################################################################
    Private Function GetAppSettings(pCmdLineArgs As String()) As Boolean
        ' Stays False unless every required parameter passes. Each failed check shows a message
        ' and leaves early with False.
        Dim bolResult As Boolean = False
        Try
            ' These scratch variables are reused by every TryGetValue and TryParse below. Each
            ' settings field is reset before its lookup, so a value left over from an earlier
            ' parameter cannot carry over.
            Dim strTemp As String = ""
            Dim iTemp As Integer = 0
            Dim dblTemp As Double = 0
            ' Parameter lesen
            Dim AppArgs As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            ' An empty argument array leaves the dictionary empty, so the first check, on the
            ' theme, fails and startup stops.
            For i = 0 To pCmdLineArgs.Length - 1
                Dim PArg = pCmdLineArgs(i)
                ' Splits at the first "=" only, so a value may itself contain "=". An argument
                ' without "=" is stored with an empty value.
                Dim iPos = PArg.IndexOf("=")
                ' For example, "PrjNr=A=1" gives the name "PrjNr" and the value "A=1", while
                ' "Flag" gives the name "Flag" and an empty value.
                Dim strParameter As String = If(iPos < 0, PArg, PArg.Substring(0, iPos))
                Dim strValue As String = If(iPos < 0, "", PArg.Substring(iPos + 1))
                ' Names are compared case-insensitively. A repeated name throws in Add, which is
                ' caught below, so startup stops with an error.
                AppArgs.Add(strParameter, strValue)
            Next
            ' AppSettings
            With AppSettings.Instance
                ' Theme
                .TelerikTheme = ""
                ' Each text parameter follows the same pattern: reset to empty, copy the value if
                ' present, reject if empty. So "TelerikTheme=" with nothing after "=" is rejected
                ' just like a missing parameter.
                If AppArgs.TryGetValue("TelerikTheme", strTemp) Then
                    .TelerikTheme = strTemp
                End If
                If String.IsNullOrEmpty(.TelerikTheme) Then
                    MessageBox.Show("Parameter 'TelerikTheme' fehlt.", "Parameter-Prüfung",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' VelvelorPfad
                .VelvelorPfad = ""
                If AppArgs.TryGetValue("VelvelorPfad", strTemp) Then
                    .VelvelorPfad = strTemp
                End If
                If String.IsNullOrEmpty(.VelvelorPfad) Then
                    MessageBox.Show("Parameter 'VelvelorPfad' fehlt.", "Parameter-Prüfung",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' PrjNr
                .PrjNr = ""
                If AppArgs.TryGetValue("PrjNr", strTemp) Then
                    .PrjNr = strTemp
                End If
                If String.IsNullOrEmpty(.PrjNr) Then
                    MessageBox.Show("Parameter 'PrjNr' fehlt.", "Parameter-Prüfung",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' VariantenNr
                .VariantenNr = -1
                ' Numeric fields start at -1 so that a missing or unparsable value stays below the
                ' accepted range. "VariantenNr=abc" leaves -1 and is rejected, while
                ' "VariantenNr=0" passes.
                If AppArgs.TryGetValue("VariantenNr", strTemp) Then
                    If Integer.TryParse(strTemp, iTemp) Then
                        .VariantenNr = iTemp
                    End If
                End If
                If .VariantenNr < 0 Then
                    MessageBox.Show("Parameter 'VariantenNr' fehlt.", "Parameter-Prüfung",
                                     MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' BenutzerNr
                .BenutzerNr = -1
                If AppArgs.TryGetValue("BenutzerNr", strTemp) Then
                    If Integer.TryParse(strTemp, iTemp) Then
                        .BenutzerNr = iTemp
                    End If
                End If
                If .BenutzerNr < 0 Then
                    MessageBox.Show("Parameter 'BenutzerNr' fehlt oder falsches Format. (Bsp. für gültiges Format: BenutzerNr=104)", "Parameter-Prüfung",
                                     MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' XMLDateiPfad
                .XMLDateiPfad = ""
                If AppArgs.TryGetValue("XMLDateiPfad", strTemp) Then
                    .XMLDateiPfad = strTemp
                End If
                If String.IsNullOrEmpty(.XMLDateiPfad) Then
                    MessageBox.Show("Parameter 'XMLDateiPfad' fehlt.", "Parameter-Prüfung",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' DataAccess
                .DataAccess = New DataAccess
                With .DataAccess
                    ' FirmenNr
                    .FirmenNr = 0
                    If AppArgs.TryGetValue("FirmenNr", strTemp) Then
                        If Integer.TryParse(strTemp, iTemp) Then
                            .FirmenNr = iTemp
                        End If
                    End If
                    ' FirmenNr must be positive, unlike VariantenNr and BenutzerNr, where 0
                    ' passes.
                    If .FirmenNr <= 0 Then
                        MessageBox.Show("Parameter 'FirmenNr' fehlt.", "Parameter-Prüfung",
                                        MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If
                    ' DBType
                    .DBType = DataAccess.EnumDBType.Undefined
                    If AppArgs.TryGetValue("DBType", strTemp) Then
                        ' Matching is case-insensitive and accepts only "sql" or "jet"; any other
                        ' value leaves Undefined and is rejected.
                        Select Case strTemp.ToLower
                            Case "sql"
                                .DBType = DataAccess.EnumDBType.SQL
                            Case "jet"
                                .DBType = DataAccess.EnumDBType.JET
                        End Select
                    End If
                    If .DBType = DataAccess.EnumDBType.Undefined Then
                        MessageBox.Show("Parameter 'DBType' fehlt.", "Parameter-Prüfung",
                                        MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If
                    ' Sonderbehandlung JET vs. SQL
                    If .DBType = DataAccess.EnumDBType.JET Then
                        ' DatabasePath
                        .DatabasePath = ""
                        ' For JET the database path comes from VelvelorDataDir, and none of the
                        ' SQL parameters are read.
                        If AppArgs.TryGetValue("VelvelorDataDir", strTemp) Then
                            .DatabasePath = strTemp
                        End If
                        If String.IsNullOrEmpty(.DatabasePath) Then
                            MessageBox.Show("Parameter 'VelvelorDataDir' fehlt.", "Parameter-Prüfung",
                                            MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If
                    ElseIf .DBType = DataAccess.EnumDBType.SQL Then
                        ' Server
                        .Server = ""
                        ' For SQL the server and user are both required, and VelvelorDataDir is
                        ' ignored.
                        If AppArgs.TryGetValue("SQLServer", strTemp) Then
                            .Server = strTemp
                        End If
                        If String.IsNullOrEmpty(.Server) Then
                            MessageBox.Show("Parameter 'SQLServer' fehlt.", "Parameter-Prüfung",
                                            MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If
                        ' User
                        .User = ""
                        If AppArgs.TryGetValue("SQLUser", strTemp) Then
                            .User = strTemp
                        End If
                        If String.IsNullOrEmpty(.User) Then
                            MessageBox.Show("Parameter 'SQLUser' fehlt.", "Parameter-Prüfung",
                                            MessageBoxButton.OK, MessageBoxImage.Error)
                            Exit Function
                        End If
                        ' Password
                        .Password = ""
                        ' SQLPassword is never checked, so a missing password leaves an empty
                        ' string and startup continues.
                        If AppArgs.TryGetValue("SQLPassword", strTemp) Then
                            .Password = strTemp
                        End If
                    End If
                End With
                ' UserDBSettings
                .BenutzerEinstellungen = New UserDBSettings(.DataAccess, "XVELVELOR", .BenutzerNr.ToString)
                .ProgrammEinstellungen = New UserDBSettings(.DataAccess, "XVELVELOR", String.Empty)
                ' Proj-Kalkulat-Window-Handle lesen
                Dim hwndPosErf As Integer = 0
                ' AndAlso makes TryParse run only when the parameter exists. Any nonzero value,
                ' including a negative one, is accepted.
                If AppArgs.TryGetValue("HwndPosErf", strTemp) AndAlso Integer.TryParse(strTemp, iTemp) Then
                    hwndPosErf = iTemp
                End If
                ' Only 0 is rejected, which also covers a missing or non-numeric value.
                If hwndPosErf = 0 Then
                    MessageBox.Show("Parameter 'HwndPosErf' fehlt oder falsches Format. (Bsp. für gültiges Format: HwndPosErf=461452)", "Parameter-Prüfung",
                                    MessageBoxButton.OK, MessageBoxImage.Error)
                    Exit Function
                End If
                ' The number is wrapped unchanged, so HwndPosErf=461452 yields an IntPtr with the
                ' value 461452.
                AppSettings.Instance.HwndPosErf = New IntPtr(hwndPosErf)
                ' Konfig
                AppSettings.Instance.Konfig = New Konfig
                With AppSettings.Instance.Konfig
                    ' Schriftgroesse
                    Dim dblSchriftgroesse As Double = -1
                    ' Parsing uses the invariant culture, so "9.5" means nine and a half on any
                    ' system locale. NumberStyles.Float does not allow group separators, so "9,5"
                    ' fails, leaving -1, and is rejected.
                    If AppArgs.TryGetValue("Schriftgroesse", strTemp) _
                        AndAlso Double.TryParse(strTemp, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, dblTemp) Then

                        dblSchriftgroesse = dblTemp
                    End If
                    ' Values of 1 or less are rejected, so the size handed on below stays above 0.
                    If dblSchriftgroesse <= 1 Then
                        MessageBox.Show("Parameter 'Schriftgroesse' fehlt oder falsches Format. (Bsp. für gültiges Format: Schriftgroesse=9.5)", "Parameter-Prüfung",
                                                MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If
                    ' The stored size is one point smaller than the parameter: Schriftgroesse=9.5
                    ' gives 8.5.
                    .SetSchriftgroessePt(dblSchriftgroesse - 1)
                    ' NKStellen
                    .NKStellen = -1
                    ' Unlike the font size, this Integer.TryParse uses the current culture.
                    If AppArgs.TryGetValue("NKStellen", strTemp) Then
                        If Integer.TryParse(strTemp, iTemp) Then
                            .NKStellen = iTemp
                        End If
                    End If
                    ' 0 decimals are valid; only missing, non-numeric or negative values fail.
                    If .NKStellen < 0 Then
                        MessageBox.Show("Parameter 'NKStellen' fehlt oder falsches Format. (Bsp. für gültiges Format: NKStellen=3)", "Parameter-Prüfung",
                                         MessageBoxButton.OK, MessageBoxImage.Error)
                        Exit Function
                    End If
                    ' PositionsFarben
                    .PositionsFarben = New PositionsFarben
                    ' The colours are read from Daten\Projekt.ini below the VelvelorPfad directory.
                    .PositionsFarben.ReadFromIni(IO.Path.Combine(AppSettings.Instance.VelvelorPfad, "Daten\Projekt.ini"))
                End With
            End With
            ' This is reached only after every check passes and the colour file has been read. An
            ' exception anywhere, such as a duplicate argument name or a failure in ReadFromIni,
            ' skips it, so the function returns False.
            bolResult = True
        Catch ex As Exception
            MessageBox.Show(ex.ToString, "Fehlermeldung",
                            MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
        Return bolResult
    End Function

    '################################################################################
    ''' <summary>
    ''' Konfiguriert den Trace
    ''' </summary>
    Private Sub InitLogging()
        ' The trace source is built by TraceSourceHelper from the source name, the switch name and
        ' the level text "Information".
        Dim svcLogSource As System.Diagnostics.TraceSource = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", False)
        ' Logdatei auf treiberebene
        Const strDLLShortName As String = "ProjektAssistentAppLog"
        ' TrimEnd avoids a doubled backslash when VelvelorPfad ends with one. Machine and user names
        ' in the file name give each machine and user their own log file, e.g.
        ' "PC1.anna.ProjektAssistentAppLog.svclog".
        Dim strTraceLogFilePath As String = AppSettings.Instance.VelvelorPfad.TrimEnd("\"c) &
            "\ProjektAssistent\Log\" & Environment.MachineName & "." & Environment.UserName & "." & strDLLShortName & ".svclog"
        ' With VelvelorPfad "C:\V\" the file becomes "C:\V\ProjektAssistent\Log\" followed by
        ' machine name, user name and "ProjektAssistentAppLog.svclog". The listener is given a
        ' size limit of 3 MB.
        Dim svcLogListener As New CdTraceListener(strTraceLogFilePath) With {.MaxFileSizeMB = 3}
        svcLogSource.Listeners.Add(svcLogListener)
        ' The listener is attached before the source is handed to Logger, so the first entry
        ' logged at startup already has a file destination.
        Logger.AddTraceSource(svcLogSource, True)
    End Sub

End Class
