' Runs the whole program on application startup. The startup handler parses the command line and
' opens a database connection: FoxPro when no SQL server is given, otherwise SQL Server native. It
' loads user and computer settings and resets a temp folder before showing the main dialog
' modally. On confirmation the dialog's positions are written to the XML file from the command
' line. The process exit code reports the outcome: the position count, 0 on cancel, or -1 on
' failure.
Imports System.Windows

Class Application

    Private Sub Evt_Application_Startup(sender As Object, e As StartupEventArgs) Handles Me.Startup
        Try
            Dim lCmdLineArgs As DataClasses.CmdLineArgs = Utils.CmdLineParser.ParseCmdLine(e.Args)
            ' A parse result of Nothing is treated as fatal: the user gets an error box and the
            ' process exits with -1.
            If IsNothing(lCmdLineArgs) Then
                MessageBox.Show("Die Kommandozeilen-Parameter konnten nicht eingelesen werden.",
                                "Ausschreiben.de - Fehlermeldung",
                                MessageBoxButton.OK, MessageBoxImage.Error)
                Me.Shutdown(-1)
                ' Shutdown does not end the running method, so Exit Sub is needed to keep the code
                ' below from reading the missing arguments.
                Exit Sub
            End If
            
            'DB-Verbindung
            Dim lDA As New Common.VB.Classes.DataAccess With {.DBType = If(String.IsNullOrEmpty(lCmdLineArgs.SqlServer),
                                                                           Common.VB.Classes.DataAccess.EnumDBType.FoxPro,
                                                                           Common.VB.Classes.DataAccess.EnumDBType.SQLSrvnative),
                                                              .Server = lCmdLineArgs.SqlServer,
                                                              .User = lCmdLineArgs.SqlUser,
                                                              .Password = lCmdLineArgs.SqlPassword,
                                                              .DatabasePath = lCmdLineArgs.DbPath}
            'AdE-DB-User-Einstellungen
            Dim user As New Common.VB.Classes.UserDBSettings(lDA, "XVELVELORGlobal", lCmdLineArgs.BenutzerNr.ToString)
             
            'AdE-DB-Computer-Einstellungen
            Dim lclsComputerName As String = $"{Environment.MachineName}\{Environment.UserName}"
            Dim computer As New Common.VB.Classes.UserDBSettings(lDA, "XVELVELORGlobal", lclsComputerName)
             
            'App-Settings
            Dim appSettings As New DataClasses.AppSettings()
            
            ' The trailing separator is trimmed so the join below never yields a double backslash,
            ' e.g. "C:\Temp\" becomes "C:\Temp\Ausschreiben.de".
            Dim lstrTempPath As String = System.IO.Path.GetTempPath().TrimEnd("\"c)
            appSettings.TempPath = $"{lstrTempPath}\Ausschreiben.de"
            
            'temp-Verzeichnisse spülen und anlegen
            Utils.TempPathInitializer.InitTempPath(appSettings.TempPath)
            
            'eigentliches VM mit Parametern initialisieren
            Dim lMainVM As New ViewModels.MainWindowViewModel(appSettings, user, computer) With {.TitelPosHinzuCommandCanExcecute = lCmdLineArgs.TitelEinfuegbar.GetValueOrDefault()}
            
            'Dialog starten
            Dim lMainWin = New MainWindow With {.DataContext = lMainVM}
            ' ShowDialog returns a nullable Boolean, so only an explicit True counts as accept;
            ' both False and Nothing take the cancel path.
            If lMainWin.ShowDialog = True Then
                'angebotspositionen in xml-Datei speichern
                Dim lAusPosXmlWriter = New Utils.AusschreibenPositionenXmlWriter(lMainVM.Positionen)
                lAusPosXmlWriter.WriteXml(lCmdLineArgs.XmlDatei)
                ' The exit code is the number of positions written. A confirmed empty list also
                ' gives 0, the same as a cancel.
                Me.Shutdown(lMainVM.Positionen.Count)
            Else
                Me.Shutdown(0)
            End If
            
        Catch ex As Exception
            ' Any exception during startup, including one from writing the XML, is shown to the
            ' user and ends the process with -1.
            Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Me.Shutdown(-1)
        End Try
    End Sub

End Class
