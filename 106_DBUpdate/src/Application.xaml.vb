' Runs a guarded database update session around an ini marker. Startup first loads the settings
' into AppSettings, then stops with exit code Cancel if no server is configured, if another update
' is marked as running, or if the stored database version is 12.3 or 13.0. Otherwise it writes the
' InProgress marker and reads it back to prove the file is writable. On exit, the final
' AppSettings.AppExitCode decides what replaces that marker, and it becomes the process exit code.
' InitAppSettings must run before any check, because the checks read the state it fills.
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.IO
Imports System.Environment

Class Application

    ''' <summary>
    ''' Cancel means the session stopped before owning the marker, so the exit handler leaves the
    ''' ini marker as it found it.
    ''' </summary>
    Public Enum AppExitCode
        Cancel = -2
        Fail = -1
        Ok = 0
    End Enum

    Friend ReadOnly Property Info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Get
            ' A new AssemblyInfo is created on each access; nothing is cached.
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(Assembly.GetExecutingAssembly())
        End Get
    End Property

    Private Sub InitAppSettings()

        ' Defaults to Ok, so the exit handler records success unless a later step sets another
        ' code.
        AppSettings.AppExitCode = AppExitCode.Ok

        ' Pfad des WinPlaner Proramm-Verzeichnis (VelveLor.exe)
        AppSettings.VelveLorPath = AppSettings.GetAppDir()

        ' Symbole Datei festlegen 
        AppSettings.SettingsFile = AppSettings.VelveLorPath + "\calsavex.ini"

        ' Aus Ini-File die Daten lesen

        Dim strStateDBUpdate As String = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "DBUpdate")
        ' Trimming and lower-casing make the match case-insensitive, e.g. " InProgress " becomes
        ' "inprogress".
        Dim tmpStatus As String = strStateDBUpdate.Trim.ToLower

        Select Case tmpStatus

            Case "inprogress"
                AppSettings.DBUpdate = AppSettings.DbUpdateState.InProgress

            Case "@"
                AppSettings.DBUpdate = AppSettings.DbUpdateState.Repair

            Case Else
                AppSettings.DBUpdate = AppSettings.DbUpdateState.None

        End Select

        Dim dbSett As New DbSettings()

        dbSett.Server = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "SQLServer")
        dbSett.User = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "SQLUser")
        dbSett.Password = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "SQLPasswort")
        ' The database name is fixed in code rather than read from the ini file.
        dbSett.InitialDb = "Velvelor"

        AppSettings.DbSettings = dbSett

    End Sub

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup

        Dim myError As String = ""

        Try

            InitAppSettings()

            ' An empty server value is taken as the sign that the ini file could not be read.
            If String.IsNullOrEmpty(AppSettings.DbSettings.Server) Then

                myError = "Die Programm-Einstellungen konnten nicht eingelesen werden." & vbCrLf
                myError += "Bitte stellen Sie sicher, dass Sie Lese- und Schreibberechtigungen auf der folgenden Datei haben:" & vbCrLf & vbCrLf
                myError += AppSettings.SettingsFile

                MsgBox(myError, MsgBoxStyle.Critical, "Datenbank-Aktualisierung")

                ' Cancel keeps the exit handler from overwriting the ini marker.
                AppSettings.AppExitCode = AppExitCode.Cancel
                Shutdown()
                ' Shutdown does not leave this method by itself; Return skips the remaining
                ' checks.
                Return

            End If

            If AppSettings.DBUpdate = AppSettings.DbUpdateState.InProgress Then

                myError = "Momentan wird bereits eine Datenbank-Aktualisierung durchgeführt."

                MsgBox(myError, MsgBoxStyle.Exclamation, "Datenbank-Aktualisierung")

                ' Cancel is essential here: it leaves the other session's InProgress marker intact
                ' instead of clearing it on exit.
                AppSettings.AppExitCode = AppExitCode.Cancel
                Shutdown()
                Return

            End If

            Dim strState As String
            Dim dbVersion As String = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "mdbVersion")

            ' Only these two exact versions are rejected, case-insensitively; any other value,
            ' including an empty one, goes on to the update.
            If String.Equals(dbVersion, "12.3", StringComparison.InvariantCultureIgnoreCase) _
                Or String.Equals(dbVersion, "13.0", StringComparison.InvariantCultureIgnoreCase) Then

                myError = "Bei dieser Datenbank-Version (" & dbVersion & ") muss die Datenbank nicht aktualisiert werden."

                MsgBox(myError, MsgBoxStyle.Exclamation, "Datenbank-Aktualisierung")

                AppSettings.AppExitCode = AppExitCode.Cancel
                Shutdown()
                Return

            End If

            ' setzt aktuell laufenden UpdateProzess
            IniFileReader.WriteIni(AppSettings.SettingsFile, "Version", "DBUpdate", "InProgress")

            ' abfragen
            strState = IniFileReader.ReadIni(AppSettings.SettingsFile, "Version", "DBUpdate")
            ' If the write did not take effect, the old value is read back and the session is
            ' cancelled instead of running without the marker.
            If Not String.Equals(strState.Trim, "InProgress", StringComparison.InvariantCultureIgnoreCase) Then

                myError = "Bitte stellen Sie sicher, dass Sie Lese- und Schreibberechtigungen auf der folgenden Datei haben:" & vbCrLf & vbCrLf
                myError += AppSettings.SettingsFile

                MsgBox(myError, MsgBoxStyle.Critical, "Datenbank-Aktualisierung")

                AppSettings.AppExitCode = AppExitCode.Cancel
                Shutdown()
                Return

            End If

        Catch ex As Exception
            ' Any exception during the checks, including failed ini access, cancels the session.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Datenbank-Aktualisierung")
            AppSettings.AppExitCode = AppExitCode.Cancel
            Shutdown()
        End Try

    End Sub

    Private Sub Application_Exit(sender As Object, e As ExitEventArgs) Handles Me.Exit

        Try

            ' Ok replaces the marker with "Erfolg", any code other than Ok and Cancel clears it to
            ' empty, and Cancel leaves it untouched, which releases this session's InProgress
            ' marker only when it was set here.
            If AppSettings.AppExitCode = AppExitCode.Ok Then
                IniFileReader.WriteIni(AppSettings.SettingsFile, "Version", "DBUpdate", "Erfolg")
            ElseIf AppSettings.AppExitCode <> AppExitCode.Cancel Then
                IniFileReader.WriteIni(AppSettings.SettingsFile, "Version", "DBUpdate", "")
            End If

            ' If a WriteIni call above throws, this line is skipped and the exit code Shutdown
            ' supplied stays in place.
            e.ApplicationExitCode = AppSettings.AppExitCode

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Datenbank-Aktualisierung")
        End Try

    End Sub

End Class
