' Main window event handling: settings buttons, view toggles, dialog launchers and the window's
' lifetime. The settings handlers copy grid, checkbox and numeric-field values into the shared
' AppSettings object and into My.Settings, and save chosen company settings to the database by
' field name. Startup has two stages. Loaded sets up logging and controls and then sets
' _bolMainLoaded; ContentRendered then checks licensing, document management and customer data,
' and calls StartAsync only if every check passes, shutting the application down otherwise.
' Closing writes the per-user view settings and calls My.Settings.Save, which also stores the
' colours and thresholds set by the other handlers.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Telerik.Windows.Controls
Imports Common.VB.Classes
Imports DataObjects
Imports System.Windows.Threading
Imports System.Windows.Media

Partial Public Class Main
    Inherits Window

#Region "Main-Controls"
    ''' <summary>
    ''' The calendar toggle resizes rowProjektkalender from the current rendered height of
    ''' rowProjektübersicht.
    ''' </summary>
    Friend WithEvents rowProjektübersicht As RowDefinition
    Friend WithEvents rowProjektkalender As RowDefinition
    ''' <summary>
    ''' The Tag of the selected item is stored as My.Settings.Ansicht when the window closes in
    ''' non-infoboard mode.
    ''' </summary>
    Friend WithEvents radcboAnsicht As RadComboBox
    ''' <summary>
    ''' The Tag of the selected item is passed as a string to the site-manager calendar view model.
    ''' </summary>
    Friend WithEvents radcboBauleiter As RadComboBox
    Friend WithEvents Jahresübersicht As Jahresübersicht
    Friend WithEvents ProjektÜbersichtBauleiter As ProjektÜbersichtBauleiter
    Friend WithEvents ProjektÜbsersichtGeräte As ProjektÜbersichtGeräte
    Friend WithEvents ProjektÜbersichtMitarbeiter As ProjektÜbersichtMitarbeiter

    Friend WithEvents chkFunktionsleiste As CheckBox
    Friend WithEvents chkProjektKalender As CheckBox
    Friend WithEvents radgrdFarben As RadGridView
    Friend WithEvents chkSamstagArbeit As CheckBox
    Friend WithEvents chkGeräteAnzeigen As CheckBox
    Friend WithEvents chkFahrzeugeAnzeigen As CheckBox
    ''' <summary>
    ''' Threshold inputs, copied to EinstellungenFirma.AuslastungWert1 to AuslastungWert3 when the
    ''' traffic-light settings are applied.
    ''' </summary>
    Friend WithEvents radnumAmpel1 As RadNumericUpDown
    Friend WithEvents radnumAmpel2 As RadNumericUpDown
    Friend WithEvents radnumAmpel3 As RadNumericUpDown
    ''' <summary>
    ''' Only the Foreground brushes of these bars are read, as the three utilisation colours.
    ''' </summary>
    Friend WithEvents radprgFarbeAuslastung1 As RadProgressBar
    Friend WithEvents radprgFarbeAuslastung2 As RadProgressBar
    Friend WithEvents radprgFarbeAuslastung3 As RadProgressBar

    ''' <summary>
    ''' Source of the session-only cutoff date compared with AppSettings.StichtagRückwirkend.
    ''' </summary>
    Friend WithEvents raddtpStichtagRückwirkend As RadDatePicker
    Friend WithEvents btnRefreshMitarbeiterAuslastung6Monate As System.Windows.Controls.Button
    Friend WithEvents btnRefreshProjektarten As System.Windows.Controls.Button
#End Region

    ''' <summary>
    ''' Applies the colour grid. Each row is copied into a new Farbe in a fresh AppSettings.Farben
    ''' list, and each known label is mirrored into its My.Settings colour. The handler then stores
    ''' the vehicle, device and Saturday flags, saves only SamstagArbeit to the database, reloads
    ''' the project overview and returns to the projects tab.
    ''' </summary>
    Private Sub Event_radbtnFarbenBauphasenÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnFarbenBauphasenÜbernehmen.Click
        Try
            ' The grid must be bound to a List(Of Farbe); any other source makes the cast or the
            ' loop fail, and the catch block reports it.
            Dim hsh_Farben As List(Of Farbe) = CType(radgrdFarben.ItemsSource, List(Of Farbe))
            Dim bc As BrushConverter = New BrushConverter
            ' AppSettings.Farben is replaced rather than appended to, so a row that is no longer
            ' in the grid is also gone from the stored list.
            AppSettings.Farben = New List(Of Farbe)
            For Each fa As Farbe In hsh_Farben
                AppSettings.Farben.Add(New Farbe With {.Bezeichnung = fa.Bezeichnung, .SaveConfig = fa.SaveConfig, .Farbe = fa.Farbe})

                ' Fourteen labels have a per-user setting. A row with any other label still goes
                ' into AppSettings.Farben but is not written to My.Settings.
                Select Case fa.Bezeichnung
                    Case "Bauphase-1"
                        My.Settings.BauphaseColor1 = fa.Farbe
                    Case "Bauphase-2"
                        My.Settings.BauphaseColor2 = fa.Farbe
                    Case "Bauphase-3"
                        My.Settings.BauphaseColor3 = fa.Farbe
                    Case "Bauphase-4"
                        My.Settings.BauphaseColor4 = fa.Farbe
                    Case "Bauphase-5"
                        My.Settings.BauphaseColor5 = fa.Farbe
                    Case "Bauphase-6"
                        My.Settings.BauphaseColor6 = fa.Farbe
                    Case "Bauphase-7"
                        My.Settings.BauphaseColor7 = fa.Farbe
                    Case "Bauphase-8"
                        My.Settings.BauphaseColor8 = fa.Farbe
                    Case "Bauphase-9"
                        My.Settings.BauphaseColor9 = fa.Farbe
                    Case "Bauphase-10"
                        My.Settings.BauphaseColor10 = fa.Farbe
                    Case "Reparatur"
                        My.Settings.ReparaturColor = fa.Farbe
                    Case "Geräte"
                        My.Settings.GeräteColor = fa.Farbe
                    Case "abgeschlossene Bauphasen"
                        My.Settings.BauphaseAbgeschlossenColor = fa.Farbe
                    Case "Projektkalender"
                        My.Settings.BauphaseProjektkalenderColor = fa.Farbe
                End Select
            Next

            '''''eintragen geänderte Farbeinstellungen in appsettings
            My.Settings.FahrzeugeAnzeigen = chkFahrzeugeAnzeigen.IsChecked.Value
            ' My.Settings values changed here are written to disk when the Closing handler calls
            ' My.Settings.Save.
            My.Settings.GeräteAnzeigen = chkGeräteAnzeigen.IsChecked.Value
            ' Nullable.Equals maps an unset (Nothing) check state to False.
            AppSettings.EinstellungenFirma.SamstagArbeit = Nullable.Equals(chkSamstagArbeit.IsChecked, True)

            Dim ErrMsg As String = ""
            ' The field list limits the database update to SamstagArbeit. ErrMsg is filled by
            ' reference; a failure is only reported, and the in-memory value stays changed.
            BZPData.ProjektData.UpdateXBZPEinstellungen(AppSettings.EinstellungenFirma, ErrMsg, New List(Of String) From {"SamstagArbeit"})
            If Not String.IsNullOrEmpty(ErrMsg) Then
                Dim strShortMsg As String = "Fehler beim Speichern der Bauphasen-Einstellungen."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strShortMsg, "Fehlermeldung", strShortMsg & vbNewLine & vbNewLine & ErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

            ' The overview is reloaded so the new colours and flags show up.
            SetDataProjektÜbersicht("", False, DateTime.MinValue, False)
            radobiProjekte.IsSelected = True
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnFarbenBauphasenÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Opens the final-invoice check modally, and only when table Projek_Vormaske exists; otherwise
    ''' it returns without a message.
    ''' </summary>
    Private Sub Event_btnRechnungPrüfen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnRechnungPrüfen.Click
        Try
            If Not BZPData.ProjektData.TableExists("Projek_Vormaske") Then
                Exit Sub
            End If
            Dim win As New SchlussRechnungCheck
            win.ShowDialog()

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnSchlussrechnung_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' The overview is reloaded only when the modal dialog sets its Refresh flag, so closing the
    ''' dialog without changes costs no reload.
    ''' </summary>
    Private Sub Event_btnGerüstPlanung_Click(sender As Object, e As RoutedEventArgs) Handles radbtnGerüstPlanung.Click
        Try

            Dim win As New GerüstPlanung(Nothing)
            win.ShowDialog()
            If win.Refresh Then
                SetDataProjektÜbersicht("", False, DateTime.MinValue, True)
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnSchlussrechnung_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Shared by both refresh buttons; the sender's identity decides which chart is rebuilt.
    ''' </summary>
    Private Sub Event_btnRefreshChart_Click(sender As Object, e As RoutedEventArgs) Handles btnRefreshMitarbeiterAuslastung6Monate.Click, btnRefreshProjektarten.Click
        Try
            If sender Is btnRefreshMitarbeiterAuslastung6Monate Then
                SetChartDataAuslastung6Monate()
            ElseIf sender Is btnRefreshProjektarten Then
                SetChartDataAuswerungProjektArten()
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnRefresh_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Moves the scheduler of the configured default view to today; a default view other than
    ''' Standard or Kolonnenplanung is left unchanged.
    ''' </summary>
    Private Sub Event_btnToday_Click(sender As Object, e As RoutedEventArgs)
        Try
            If AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Standard Then
                radSchedProjektÜbersicht.CurrentDate = DateTime.Today
            ElseIf AppSettings.EinstellungenFirma.AnsichtDefaultEnum = Common.VB.Data.Entities.XBZPEinstellungen.EnumPlanungsAnsicht.Kolonnenplanung Then
                Kolonnenplanung.radschedKolonnenÜbersicht.CurrentDate = DateTime.Today
            End If
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_btnToday_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' GetValueOrDefault treats an unset check state as unchecked, so the panel is then unpinned.
    ''' </summary>
    Private Sub Event_chkFunktionsleiste_Checked(sender As Object, e As RoutedEventArgs) Handles chkFunktionsleiste.Checked, chkFunktionsleiste.Unchecked
        Try
            With radpanFunktionsleiste
                If chkFunktionsleiste.IsChecked.GetValueOrDefault Then
                    .IsPinned = True
                Else
                    .IsPinned = False
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_chkFunktionsleiste_Checked()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Showing the calendar loads the year overview once, sizes the row and gives the three
    ''' calendars new view models built from AppSettings.ProjektÜbersichtBauphasen, so they show the
    ''' current phase data. Hiding sets the row height to 0 and keeps the bound data.
    ''' </summary>
    Private Sub Event_chkProjektKalender_Checked(sender As Object, e As RoutedEventArgs) Handles chkProjektKalender.Checked, chkProjektKalender.Unchecked
        Try
            With rowProjektkalender
                If chkProjektKalender.IsChecked.GetValueOrDefault Then

                    ' The year overview is loaded only while its ItemsSource is still Nothing, so
                    ' later toggles reuse the loaded data.
                    If IsNothing(Jahresübersicht.radtliJahresübersicht.ItemsSource) Then
                        Jahresübersicht.SetDataJahresübersicht()
                    End If

                    ' The ratio is taken from the layout at the moment of the toggle: an overview
                    ' row 500 px high gives a calendar row of 500 × 0.4 = 200 px.
                    Dim dblHeightSchedProjekt As Double = rowProjektübersicht.ActualHeight
                    .Height = New GridLength(dblHeightSchedProjekt * 0.4)

                    Me.Cursor = Cursors.Wait
                    Dim strBauleiter As String = ""
                    ' With no site manager selected, the view model receives an empty string.
                    If Not IsNothing(radcboBauleiter.SelectedItem) Then
                        strBauleiter = CType(CType(radcboBauleiter.SelectedItem, RadComboBoxItem).Tag, String)
                    End If

                    ProjektÜbersichtBauleiter.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtBauleiter(AppSettings.ProjektÜbersichtBauphasen, strBauleiter)
                    ProjektÜbsersichtGeräte.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtGeräte(AppSettings.ProjektÜbersichtBauphasen)
                    ProjektÜbersichtMitarbeiter.radschedProjektKalender.DataContext = New ViewModelProjektÜbersichtMitarbeiter(AppSettings.ProjektÜbersichtBauphasen)

                    ' The observation-period filter runs after all three DataContexts are set.
                    SetFilterBeobachtungszeitraumÜbersichtBauleiter()

                    ' Setting the cursor to Nothing restores the inherited cursor after the wait
                    ' cursor.
                    Me.Cursor = Nothing
                Else
                    .Height = New GridLength(0)
                End If
            End With
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_chkProjektKalender_Checked()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' The slider value goes to the infoboard setting or to the default setting, depending on the
    ''' mode; the view selection is saved only in default mode.
    ''' </summary>
    Private Sub Event_Main_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            If AppSettings.Infoboard Then
                My.Settings.VisibleWeeksInfoboard = radsldVisibleWeeks.Value
            Else
                My.Settings.VisibleWeeksDefault = radsldVisibleWeeks.Value
                My.Settings.Ansicht = CType(radcboAnsicht.SelectedItem, RadComboBoxItem).Tag
            End If

            ' Save writes every My.Settings change made in this session, including colours and
            ' thresholds from the settings handlers.
            My.Settings.Save()

            ' ExitProjekt runs only when AppSettings.PrjChanged is set, and always before the
            ' application shuts down.
            If AppSettings.PrjChanged Then ExitProjekt()
            My.Application.Shutdown()
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_Main_Closing()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Startup gate that runs once the window content is first rendered. In order: the license
    ''' check, reading the licenses, optional document-management setup for module 1600, and the
    ''' customer record; only then come the infoboard layout and StartAsync. Each failed step shuts
    ''' the application down and leaves the handler.
    ''' </summary>
    Private Sub Event_Main_ContentRendered(sender As Object, ByVal e As System.EventArgs) Handles Me.ContentRendered
        ' Set only after all checks pass. The catch block uses it so an exception during the
        ' checks ends the application, while an exception in SetViewModeInfoboard or StartAsync
        ' leaves it running.
        Dim blnStarted As Boolean = False   'Flag ob die Anwendung schon gestartet wurde

        Try

            ' The connection string is split into server, password and user because the license
            ' check takes them as separate arguments.
            Dim objConnStrBuilder As New SqlConnectionStringBuilder(AppSettings.ConnectionString_SQLClient)
            Dim strDBData As String = objConnStrBuilder.DataSource
            Dim strDBPwd As String = objConnStrBuilder.Password
            Dim strDBUser As String = objConnStrBuilder.UserID


            'Lizenzierung ermitteln: Rückgabe via Referenz
            Dim ilzLizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing

            Dim strLicenseStore As String = PathHelper.GetProgramDataDirectory & "\Calvario\Client\WinLizenzierung"
            Dim strDataPath As String = AppSettings.VelvelorPathServer & "Daten"
            ' LizenzPruefung returns the license object by reference; a False result ends the
            ' application before that object is used.
            If Not Lizenzierung.LizenzPruefung(Me, strLicenseStore, strDataPath, strDBData, strDBPwd, strDBUser, 200, ilzLizenzierung) Then
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If
            ' Reading the licenses reports failure through LastError, not by an exception, so a
            ' non-empty LastError is treated as fatal.
            ilzLizenzierung.LizenzenEinlesen()

            If Not String.IsNullOrEmpty(ilzLizenzierung.LastError) Then
                Dim strShortMsg As String = "Fehler beim Einlesen der Lizenz-Informationen"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strShortMsg, "Fehlermeldung", strShortMsg & vbNewLine & vbNewLine & ilzLizenzierung.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            ' The license object is stored globally only after it was read without error.
            AppSettings.Lizenzierung = ilzLizenzierung

            ' Module 1600 decides whether document-management access is required and
            ' DokuManService is created.
            AppSettings.WinGALLENEXLizenziert = AppSettings.Lizenzierung.IstModulAktiviert(1600)
            If AppSettings.WinGALLENEXLizenziert Then
                ' Denied document-management access ends the application.
                If GetAccessWinArchivDMS() = False Then
                    System.Windows.Application.Current.Shutdown()
                    Exit Sub
                End If
                '*** Schnittestelle zu WinArchivDMS initialisieren
                Dim svcDokuMan As Dokumentenmanagement.API.IDokumentenmanagement = Nothing
                ' The API service is created and initialised only when module 1500 is also active;
                ' otherwise DokuManService is built with Nothing.
                If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then
                    svcDokuMan = Dokumentenmanagement.API.DokumentenmanagementFactory.Create()
                    svcDokuMan.Init(AppSettings.DataAccess.Server, AppSettings.DataAccess.User, AppSettings.DataAccess.Password, System.Environment.UserName, 0, "WinPlaner")

                    If Not String.IsNullOrEmpty(svcDokuMan.LastError) Then
                        Dim strShortMsg As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                        Common.VB.Dialogs.CdMsgBox.ShowMsg(strShortMsg, "Fehlermeldung", strShortMsg & vbNewLine & vbNewLine & svcDokuMan.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        System.Windows.Application.Current.Shutdown()
                        Exit Sub
                    End If
                End If

                ' Wraps the service, possibly Nothing, together with the application name, user
                ' and machine.
                AppSettings.DokuManSrv = New DokuManService(svcDokuMan, AppSettings.AppName, System.Environment.UserName, System.Environment.MachineName)
            End If

            'REpoTransMit beinhaltet  Kundendaten (für SQLAdmin) nur für Archiv
            Dim repoTransMit As New Common.VB.Data.Repositories.VelvelorTransmitRepository(AppSettings.DataAccess)
            Dim errMsg As String = ""
            ' The repository returns the record and reports errors through errMsg by reference.
            Dim trans As Common.VB.Data.Entities.VelvelorTransmit = repoTransMit.Get(errMsg)
            If Not String.IsNullOrEmpty(errMsg) Then
                Dim strShortMsg As String = "Fehler beim Einlesen der Calvario-Kundendaten"
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strShortMsg, "Fehlermeldung", strShortMsg & vbNewLine & vbNewLine & errMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)

                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If
            ' A missing record or an empty Kunde blocks startup, just like a failed read.
            If IsNothing(trans) OrElse String.IsNullOrEmpty(trans.Kunde) Then
                MessageBox.Show(Me, "Sie haben keine Berechtigung WinBZP zu starten, bitte führen Sie das Setup aus" & vbNewLine &
                                "oder wenden Sie sich an den Calvario-Support", "KundenNr nicht vorhanden", MessageBoxButton.OK, MessageBoxImage.Warning)
                System.Windows.Application.Current.Shutdown()
                Exit Sub
            End If

            ' Vor diese Zeile wird nur einmal ausgeführt!!
            ' Es wird ein Zustandsfalg gesetzt, der verhindert dass diese (If)-Bedingung erneut eintritt

            ' Flag gesetzt: Anwendung erfolgreich gestartet
            blnStarted = True

            If AppSettings.Infoboard Then
                SetViewModeInfoboard()  'nötig nachdem alle lizenzrrelevanten Abfragen erfolgt sind
            End If
            ' Loading starts only after every startup check has passed.
            StartAsync()


        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_Main_ContentRendered()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)

            If Not blnStarted Then System.Windows.Application.Current.Shutdown()
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Both trace sources share one listener, writing to a per-machine, per-user file in the
    ''' server's Log folder, capped at 3 MB. Example: machine PC1 and user USER1 give
    ''' PC1.USER1.WinBZPAppLog.svclog.
    ''' </summary>
    Private Sub InitLogging()
        Dim trSrc As TraceSource

        trSrc = Common.VB.Classes.Logging.TraceSourceHelper.CreateTraceSource("AppLogSource", "AppLogSwitch", "Information", True)
        Dim strAppLogFileName As String = AppSettings.WinBZPPathServer & "Log\" & System.Environment.MachineName & "." & System.Environment.UserName & ".WinBZPAppLog.svclog"
        Dim cdTraceListener As New Common.VB.Classes.Logging.CdTraceListener(strAppLogFileName) With {
                                .MaxFileSizeMB = 3
                            }

        trSrc.Listeners.Add(cdTraceListener)
        Common.VB.Classes.Logging.Logger.AddTraceSource(trSrc, True)

        trSrc = Common.VB.Classes.Logging.TraceSourceHelper.CreateTraceSource(GetType(Common.VB.Classes.WeatherForecast.WeatherForecastService).FullName, "WeatherForecastServiceSwitch", "Information", True)
        ' Reusing the same listener instance makes the weather-forecast trace go into the same
        ' file as the application log.
        trSrc.Listeners.Add(cdTraceListener)

        Common.VB.Classes.Logging.Logger.AddTraceSource(trSrc, False)
    End Sub

    ''' <summary>
    ''' Runs before ContentRendered. It records the default cursor, starts logging, checks for an
    ''' upgrade and sets up the controls. Then it deletes the executable and config copies from the
    ''' server path and sets _bolMainLoaded.
    ''' </summary>
    Private Sub Event_Main_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            AppSettings.curDefault = Me.Cursor

            InitLogging()

            CheckUpgrade()

            ' End stops the process at once, so a failed control setup skips every later handler,
            ' ContentRendered included.
            If Not InitControls() Then
                End
                Exit Sub
            End If

            'Upgrade durch Users:
            '  WinBZP.exe + .config nach P:\Calvario\WinProduktive\WinBZP verschieben siehe Common.VB.Classes.Selfupdate.grabUpdatinghroughtheBat
            '  dort proScript startProjekt diese Dateien wird wiederum gleich kopiert, löschen:
            FileHelper.DeleteFile(AppSettings.WinBZPPathServer & "WinBZP.exe")
            ' Both the executable and its config are deleted from the server path on every
            ' successful load.
            FileHelper.DeleteFile(AppSettings.WinBZPPathServer & "WinBZP.exe.config")
            ' Set only after every step above succeeded; an exception leaves it False.
            _bolMainLoaded = True

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_Main_Loaded()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub


    ''' <summary>
    ''' Checks the thresholds, then stores the three colours and values, updates the session cutoff
    ''' date if it changed, and saves the three threshold fields.
    ''' </summary>
    Private Sub Event_radbtnAmpelÜbernehmen_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAmpelÜbernehmen.Click
        Try

            ' A strict comparison: green 80 with yellow 60 is rejected and focus goes back to the
            ' green field; equal values pass.
            If radnumAmpel1.Value > radnumAmpel2.Value Then
                MessageBox.Show(Me, "Bitte überprüfen Sie die Eingaben." & vbNewLine &
                                "Der Wert der gelben Ampel muss größer als der Wert der grünen Amplel sein.",
                                "Farben Ampeleinstellungen...", MessageBoxButton.OK, MessageBoxImage.Information)
                radnumAmpel1.Focus()
                Exit Sub
            End If

            ' Colours are taken in order 1 to 3, so AppSettings.ColorsAuslastung index 0 holds
            ' AuslastungColor1.
            Dim lst_Colors As New List(Of Brush)

            lst_Colors.Add(radprgFarbeAuslastung1.Foreground)
            My.Settings.AuslastungColor1 = radprgFarbeAuslastung1.Foreground
            lst_Colors.Add(radprgFarbeAuslastung2.Foreground)
            My.Settings.AuslastungColor2 = radprgFarbeAuslastung2.Foreground
            lst_Colors.Add(radprgFarbeAuslastung3.Foreground)
            My.Settings.AuslastungColor3 = radprgFarbeAuslastung3.Foreground

            AppSettings.ColorsAuslastung = lst_Colors
            AppSettings.EinstellungenFirma.AuslastungWert1 = radnumAmpel1.Value
            AppSettings.EinstellungenFirma.AuslastungWert2 = radnumAmpel2.Value
            AppSettings.EinstellungenFirma.AuslastungWert3 = radnumAmpel3.Value

            radobiProjekte.IsSelected = True

            ' Reacts only when the picked date differs from the session cutoff; the new value is
            ' not saved anywhere else.
            If raddtpStichtagRückwirkend.SelectedDate <> AppSettings.StichtagRückwirkend Then
                Dim blnChanged As Boolean = False
                If radSchedProjektÜbersicht.VisibleRange.Start <> AppSettings.StichtagRückwirkend Then
                    blnChanged = True
                End If
                AppSettings.StichtagRückwirkend = raddtpStichtagRückwirkend.SelectedDate
                Dim strMessage As String = "Die Vergangenheitssperre wurde auf den: " & AppSettings.StichtagRückwirkend.ToString("dd.MM.yy") & " zurückgesetzt." & vbNewLine &
                                            "Die Änderung gilt nur für die Dauer der Arbeitssitzung."
                If blnChanged Then strMessage &= vbNewLine & "Aktualiseren Sie im Anschluß die Anzeige damit die Änderungen wirksam werden."""

                MessageBox.Show(Me, strMessage, "Vergangenheitsperre ändern...",
                                MessageBoxButton.OK, MessageBoxImage.Information)
            End If

            Dim ErrMsg As String = ""
            ' Only the three threshold fields are written to the database. The colours stay in
            ' My.Settings, and the cutoff stays in the session.
            BZPData.ProjektData.UpdateXBZPEinstellungen(AppSettings.EinstellungenFirma, ErrMsg, New List(Of String) From {"AuslastungWert1", "AuslastungWert2", "AuslastungWert3"})
            If Not String.IsNullOrEmpty(ErrMsg) Then
                Dim strShortMsg As String = "Fehler beim Speichern der Ampel-Einstellungen."
                Common.VB.Dialogs.CdMsgBox.ShowMsg(strShortMsg, "Fehlermeldung", strShortMsg & vbNewLine & vbNewLine & ErrMsg, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.Event_radbtnAmpelÜbernehmen_Click()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
        End Try
    End Sub

End Class
