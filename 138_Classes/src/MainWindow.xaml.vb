' Runs one database job from command-line settings and shows its progress in the window. On load,
' console output is redirected into txtConsole, the arguments are parsed into the shared
' AppSettings, and the chosen action runs for each database. The outcome is kept in _Result, which
' stays empty while work is running. The console text is then logged, and the window closes on its
' own only on success. The Closing handler refuses to close until _Result is set, then ends the
' application with an exit code taken from it.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media
Imports Classes
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.ExtensionMethods
Imports Microsoft.Extensions.Logging
' Console is System.Console, not the namespace Microsoft.Extensions.Logging.Console of the import above
Imports Console = System.Console


Class MainWindow
    
    ''' <summary>
    ''' Nothing while the job runs, True on success, False on failed checks or errors.
    ''' </summary>
    Private _Result As Boolean?

    Private Sub Evt_MainWindow_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        ' Closing is blocked while the Loaded handler is still working.
        If Not _Result.HasValue Then
            MessageBox.Show("Bitte warten Sie bis der Vorgang abgeschlossen ist.", "Datenbank-Update", MessageBoxButton.OK, MessageBoxImage.Information)
            e.Cancel = True
            Exit Sub
        End If

        ' The nullable result is mapped to the code given to Shutdown: True gives 1, False gives
        ' 0.
        Dim LExitCode As Integer = If(_Result.Value, 1, 0)
        Application.Current.Shutdown(LExitCode)
    End Sub

    Private Function GetAppSettings(ByVal pCmdLineArgs() As String) As Boolean
        Dim LArgValue As String = ""

        'CmdLine in Dictionary übertragen
        Dim LCmdLine As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
        For LCount As Integer = 0 To pCmdLineArgs.Length - 1
            Dim LCmdLineArg As String = pCmdLineArgs(LCount)
            Dim LIDX As Integer = LCmdLineArg.IndexOf("=")
            ' The split is on the first '=', so "SQLServer=a=b" gives key "SQLServer" and value
            ' "a=b". An argument without '=' becomes a key with an empty value.
            Dim LKey As String = If(LIDX < 0, LCmdLineArg, LCmdLineArg.Substring(0, LIDX))
            Dim LValue As String = If(LIDX < 0, "", LCmdLineArg.Substring(LIDX + 1))
            ' Keys ignore case, so "action=x" and "Action=y" together make Add throw.
            LCmdLine.Add(LKey, LValue)
        Next

        'Action
        Dim LAction As String = ""
        If LCmdLine.TryGetValue("Action", LArgValue) Then
            LAction = LArgValue
        End If
        If String.IsNullOrEmpty(LAction) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'Action' fehlt.")
            Return False
        End If
        ' The property is filled through the ByRef argument. The parse is case-sensitive, so
        ' "performdbupdate" fails.
        If Not [Enum].TryParse(LAction, AppSettings.Action) Then
            Console.WriteLine($"Parameter-Prüfung: Ungültiger Wert für Parameter 'Action': {LAction}")
            Return False
        End If

        'ScriptsPath
        AppSettings.ScriptsPath = ""
        If LCmdLine.TryGetValue("ScriptsPath", LArgValue) Then
            AppSettings.ScriptsPath = LArgValue
        End If
        ' Only ExecuteSqlScripts requires a scripts path.
        If AppSettings.Action = Action.ExecuteSqlScripts AndAlso String.IsNullOrEmpty(AppSettings.ScriptsPath) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'ScriptsPath' fehlt.")
            Return False
        End If

        'Databases
        Dim LDatabases As String = ""
        If LCmdLine.TryGetValue("Databases", LArgValue) Then
            LDatabases = LArgValue
        End If
        If (AppSettings.Action = Action.PerformDbUpdate Or AppSettings.Action = Action.StartSnapshotAgent) AndAlso String.IsNullOrEmpty(LDatabases) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'Databases' fehlt.")
            Return False
        End If
        ' "A|B" gives ["A","B"]. A missing value gives one empty entry.
        AppSettings.Databases = If(LDatabases, "").Split("|"c).ToList()

        'SqlPassword
        AppSettings.SQLPassword = ""
        If LCmdLine.TryGetValue("SQLPassword", LArgValue) Then
            AppSettings.SQLPassword = LArgValue
        End If
        If String.IsNullOrEmpty(AppSettings.SQLPassword) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'SQLPassword' fehlt.")
            Return False
        End If

        'SqlServer
        AppSettings.SQLServer = ""
        If LCmdLine.TryGetValue("SQLServer", LArgValue) Then
            AppSettings.SQLServer = LArgValue
        End If
        If String.IsNullOrEmpty(AppSettings.SQLServer) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'SQLServer' fehlt.")
            Return False
        End If

        'SqlUser
        AppSettings.SQLUser = ""
        If LCmdLine.TryGetValue("SQLUser", LArgValue) Then
            AppSettings.SQLUser = LArgValue
        End If
        If String.IsNullOrEmpty(AppSettings.SQLUser) Then
            Console.WriteLine("Parameter-Prüfung: Parameter 'SQLUser' fehlt.")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Async Sub, so exceptions must be caught here. The first Try sets _Result, and the second
    ''' logs the outcome.
    ''' </summary>
    Private Async Sub Evt_MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            'Console-Writer umleiten
            Try
                ' Redirection comes first so that the parameter messages and DbUp output also
                ' appear in the window.
                Console.SetOut(New TextBoxWriter(txtConsole))
            Catch Ex As Exception
                Logger.WriteEntry("Umleitung der Kommandozeilenausgabe fehlgeschlagen." & vbCrLf &
                                  ErrorHelper.GetErrMsg(Ex, False), TraceEventType.Warning, "")
            End Try

            'Parameter aus Kommandozeile auslesen
            If Not GetAppSettings(Environment.GetCommandLineArgs()) Then
                ' Exit Try goes straight to logging with a failed result, so the window stays
                ' open.
                _Result = False
                Exit Try
            End If

            'Titelleiste ändern
            Title = AppSettings.Action.GetEnumDescription

            Console.WriteLine($"{AppSettings.Action.GetEnumDescription} wird durchgeführt. Bitte warten ...")

            Select Case AppSettings.Action
                Case Action.PerformDbUpdate, Action.ExecuteSqlScripts

                    ' This log writes to Console, so its output also lands in txtConsole.
                    Dim LActivity = New DbUp.Engine.Output.ConsoleUpgradeLog()
                    Dim LDbUpdater As New DbUpdater(LActivity)

                    Dim LHasErrors As Boolean = False
                    For Each LDatabase As String In AppSettings.Databases
                        Console.WriteLine()
                        Console.WriteLine($"Datenbank {LDatabase}:")
                        ' Databases are updated one after another. A failure is recorded but does
                        ' not stop the rest.
                        Dim LUpdateSuccessful As Boolean = Await LDbUpdater.PerformDbUpdate(
                                        AppSettings.SQLServer, AppSettings.SQLUser, AppSettings.SQLPassword, LDatabase, AppSettings.ScriptsPath)
                        If Not LUpdateSuccessful Then
                            LHasErrors = True
                        End If
                    Next

                    _Result = Not LHasErrors

                Case Action.StartSnapshotAgent
                    ' This ILogger writes to the console logging provider.
                    Dim LLogConfig As Action(Of Microsoft.Extensions.Logging.ILoggingBuilder) = Sub(builder) builder.AddConsole()
                    Dim LLogger As ILogger = LoggerFactory.Create(LLogConfig).CreateLogger(Of MainWindow)
                    Dim LReplikation As New Replikation(LLogger)

                    For Each LDatabase As String In AppSettings.Databases
                        Dim LRepInstalliert As Boolean = LReplikation.ReplikationEingerichtet(
                                        AppSettings.SQLServer, AppSettings.SQLUser, AppSettings.SQLPassword, LDatabase)
                        Console.WriteLine()
                        Console.WriteLine($"{If(LRepInstalliert, "", "Keine ")}Replikation für Datenbank {LDatabase} erkannt")

                        ' Databases without replication are skipped, with no effect on the result.
                        If Not LRepInstalliert Then Continue For

                        Console.WriteLine($"Starte Momentaufnahme-Agent für Datenbank {LDatabase}")
                        Dim LSnapshotStarted As Boolean = LReplikation.ErzeugeNeuenSnapshot(
                                AppSettings.SQLServer, AppSettings.SQLUser, AppSettings.SQLPassword, LDatabase)
                        Console.WriteLine($"Momentaufnahme-Agent {If(LSnapshotStarted, "", "nicht ")}gestartet für Datenbank {LDatabase}")
                    Next

                    ' Snapshot start results are only printed. This action counts as successful
                    ' once the loop finishes.
                    _Result = True

            End Select
        Catch Ex As Exception
            ' An exception from any step ends the run as a failure, and its message is shown in
            ' the window.
            _Result = False
            Console.WriteLine(ErrorHelper.GetErrMsg(Ex, False))
        End Try

        Try
            ' A comparison with a nullable value is True only for True, so False goes to the error
            ' branch.
            If _Result = True Then
                Logger.WriteEntry(txtConsole.Text, TraceEventType.Information, "")
            Else
                txtConsole.Foreground = Brushes.Red
                Console.WriteLine()
                Console.WriteLine($"{AppSettings.Action.GetEnumDescription} fehlgeschlagen.")

                ' The whole console text is written to the log as one entry.
                Logger.WriteEntry(txtConsole.Text, TraceEventType.Error, "")
            End If
        Catch Ex As Exception
            Console.WriteLine($"Schreiben in Log-Datei fehlgeschlagen:{vbCrLf}{Ex.Message}{vbCrLf}{Ex.InnerException?.Message}")
        End Try

        ' On failure the window stays open with red text, and the user closes it.
        If _Result = True Then
            Close()
        End If
    End Sub

End Class
