' Starts the WPF application: command-line arguments are parsed first, then GetAppSettings fills
' the shared AppSettings from the registry, an INI file and the database, and the splash image is
' shown only when that returns True. GetAppSettings stops at the first failed check, shows a
' message and returns False, and the startup handler then shuts the application down. Any
' exception thrown during startup, including one from argument parsing, ends in an error dialog
' and shutdown. Later settings are built from earlier ones, so the order of steps inside
' GetAppSettings matters.
Imports System.IO
Imports System.Windows
Imports Classes
Imports Common.VB.Classes
Imports Common.VB.Dialogs

Class Application

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try

            GetCommandLineArgs(Environment.GetCommandLineArgs)

            If Not GetAppSettings() Then
                ' Shutdown does not leave this handler, so the Return is what keeps the splash
                ' screen from being shown.
                Shutdown()
                Return
            End If

            Dim splash As New SplashScreen("graphics/" + AppSettings.SplashImage)
            ' The splash closes by itself once the main window has loaded, and it stays on top
            ' until then.
            splash.Show(True, True)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Shutdown()
        End Try
    End Sub

    Private Function GetAppSettings() As Boolean
        AppSettings.AppName = "WinGALLENEX"

        ' Basisordner VELVELOR:
        Dim path = RegistryHelper.GetRegString32(Microsoft.Win32.RegistryHive.LocalMachine, "Software\Codex\Pfade", "VelveLor", False)
        ' A missing or empty value stops startup, because every later path is built from it.
        If String.IsNullOrEmpty(path) Then
            MessageBox.Show("Velvelor-Pfad nicht gefunden.", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        Else
            ' Trailing backslashes are cut so later appends such as "\calsavex.ini" give a single
            ' separator.
            AppSettings.VelvelorPathServer = path.TrimEnd("\")
        End If

        ' calsavex.ini holds the database and demo settings read below, so startup cannot continue
        ' without it.
        If Not File.Exists(AppSettings.VelvelorPathServer + "\calsavex.ini") Then
            Dim firstline = "Fehler beim Überprüfen der Dateipfade."
            Dim secondline = "Datei: calsavex.ini im Ordner: " & AppSettings.VelvelorPathServer & " nicht gefunden. " & vbCrLf &
                             "Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig." & vbCrLf &
                             "Bitte melden Sie dies dem Fabrikam-Support."

            CdMsgBox.ShowMsg(firstline, "Fehlermeldung", firstline & vbCrLf & vbCrLf & secondline, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            Return False

        End If

        ' Arbeitsverzeichnis einstellen:
        path = AppSettings.VelvelorPathServer + "\..\WinGALLENEX"
        ' Resolves "..", so "D:\App\Velvelor" becomes "D:\App\WinGALLENEX".
        AppSettings.WinGALLENEXPathServer = IO.Path.GetFullPath(path)


        'Variable fürs Datenbank-Zugriffshandling einrichten:
        AppSettings.DataAccess = New DataAccess With {
            .DatabasePath = AppSettings.VelvelorPathServer + "\Daten",
            .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", AppSettings.VelvelorPathServer + "\calsavex.ini"),
            .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", AppSettings.VelvelorPathServer + "\calsavex.ini"),
            .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", AppSettings.VelvelorPathServer + "\calsavex.ini")
        }
        ' An empty SQLServer entry means PostgreSQL, and only SQL Server passes the next check, so
        ' a missing server name always ends startup.
        AppSettings.DataAccess.DBType = If(String.IsNullOrEmpty(AppSettings.DataAccess.Server), DataAccess.EnumDBType.PostgreSQL, DataAccess.EnumDBType.SQL_Server)
        If (AppSettings.DataAccess.DBType <> DataAccess.EnumDBType.SQL_Server) Then
            Dim firstline = "Fehler beim Überprüfen der Datenbank-Verbindung."
            Dim secondline = "Keine SQL-Server-Datenbank-Verbindung erkannt."

            CdMsgBox.ShowMsg(firstline, "Fehlermeldung", firstline & vbCrLf & vbCrLf & secondline, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

            Return False
        End If


        ' Usersettings holen:
        AppSettings.ComputerUserSettings = New UserDBSettings(AppSettings.DataAccess, "XAPMGlobal", System.Environment.MachineName + "\" + System.Environment.UserName)


        ' prüfen ob Demomodus verfügbar ist:
        Dim demoMode = IniFileHelper.ReadFromIni("Beta", "WinGALLENEXDemo", "", AppSettings.VelvelorPathServer + "\calsavex.ini")
        ' Any non-empty WinGALLENEXDemo value makes demo mode available, but only "1" turns it on,
        ' so "0" gives available but off.
        AppSettings.DemoModusAvailable = Not String.IsNullOrEmpty(demoMode)
        AppSettings.DemoModus = String.Equals(demoMode, "1")

        Return True
    End Function

    ''' <summary>
    ''' Each argument is split at its first "=". For example, "FirmenNr=12" gives key FirmenNr and
    ''' value "12", and "a=b=c" gives key a and value "b=c". An argument without "=" becomes a key
    ''' with an empty value, and element 0, the program path, is stored that way too. Keys compare
    ''' case-insensitively, so a repeated key, even in different casing, makes Add throw, and
    ''' startup then ends through the caller's Catch.
    ''' </summary>
    Private Sub GetCommandLineArgs(parrCmdLineArgs() As String)
        Dim s_firmenNr As String = ""
        Dim firmenNr As Integer = 0

        Dim rColCommandLineEntries As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)

        For i As Integer = 0 To parrCmdLineArgs.Length - 1
            Dim s As String = parrCmdLineArgs(i)

            ' Split arg into its key and value: key1=value1
            Dim cEq As Integer = s.IndexOf("=")
            Dim sKey As String = If(cEq < 0, s, s.Substring(0, cEq))
            Dim sVal As String = If(cEq < 0, "", s.Substring(cEq + 1))

            rColCommandLineEntries.Add(sKey, sVal)
        Next

        ' Assign variables to values from command line.
        AppSettings.UebergebeneFirmenNr = 0
        ' A missing or non-numeric FirmenNr leaves UebergebeneFirmenNr at 0.
        If rColCommandLineEntries.TryGetValue("FirmenNr", s_firmenNr) Then
            If Integer.TryParse(s_firmenNr, firmenNr) Then AppSettings.UebergebeneFirmenNr = firmenNr
        End If
    End Sub


End Class
