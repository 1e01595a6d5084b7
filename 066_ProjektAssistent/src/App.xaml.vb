' Starts the program as one modal run inside the Startup handler. The handler turns the Key=Value
' command-line arguments into the AppSettings singleton, starts logging, upgrades the user
' settings, builds repositories over one shared database connection and shows the main window with
' ShowDialog. When the window closes, the view model's XML text is written to the file named on
' the command line. The Finally block then disposes the connection and calls Shutdown on every
' path, including failed parameter checks. GetAppSettings must run before InitLogging, because the
' log path is built from VelvelorPfad, and before the repositories, because they read
' WDDBConnection from the singleton.
Imports System.ComponentModel.Composition.Hosting
Imports System.ComponentModel.Composition.Primitives


Imports System.IO

Imports Telerik.Windows.Documents.FormatProviders.Rtf
Imports Telerik.Windows.Documents.UI.Extensibility


Imports Common.Classes
Imports Common.Classes.Logging
Imports Common.Interfaces

Imports MeldaRo
Imports MeldaRo.Repositories


Imports ProjektAssistent.Classes
Imports ProjektAssistent.ViewModels


Partial Public Class Application
    Inherits System.Windows.Application

#Region "0. Application Startup"

    ' -----------------------------------------------------
    '   11.04.17    0.00.007    erstellen in VS2015
    ' -----------------------------------------------------
    Private Sub Evt_Application_DispatcherUnhandledException(sender As Object, e As System.Windows.Threading.DispatcherUnhandledExceptionEventArgs) Handles Me.DispatcherUnhandledException
        ' The dialog offers OK or Cancel for any exception that reaches the dispatcher: OK keeps
        ' the application running and Cancel calls Shutdown.
        Dim Msg = DialogService.Instance.ShowErr(e.Exception, "Unbehandelte Ausnahme", MsgButton.OKCancel)
        If Msg = MsgResult.Cancel Then
            ' Anwendung wird beendet
            Shutdown()
        End If
        ' Marking the exception handled stops WPF from ending the process on its own, so the
        ' user's choice above alone decides whether the program quits; it is set on both branches.
        e.Handled = True
    End Sub


    ' -----------------------------------------------------
    '   22.03.16    0.00.001    geändert in VS2015
    '   22.03.16    0.00.009    Fehlerbehandlung verbessert
    ' -----------------------------------------------------
    Private Sub Evt_Application_Startup(sender As Object, e As System.Windows.StartupEventArgs) Handles Me.Startup

        ' Everything after this point runs inside one Try. When GetAppSettings returns False, Exit
        ' Sub still passes through Finally, so the application shuts down after the parameter
        ' message instead of staying alive with no window.
        Try
            ' RadComposition-Init -------------------------------------------------------------
            RadCompositionInitializer.Catalog = New TypeCatalog(GetType(RtfFormatProvider))
            '-------------------------------------------------------------------------------

            ' 1. -----------------------------------------------
            ' Aufruf-Parameter und WD-Konfiguration auswerten

            ' Das Übergeben der Parameter über die Datei, für die das Doppelklick-Ereignis ausgelöst wurde,
            ' ist NICHT vorgesehen! 
            ' In diesem Fall e.Args.Count=0 und die Datei kann so natürlich auch nicht eingelesen werden!
            ' In diesem Fall muss daher wie sonst auch auf die Standard-Variante ohne Parameter verfahren werden!

            If GetAppSettings(e.Args) = False Then Exit Sub

            ' 2. -----------------------------------------------
            ' Logging initialisieren

            InitLogging()
            ' Logging starts only after GetAppSettings because the log path is built from
            ' VelvelorPfad. Errors found while checking parameters are shown in a dialog and
            ' never logged.
            Common.Classes.Logging.Logger.WriteEntry("> Application_Startup", System.Diagnostics.TraceEventType.Verbose, "")

            ' 4. -----------------------------------------------
            ' Einstellungen (UserConfigSettings) aktualisieren

            UpgradeMySettings()


            ' Initialisierungen
            ' ================================================================================================
            Dim repoWLGruppe As WLGruppeRepository = New WLGruppeRepository(AppSettings.Instance.WDDBConnection)
            ' All repositories receive the same WDDBConnection instance created in GetAppSettings,
            ' and the Finally block below disposes that shared instance after the window has
            ' closed.
            Dim repoLeistungReihenfolge As LeistungReihenfolgeRepository = New LeistungReihenfolgeRepository(AppSettings.Instance.WDDBConnection)
            Dim repoArtikelReihenfolge As ArtikelReihenfolgeRepository = New ArtikelReihenfolgeRepository(AppSettings.Instance.WDDBConnection)

            ' The password repository is not configured further here and goes straight to the view
            ' model as its last constructor argument.
            Dim repoVelveLorPasswd As Velvelor_PasswdRepository = New Velvelor_PasswdRepository(AppSettings.Instance.WDDBConnection)

            Dim repoArtikel As New ArtikelRepository(AppSettings.Instance.WDDBConnection)
            ' Names are added to the repository's PropertiesFilter before the repository is handed
            ' to the view model, so the filter is complete when the view model first uses it.
            With repoArtikel.PropertiesFilter
                .Add("RecordNr")
                .Add("ArtikelNr")
                .Add("MatchCode")
                .Add("Kurztext")
                .Add("Mengeneinheit")
                .Add("NettoEK")
                .Add("Lagerpreis")
                .Add("Streckenpreis")
                .Add("Langtext")
                .Add("ArtikelBild")
                .Add("Reihenfolge")        ' nur bei Info in msgBox
            End With

            ' Fills the PropertiesFilter for the Leistung repository with the same pattern as for
            ' Artikel, including the three group names.
            Dim repoLeistung As New LeistungRepository(AppSettings.Instance.WDDBConnection)
            With repoLeistung.PropertiesFilter
                .Add("RecordNr")
                .Add("LeistNr")
                .Add("Kurztext")
                .Add("Langtext")
                .Add("Mengeneinheit")
                .Add("Festpreis")
                .Add("Fremdkosten")
                .Add("Lohnminuten")
                .Add("MatKosten")
                .Add("Bilder")
                .Add("Lohngruppe")
                .Add("Materialgruppe")
                .Add("Fremdgruppe")
            End With

            ' Project positions get the shortest filter: number, kind, name, target and actual
            ' quantity and unit.
            Dim repoProjektPosition As New ProjektPositionRepository(AppSettings.Instance.WDDBConnection)
            With repoProjektPosition.PropertiesFilter
                .Add("RecordNr")
                .Add("PosArt")
                .Add("Nr")
                .Add("Bezeichnung")
                .Add("SollMenge")
                .Add("IstMenge")
                .Add("Mengeneinheit")
            End With

            ' Posbestell-Fenster anzeigen
            ' ================================================================================================

            Dim MainWindow As New MainWindow
            ' The theme string is guaranteed non-empty here because GetAppSettings rejects a
            ' missing TelerikTheme parameter, and it is applied before the DataContext is set and
            ' the window is shown.
            DialogService.Instance.SetTelerikTheme(MainWindow, AppSettings.Instance.TelerikTheme)

            ' Reading MitAufmass.Value cannot throw here, because GetAppSettings only returns True
            ' after MitAufmass was set to True or False.
            Dim MainWindowViewModel As New MainWindowViewModel(
                repoWLGruppe, repoLeistung, repoArtikel, repoProjektPosition, repoLeistungReihenfolge, repoArtikelReihenfolge,
                AppSettings.Instance.Konfig, AppSettings.Instance.MitAufmass.Value, AppSettings.Instance.PrjNr,
                AppSettings.Instance.VariantenNr, AppSettings.Instance.LfdNr, AppSettings.Instance.BenutzerNr,
                repoVelveLorPasswd)
            MainWindow.DataContext = MainWindowViewModel
            ' ShowDialog blocks until the main window closes; only then does the code below read
            ' the result from the view model.
            MainWindow.ShowDialog()

            ' When the view model leaves ProjektPosXMLText empty or Nothing, no file is written
            ' and any existing file at XMLDateiPfad stays as it was.
            If Not String.IsNullOrEmpty(MainWindowViewModel.ProjektPosXMLText) Then
                ' gefilterten ProjektPosXML-Text in Datei speichern
                Dim xFullFileName = AppSettings.Instance.XMLDateiPfad
                ' The read-only flag is cleared first because File.WriteAllText cannot overwrite a
                ' read-only file and would throw into the Catch below.
                If File.Exists(xFullFileName) Then FileHelper.SetFileAttributeReadOnly(xFullFileName, False)
                ' WriteAllText replaces the whole file, and Encoding.UTF8 writes a byte order mark
                ' before the text.
                File.WriteAllText(xFullFileName, MainWindowViewModel.ProjektPosXMLText, System.Text.Encoding.UTF8)
            End If

        Catch ex As Exception

            '  a) Fehler-Ausnahme (Standard-)Dialog-Fenster anzeigen

            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
            ' danach: Shutdown() in Finally...

        Finally
            ' Dispose has its own Try so that no failure there can stop the Shutdown below;
            ' WDDBConnection is still Nothing when validation stopped before the connection was
            ' built, and that exception is swallowed here.
            Try
                ' DBConnection ist IDisposable
                AppSettings.Instance.WDDBConnection.Dispose()
            Catch ex As Exception

            End Try

            ' Shutdown runs on the success, validation-failure and exception paths alike, so the
            ' process always ends when this handler finishes.
            Shutdown()
        End Try   ' Try Catch
    End Sub

    ' -----------------------------------------------------
    '   11.04.17    0.00.007    erstellen in VS2015
    '                           Auswertung der Übergabe-Parameter
    ' -----------------------------------------------------
    Private Function GetAppSettings(ByVal pCmdLineArgs() As String) As Boolean

        ' Returns True only when every required parameter passed its check. Otherwise exactly one
        ' message is shown: either a ShowMsg followed by Exit Try, or ShowErr for an exception.
        ' Values assigned before the failure stay on the singleton.
        Dim xRet As Boolean = False
        Try
            Dim xStr As String = ""
            Dim xInt As Integer = 0
            Dim xDbl As Double = 0
            Dim xBool As Nullable(Of Boolean)

            ' Keys are compared ignoring case, so "lfdnr=3" on the command line satisfies the
            ' lookup for "LfdNr".
            Dim xDict As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
            For i As Integer = 0 To pCmdLineArgs.Length - 1
                Dim argStr As String = pCmdLineArgs(i)
                ' The split happens at the first '=' only, so a value may itself contain '='. For
                ' example, "XMLDateiPfad=C:\a=b.xml" gives the key "XMLDateiPfad" and the value
                ' "C:\a=b.xml".
                Dim Pos = argStr.IndexOf("=")
                Dim xKey As String
                If Pos >= 0 Then
                    xKey = argStr.Substring(0, Pos)
                Else
                    ' An argument without '=' becomes a key with an empty value, so a bare "PrjNr"
                    ' is found by TryGetValue but then fails the empty check.
                    xKey = argStr
                End If

                Dim xValue As String
                If Pos >= 0 Then
                    xValue = argStr.Substring(Pos + 1)
                Else
                    xValue = ""
                End If
                ' Dictionary.Add throws on a repeated key, including case variants such as
                ' "LfdNr=1 lfdnr=2". The Catch below shows that exception and the function returns
                ' False.
                xDict.Add(xKey, xValue)
            Next

            With AppSettings.Instance
                ' ------------------------------------------------------------------------------------------
                .ViewModelLocator = CType(Resources("Locator"), ViewModelLocator)
                .UserSettings = New UserConfigSettings(My.Settings)
                ' Telerik.Windows.Controls.RadMetroTheme: BaseDark, Default, Vista, Windows7
                .TelerikTheme = ""
                ' TelerikTheme was cleared just above, replacing the class default "Vista", so a
                ' missing parameter is reported rather than silently falling back to a theme.
                If xDict.TryGetValue("TelerikTheme", xStr) Then .TelerikTheme = xStr
                If String.IsNullOrEmpty(.TelerikTheme) Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'TelerikTheme' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    ' Exit Try skips the rest of the block, including xRet = True, so the function
                    ' returns False.
                    Exit Try
                End If

                .LfdNr = 0
                If xDict.TryGetValue("LfdNr", xStr) Then
                    ' A failed parse is forced to the sentinel 0, which the next check rejects.
                    ' "LfdNr=5" gives 5, while "LfdNr=abc" and "LfdNr=0" are both refused.
                    If Integer.TryParse(xStr, xInt) Then Else xInt = 0
                    .LfdNr = xInt
                End If
                If .LfdNr < 1 Then
                    DialogService.Instance.ShowMsg(
                             String.Format("Parameter 'LfdNr' fehlt oder falsches Format. (Bsp. für gültiges Format: LfdNr=1)"),
                             "ProjektAssistent - Parameter-Prüfung",
                             MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If
                ' ------------------------------------------------------------------------------------------
                .VelvelorPfad = ""
                If xDict.TryGetValue("VelvelorPfad", xStr) Then .VelvelorPfad = xStr
                If String.IsNullOrEmpty(.VelvelorPfad) Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'VelvelorPfad' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If
                ' ------------------------------------------------------------------------------------------
                .PrjNr = ""
                If xDict.TryGetValue("PrjNr", xStr) Then .PrjNr = xStr
                If String.IsNullOrEmpty(.PrjNr) Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'PrjNr' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If
                ' ------------------------------------------------------------------------------------------
                .MitAufmass = Nothing
                ' Only the integers 0 and 1 are accepted. "MitAufmass=true" or "MitAufmass=2"
                ' leaves the value Nothing and produces the format message.
                If xDict.TryGetValue("MitAufmass", xStr) Then
                    If Integer.TryParse(xStr, xInt) Then
                        If xInt = 0 Then .MitAufmass = False
                        If xInt = 1 Then .MitAufmass = True
                    End If
                End If
                If IsNothing(.MitAufmass) Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'MitAufmass' fehlt oder falsches Format. (Bsp. für gültiges Format: MitAufmass=1)"),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If
                ' ------------------------------------------------------------------------------------------
                .VariantenNr = -1
                ' Here the sentinel is -1 because 0 is a valid VariantenNr; only negative or
                ' unparsable values are refused.
                If xDict.TryGetValue("VariantenNr", xStr) Then
                    If Integer.TryParse(xStr, xInt) Then Else xInt = -1
                    .VariantenNr = xInt
                End If
                If .VariantenNr < 0 Then
                    DialogService.Instance.ShowMsg(
                             String.Format("Parameter 'VariantenNr' fehlt oder falsches Format. (Bsp. für gültiges Format: VariantenNr=0)"),
                             "ProjektAssistent - Parameter-Prüfung",
                             MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If
                ' ------------------------------------------------------------------------------------------
                .BenutzerNr = -1
                ' BenutzerNr uses the same -1 sentinel, so BenutzerNr=0 passes the check.
                If xDict.TryGetValue("BenutzerNr", xStr) Then
                    If Integer.TryParse(xStr, xInt) Then Else xInt = -1
                    .BenutzerNr = xInt
                End If
                If .BenutzerNr < 0 Then
                    DialogService.Instance.ShowMsg(
                             String.Format("Parameter 'BenutzerNr' fehlt oder falsches Format. (Bsp. für gültiges Format: BenutzerNr=104)"),
                             "ProjektAssistent - Parameter-Prüfung",
                             MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If

                ' ------------------------------------------------------------------------------------------
                Dim xHwndPosErf As Integer = 0
                If xDict.TryGetValue("HwndPosErf", xStr) Then
                    If Integer.TryParse(xStr, xInt) Then Else xInt = 0
                    xHwndPosErf = xInt
                End If
                ' Every nonzero integer is accepted, negative ones included, and is wrapped
                ' unchanged into an IntPtr.
                If xHwndPosErf = 0 Then
                    DialogService.Instance.ShowMsg(
                             String.Format("Parameter 'HwndPosErf' fehlt oder falsches Format. (Bsp. für gültiges Format: HwndPosErf=461452)"),
                             "ProjektAssistent - Parameter-Prüfung",
                             MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                Else
                    .HwndPosErf = New System.IntPtr(xHwndPosErf)
                End If
                ' ------------------------------------------------------------------------------------------
                .XMLDateiPfad = ""
                If xDict.TryGetValue("XMLDateiPfad", xStr) Then .XMLDateiPfad = xStr
                If String.IsNullOrEmpty(.XMLDateiPfad) Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'XMLDateiPfad' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If

                ' ------------------------------------------------------------------------------------------
                ' Datenbank initialisieren
                ' 
                Dim xFirmaNr As Integer = 0
                Dim xDBType As DBType = Nothing
                Dim xFileName As String = ""

                Dim xSQLServer As String = ""
                Dim xSQLUser As String = ""
                Dim xSQLPassword As String = ""
                Dim xSQLDBFirmaPrefix As String = ""

                xFirmaNr = 0
                ' FirmenNr must parse to a positive integer; 0, negative numbers and text are all
                ' refused with the same message.
                If xDict.TryGetValue("FirmenNr", xStr) Then
                    If Integer.TryParse(xStr, xInt) Then Else xInt = 0
                    xFirmaNr = xInt
                End If
                If xFirmaNr <= 0 Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'FirmenNr' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If

                xDBType = Nothing
                If xDict.TryGetValue("DBType", xStr) Then
                    ' ToLower makes the match case-insensitive, so "SQL" and "Jet" are accepted.
                    ' Any other text leaves xDBType at its initial value, which is reported as a
                    ' missing parameter.
                    Select Case xStr.ToLower()
                        Case "sql" : xDBType = DBType.MSSQL
                        Case "jet" : xDBType = DBType.JET_OLDB
                    End Select
                End If
                If xDBType = Nothing Then
                    DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'DBType' fehlt."),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                    Exit Try
                End If

                ' For JET only the folder <VelvelorPfad>\Daten is passed and the SQL values
                ' stay empty. For MSSQL the server and user are required, but the password may
                ' be empty.
                If xDBType = DBType.JET_OLDB Then
                    ' For example, VelvelorPfad "C:\Velvelor" gives "C:\Velvelor\Daten", while
                    ' server, user and password stay empty.
                    xFileName = Path.Combine(.VelvelorPfad, "Daten")
                ElseIf xDBType = DBType.MSSQL Then
                    xSQLServer = ""
                    If xDict.TryGetValue("SQLServer", xStr) Then xSQLServer = xStr
                    If String.IsNullOrEmpty(xSQLServer) Then
                        DialogService.Instance.ShowMsg(
                                    String.Format("Parameter 'SQLServer' fehlt."),
                                    "ProjektAssistent - Parameter-Prüfung",
                                    MsgButton.OK, MsgImage.Error, MsgResult.None)
                        Exit Try
                    End If

                    xSQLUser = ""
                    If xDict.TryGetValue("SQLUser", xStr) Then xSQLUser = xStr
                    If String.IsNullOrEmpty(xSQLUser) Then
                        DialogService.Instance.ShowMsg(
                                    String.Format("Parameter 'SQLUser' fehlt."),
                                    "ProjektAssistent - Parameter-Prüfung",
                                    MsgButton.OK, MsgImage.Error, MsgResult.None)
                        Exit Try
                    End If

                    xSQLPassword = ""
                    ' A missing SQLPassword is not reported; the empty string is passed on.
                    If xDict.TryGetValue("SQLPassword", xStr) Then xSQLPassword = xStr

                End If

                ' The connection is built before the Konfig checks. A later failure therefore
                ' still leaves a connection on the singleton, which the Finally block in the
                ' Startup handler disposes.
                .WDDBConnection = New WDDBConnection(xDBType, xSQLServer, xSQLUser, xSQLPassword, xFileName, xFirmaNr, 10)


                ' ------------------------------------------------------------------------------------------
                .Konfig = New Konfig()
                With .Konfig
                    Dim xSchriftgroesse As Double = -1
                    If xDict.TryGetValue("Schriftgroesse", xStr) Then
                        ' Parsing uses InvariantCulture with NumberStyles.Float, so "9.5" is read
                        ' as 9.5. "9,5" fails, because Float does not allow a comma, and it
                        ' becomes the sentinel -1.
                        If Double.TryParse(xStr, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, xDbl) Then Else xDbl = -1
                        xSchriftgroesse = xDbl
                    End If
                    ' Values up to 1 are refused. An accepted value is stored one point smaller,
                    ' so Schriftgroesse=9.5 becomes 8.5 and the stored size is always above 0.
                    If xSchriftgroesse <= 1 Then
                        DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'Schriftgroesse' fehlt oder falsches Format. (Bsp. für gültiges Format: Schriftgroesse=9.5)"),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                        Exit Try
                    Else
                        ' Schriftgroesse - 1pt, wegen MS-Office-Anomalie:
                        .SetSchriftgroessePt(xSchriftgroesse - 1)
                    End If
                    ' ------------------------------------------------------------------------------------------
                    .NKStellen = -1
                    If xDict.TryGetValue("NKStellen", xStr) Then
                        If Integer.TryParse(xStr, xInt) Then Else xInt = -1
                        .NKStellen = xInt
                    End If
                    ' NKStellen=0 is valid; only negative or unparsable input is refused.
                    If .NKStellen < 0 Then
                        DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'NKStellen' fehlt oder falsches Format. (Bsp. für gültiges Format: NKStellen=3)"),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                        Exit Try
                    End If
                    ' ------------------------------------------------------------------------------------------
                    xBool = Nothing
                    ' Like MitAufmass, this parameter accepts only the integers 0 and 1, through
                    ' the nullable xBool, and copies the value into Konfig only when it was set.
                    If xDict.TryGetValue("ReihenfolgeBenutzerSpez", xStr) Then
                        If Integer.TryParse(xStr, xInt) Then
                            If xInt = 0 Then xBool = False
                            If xInt = 1 Then xBool = True
                        End If
                    End If
                    If IsNothing(xBool) Then
                        DialogService.Instance.ShowMsg(
                            String.Format("Parameter 'ReihenfolgeBenutzerSpez' fehlt oder falsches Format. (Bsp. für gültiges Format: ReihenfolgeBenutzerSpez=1)"),
                            "ProjektAssistent - Parameter-Prüfung",
                            MsgButton.OK, MsgImage.Error, MsgResult.None)
                        Exit Try
                    Else
                        .ReihenfolgeBenutzerSpez = xBool.Value
                    End If

                    ' ------------------------------------------------------------------------------------------
                    .PositionsFarben = New PositionsFarben
                    ' The colours are read from <VelvelorPfad>\Daten\Projekt.ini.
                    .PositionsFarben.ReadFromIni(Path.Combine(AppSettings.Instance.VelvelorPfad, "Daten\Projekt.ini"))

                    ' The title names are built from VelvelorPfad and loaded here, so they are
                    ' available before the view model is constructed.
                    .TitelBez = New TitelBezeichnungen(AppSettings.Instance.VelvelorPfad)
                    .TitelBez.Load()

                End With

            End With

            ' Reached only when every check passed and none of the constructors or loads above
            ' threw.
            xRet = True
        Catch ex As Exception
            ' Exceptions from the argument split, the connection constructor, the INI reading or
            ' TitelBez.Load end here and give False.
            DialogService.Instance.ShowErr(ex, "", MsgButton.OK)
        End Try

        Return xRet
    End Function

    ''' <summary>
    ''' The log file is
    ''' &lt;VelvelorPfad&gt;\ProjektAssistent\Log\&lt;Machine&gt;.&lt;User&gt;.ProjektAssistentAppLog.svclog,
    ''' one per machine and user. TrimEnd prevents a doubled backslash when VelvelorPfad ends
    ''' with "\".
    ''' </summary>
    Private Sub InitLogging()

        ' The switch level passed here is "Information", and the trailing note lists the other
        ' level names.
        Dim xTraceSource As System.Diagnostics.TraceSource = TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", False)   ' .Off, .Error, .Warning, .Information, .Verbose, .All
        Dim xTraceListener As CdTraceListener = New CdTraceListener(
            AppSettings.Instance.VelvelorPfad.TrimEnd("\"c) &
            "\ProjektAssistent\Log\" &
            System.Environment.MachineName & "." & System.Environment.UserName & ".ProjektAssistentAppLog.svclog")

        ' The listener's maximum file size is set to 3 MB before the listener is attached to the
        ' source.
        xTraceListener.MaxFileSizeMB = 3
        xTraceSource.Listeners.Add(xTraceListener)
        ' Registers the source with the shared Logger, so later Logger.WriteEntry calls, like the
        ' one in Startup, go to this listener.
        Logger.AddTraceSource(xTraceSource, True)
        Return
    End Sub

    Private Sub UpgradeMySettings()

        Dim mySet As My.MySettings = My.Settings

        ' Kap. 2.11  MySettings, Seite 37: 
        ' Update the user settings if they are from an older version of the application
        If mySet.UpgradeNewRelease = True Then
            ' When the flag is True, Upgrade pulls the user settings from the previous application
            ' version. Clearing the flag and saving makes this copy happen only once, until the
            ' flag is True again.
            mySet.Upgrade()
            mySet.UpgradeNewRelease = False
            mySet.Save()
        End If
    End Sub

#End Region

End Class
