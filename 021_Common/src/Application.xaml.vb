' Runs application startup: it reads a client number from the command line, then takes the data
' folder from the registry under LocalMachine, checks that calsavex.ini exists there, derives the
' sibling WinControl folder and fills the shared DataAccess settings from that INI file. Results
' go into shared members of ApplicationWinControl that the rest of the program reads. Any failed
' check shuts the application down, and the splash image appears only on success. Unhandled
' dispatcher exceptions are shown in one dialog that lets the user either continue or end the
' application.
Imports Common.VB.Classes
Imports Common.VB.Dialogs
Imports Classes
Imports Microsoft.Win32
Imports System.IO
Imports System.Windows.Threading

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Public Class Application

#Region "Eventhandler"

    ''' <summary>
    ''' Marking the exception handled keeps WPF from ending the process. Choosing OK keeps the
    ''' application running, and any other button ends it through Shutdown.
    ''' </summary>
    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ''Unbehandelte Ausnahmefehler zentral abfangen und melden
        If CdMsgBox.ShowErr(e.Exception, "Unbehandelte Ausnahme", MessageBoxButton.OKCancel) <> MessageBoxResult.OK Then
            Me.Shutdown()
        End If
        e.Handled = True
    End Sub

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Logging.Logger.WriteEntry("Evt_Application_Startup", TraceEventType.Verbose, "")
        Try
            ' Command-line parsing runs before the settings are read, so the client number is set
            ' even when startup fails afterwards.
            Me.GetCommandLineArgs(Environment.GetCommandLineArgs)
            If Me.GetAppSettings = False Then
                Common.VB.Classes.Logging.Logger.WriteEntry(String.Format("{0} fehlgeschlagen", "GetAppSettings"), TraceEventType.Information, "")
                ' On failure the splash screen is never shown, and the reason has already been
                ' reported in a dialog by GetAppSettings.
                Me.Shutdown()
            Else
                ''Startbildschirm anzeigen
                Dim objSplash As SplashScreen = New SplashScreen(String.Format("Images/{0}", ApplicationWinControl.SplashImage))
                ' Show(True, True) keeps the splash topmost and lets WPF close it automatically
                ' once the application has finished loading.
                objSplash.Show(True, True)
            End If

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Returns True only when all three checks pass: a non-empty registry path, an existing
    ''' calsavex.ini in that folder, and a SQL Server entry in that INI. Each failed check shows its
    ''' own error dialog and returns False. An exception is shown and also yields False. Shared
    ''' members set before a failing check keep their values.
    ''' </summary>
    Private Function GetAppSettings() As Boolean
        Logging.Logger.WriteEntry("GetAppSettings", TraceEventType.Verbose, "")
        Try
            ApplicationWinControl.AppName = "WinControl"

            Dim strMsg, strDetails As String

            Dim strServer As String = RegistryHelper.GetRegString32(RegistryHive.LocalMachine, "Software\Codex\Pfade", "Velvelor", False)
            ' Trailing backslashes are reduced to exactly one, e.g. "D:\Data\Velvelor\\" becomes
            ' "D:\Data\Velvelor\". A missing or empty value leaves the path empty and stops
            ' startup.
            ApplicationWinControl.VelvelorPathServer = If(Not String.IsNullOrEmpty(strServer), strServer.TrimEnd("\"c) & "\", String.Empty)
            If String.IsNullOrEmpty(ApplicationWinControl.VelvelorPathServer) Then
                strMsg = "Fehler beim Überprüfen der Dateipfade."
                strDetails = "ungültiger Eintrag in der Registrierung." & vbCrLf &
                                "Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor." & vbCrLf &
                                "Bitte melden Sie dies dem Fabrikam-Support."
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strDetails, "Details",
                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False

            ElseIf File.Exists(String.Format("{0}\calsavex.ini", ApplicationWinControl.VelvelorPathServer)) = False Then
                strMsg = "Fehler beim Überprüfen der Dateipfade."
                strDetails = "Datei: calsavex.ini im Ordner: " & ApplicationWinControl.VelvelorPathServer & " nicht gefunden. " & vbCrLf &
                                "Möglicherweise ist der Eintrag in der Registrierung (Schlüssel: Software\Codex\Pfade, Zeichenkette: VelveLor) ungültig." & vbCrLf &
                                "Bitte melden Sie dies dem Fabrikam-Support."
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strDetails, "Details",
                                MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False

            End If

            ' The WinControl folder is a sibling of the data folder, and GetFullPath resolves the
            ' "..", e.g. "D:\Data\Velvelor\" gives "D:\Data\WinControl\".
            strServer = String.Format("{0}..\WinControl\", ApplicationWinControl.VelvelorPathServer)
            ApplicationWinControl.WinControlPathServer = Path.GetFullPath(strServer)

            ' The new DataAccess object is stored before its type is checked, so it stays assigned
            ' even when the SQL Server check below fails.
            ApplicationWinControl.DataAccess = New DataAccess
            With ApplicationWinControl.DataAccess
                'MachLogin Einstellungen für SQL Express
                .DatabasePath = String.Format("{0}\Daten", ApplicationWinControl.VelvelorPathServer)

                'MachLogin Einstellungen für SQLServer
                .Server = IniFileHelper.ReadFromIni("Version", "SQLServer", "", String.Format("{0}\calsavex.ini", ApplicationWinControl.VelvelorPathServer))
                .User = IniFileHelper.ReadFromIni("Version", "SQLUser", "", String.Format("{0}\calsavex.ini", ApplicationWinControl.VelvelorPathServer))
                .Password = IniFileHelper.ReadFromIni("Version", "SQLPasswort", "", String.Format("{0}\calsavex.ini", ApplicationWinControl.VelvelorPathServer))
                ' An empty or missing SQLServer entry selects the Jet type. For example, no
                ' SQLServer key in section Version gives an empty string and therefore MSJetDB.
                ' User and password are read either way.
                .DBType = If(String.IsNullOrEmpty(.Server), DataAccess.EnumDBType.MSJetDB, DataAccess.EnumDBType.MSSQLDB)

                ' Only the SQL Server type is accepted, so the Jet type chosen above always ends
                ' startup here.
                If ApplicationWinControl.DataAccess.DBType <> Common.VB.Classes.DataAccess.EnumDBType.MSSQLDB Then
                    strMsg = "Fehler beim Überprüfen der Datenbank-Verbindung."
                    strDetails = "Keine SQL-Server-Datenbank-Verbindung erkannt."
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", strMsg & vbCrLf & vbCrLf & strDetails, "Details",
                                    MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return False
                End If
            End With

            Return True

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Element 0 of the array is the program path, so index 1 holds the first real argument. The
    ''' number is reset to 0 first and stays 0 when no argument is given or the argument is not
    ''' numeric.
    ''' </summary>
    Private Sub GetCommandLineArgs(parrCmdLineArgs As String())
        Logging.Logger.WriteEntry("GetCommandLineArgs", TraceEventType.Verbose, "")
        Try
            ApplicationWinControl.UebergebeneMandantenNr = 0

            If parrCmdLineArgs.Length > 1 Then
                ' IsNumeric also accepts decimals, which CInt rounds, so "12.7" becomes 13. A
                ' value outside the Integer range throws, the catch reports it, and the number
                ' stays 0.
                If IsNumeric(parrCmdLineArgs(1)) Then
                    ApplicationWinControl.UebergebeneMandantenNr = CInt(parrCmdLineArgs(1))
                End If
            End If

        Catch exc As Exception
            CdMsgBox.ShowErr(exc, "", MessageBoxButton.OK)
        End Try
    End Sub

End Class
