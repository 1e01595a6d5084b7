' Sets up the main window at startup and wires several of its event handlers. The constructor sets
' the drag-and-drop mode, the UI language and the background worker. InitControls runs as the
' first loading step. It lets the user pick a company, checks the database, loads company
' settings, address, staff, crews, vehicles, machines, holidays and wage types into AppSettings,
' then fills combo boxes and grids and attaches scheduler events. OpenProjekt and
' RefreshProjektÜbersichtAfterImport look up projects in AppSettings.ProjektAuswahl, which
' GetProjektAuswahl fills. The three AppointmentEditing handlers cancel inline editing in the
' overview calendars.
Imports System.Windows
Imports System.Windows.Input
Imports Common.VB.Dialogs

Partial Class Main
    Inherits Window

#Region "Controls-Initialisierungen..."
    ''' <summary>
    ''' Returns True only when every step has finished; each early Return False leaves the window
    ''' partly initialised. Exceptions are shown in a message box and turned into False rather than
    ''' rethrown, and the Finally block restores the default cursor on every exit path.
    ''' </summary>
    Private Function InitControls() As Boolean
        'Ablauf: Schritt 1 in LoadMain...
        Try
            Dim strError As String = ""
            Cursor = Cursors.Wait

            ' A stored view setting of 0 selects index 0 and any other value selects index 1, so
            ' the combo box always starts on one of its first two entries.
            radcboAnsicht.SelectedIndex = IIf(My.Settings.Ansicht = 0, 0, 1)

            Dim lstFirmenDaten As List(Of Common.VB.Data.Entities.VelvelorFirma)

            Common.VB.Classes.Logging.Logger.WriteEntry("Main.InitControls: Mandantenfähigkeit: Firmendaten auslesen...", TraceEventType.Verbose, "")
            ' The company list is read before anything company-specific, because the chosen
            ' company's RecordNr is written to DataAccess.FirmenNr before the loads further down.
            lstFirmenDaten = CommonPlanBZP.Classes.PlanBZPData.GetDataFirmen()
            Dim srvFirmenAuswahl = New CommonPlanBZP.Services.FirmenAuswahlService()
            ' The selection service gets the list, the last used company number and two callbacks.
            ' The first hides this window. The second makes it visible again and shows the splash
            ' image named by AppSettings.SplashImage, closing automatically and kept topmost.
            Dim neueFirma = srvFirmenAuswahl.FirmaAuswaehlen(lstFirmenDaten, AppSettings.EinstellungenGlobal.Letzte_Firma, Sub() Me.Visibility = Windows.Visibility.Hidden, Sub()
                                                                                                                                                                  Me.Visibility = Windows.Visibility.Visible

                                                                                                                                                                  Dim objSplashScreen As SplashScreen = New SplashScreen("graphics/" & AppSettings.SplashImage)
                                                                                                                                                                  objSplashScreen.Show(True, True)
                                                                                                                                                              End Sub)

            ' Nothing returned means no company was chosen, so loading stops here with False and
            ' no other data is read.
            If IsNothing(neueFirma) Then
                Common.VB.Classes.Logging.Logger.WriteEntry("Es wurde keine Firma ausgewählt --> Programm-Abbruch", TraceEventType.Information, "")
                Return False
            End If

            AppSettings.DataAccess.FirmenNr = neueFirma.RecordNr
            ' The number is written back only when the company changed, and only the Letzte_Firma
            ' field is named in the update list. A save error is shown but does not stop startup,
            ' unlike the load errors further down.
            If Not (AppSettings.DataAccess.FirmenNr = AppSettings.EinstellungenGlobal.Letzte_Firma) Then
                ' Firmen-Nr. in der Datenbank speichern
                AppSettings.EinstellungenGlobal.Letzte_Firma = AppSettings.DataAccess.FirmenNr
                BZPData.ProjektData.UpdateXBZPGlobalEinstellungen(AppSettings.EinstellungenGlobal, strError, New List(Of String) From {"Letzte_Firma"})
                If Not String.IsNullOrEmpty(strError) Then
                    Dim strMsg As String = "Fehler beim Speichern der Firmen-Auswahl."
                    CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", String.Concat(strMsg, vbNewLine, vbNewLine, strError), "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

            ' The number is padded to three digits, e.g. company "Bau" with RecordNr 7 gives
            ' "(Firma: Bau (007))" in the title.
            Title = String.Format("WinBZP (Firma: {0} ({1:000}))", neueFirma.Firmenname, neueFirma.RecordNr)

            Cursor = Cursors.Wait
            'Datenbank auf Vollständigkeit prüfen
            Dim dbmessage As String = String.Empty
            ' The connection string has to be set before CheckDatabase runs. CheckDatabase reports
            ' failure through its return value and puts the reason into dbmessage for the message
            ' below.
            SQL_DB_Interface.SQLDBInterface.ConnectionString = AppSettings.ConnectionString_SQLClient

            Dim result = SQL_DB_Interface.SQLDBInterface.CheckDatabase(dbmessage)


            ' The cursor is reset before the message box so the dialog is not shown with the wait
            ' cursor.
            Cursor = AppSettings.curDefault
            If Not result Then
                MessageBox.Show(Me, "Beim Prüfen der Tabellen der Datenbank ist ein Fehler aufgetreten. " & vbNewLine & "Bitte wenden Sie sich an den Musterfirma-Support." & vbNewLine & "Fehlermeldung: " & dbmessage, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error)
                Return False
            End If


            ' Company settings must be present before SwitchView near the end, which reads
            ' AnsichtDefaultEnum from them; a load error is fatal.
            AppSettings.EinstellungenFirma = BZPData.ProjektData.GetXBZPEinstellungen(strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler beim Laden der Firmen-spezifischen WinBZP-Einstellungen."
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", String.Concat(strMsg, vbNewLine, vbNewLine, strError), "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            AppSettings.FirmenAdresse = BZPData.ProjektData.GetFirmenAdresse(strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler beim Laden der Firmen-Adresse."
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", String.Concat(strMsg, vbNewLine, vbNewLine, strError), "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If
            ' A missing address is fatal because the weather provider, the holiday loading and the
            ' state lookup all read FirmenAdresse.NKZ later on.
            If IsNothing(AppSettings.FirmenAdresse) Then
                MessageBox.Show(Me, "Es wurde in Velvelor noch keine Firmen-Adresse eingeben." & vbNewLine & "Bitte geben Sie zunächst in Velvelor unter Firmendaten/Firmenadresse die Firmen-Adresse ein.", "keine Firmen-Adresse vorhanden", MessageBoxButton.OK, MessageBoxImage.Information)
                Return False
            Else
                ' When no state is stored (0) and the country code NKZ yields at least one state,
                ' the user is told to choose one later and the value 11 is saved through
                ' UpdateFirmenAdresse. A failed save is reported but does not end startup.
                If AppSettings.FirmenAdresse.Bundesland = 0 And Common.VB.Classes.Bundesland.GetBundeslandEnums(AppSettings.FirmenAdresse.NKZ).Count > 0 Then
                    MessageBox.Show(Me, "Bitte wählen Sie später für die Auswahl der Feiertage im Menüpunkt 'Konfiguration' ihr Bundesland und die PLZ aus.", "Inbetriebnahme Planer...", MessageBoxButton.OK, MessageBoxImage.Information)
                    AppSettings.FirmenAdresse.Bundesland = 11
                    BZPData.ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, strError)
                    If Not String.IsNullOrEmpty(strError) Then
                        Dim strMsg As String = "Fehler beim Vorbelegen des Bundeslandes."
                        CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", String.Concat(strMsg, vbNewLine, vbNewLine, strError), "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                End If

            End If

            AppSettings.FirmenSonstiges = BZPData.ProjektData.GetFirmenSonstiges(strError)
            If Not String.IsNullOrEmpty(strError) Then
                Dim strMsg As String = "Fehler beim Laden der sonstigen Firmendaten"
                CdMsgBox.ShowMsg(strMsg, "Fehlermeldung", String.Concat(strMsg, vbNewLine, vbNewLine, strError), "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            Else
                ' A result of Nothing without an error is replaced by a new FirmenSonstiges
                ' object, so AppSettings.FirmenSonstiges is never Nothing after this step.
                If IsNothing(AppSettings.FirmenSonstiges) Then
                    AppSettings.FirmenSonstiges = New Common.VB.Data.Entities.FirmenSonstiges
                End If
            End If

            ' Start - Wetter-Api-Provider:
            Dim owmFP As New Common.VB.Classes.WeatherForecast.OpenWeatherForecastProvider(AppSettings.FirmenAdresse.NKZ, 5,
                                                                                           Calvario.OpenWeatherMap.Contract.Consts.WeatherIconStyle.Minimalistic)
            Dim _geoFactory As New Common.VB.Classes.Geocoding.GeocoderFactory()

            ' The provider is built from the company's NKZ, the value 5 and the minimalistic icon
            ' style, then wrapped in the service that is kept in AppSettings.WeatherService.
            AppSettings.WeatherService = New Common.VB.Classes.WeatherForecast.WeatherForecastService(owmFP)
            ' Ende - Wetter-Api-Provider.

            ' Behälter-Status - Rückwirkender Stichtag
            AppSettings.StichtagRückwirkend = DateAdd(DateInterval.Month, -6, Date.Today)

            ' Staff must be loaded before the site-manager combo box below is filled from
            ' AppSettings.Mitarbeiter.
            AppSettings.Mitarbeiter = BZPData.ProjektData.GetDataMitarbeiter(True, True)
            AppSettings.MitarbeiterStatus = CommonPlanBZP.Classes.PlanBZPData.GetDataMitarbeiterStatus
            AppSettings.Kolonnen = BZPData.ProjektData.GetDataKolonnen(False)
            AppSettings.KolonnenMitarbeiter = BZPData.ProjektData.GetDataKolonnenMitarbeiter

            ' Item 0 is always "Alle" with an empty Tag. Each staff member follows with Name1 as
            ' text and Nummer as Tag, and is pre-selected when Nummer equals BauleiterPersNr.
            With radcboBauleiter
                .Items.Clear()
                .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem With {.Content = "Alle", .Tag = "", .IsSelected = False})
                ' Records whether the requested BauleiterPersNr was found among the staff entries.
                Dim blnLSoeffnet As Boolean = False
                For Each sqlRow As DataObjects.Mitarbeiter In AppSettings.Mitarbeiter
                    .Items.Add(New Telerik.Windows.Controls.RadComboBoxItem With {.Content = sqlRow.Name1, .Tag = sqlRow.Nummer, .IsSelected = IIf(sqlRow.Nummer = AppSettings.BauleiterPersNr, True, False)})
                    If Not String.IsNullOrEmpty(AppSettings.BauleiterPersNr) Then
                        If sqlRow.Nummer = AppSettings.BauleiterPersNr Then blnLSoeffnet = True
                    End If
                Next
                ' Example: BauleiterPersNr "123" missing from the staff list shows a warning,
                ' clears the setting and selects "Alle". A found number keeps its pre-selected
                ' item. An empty number selects "Alle" only when nothing is selected yet.
                If Not String.IsNullOrEmpty(AppSettings.BauleiterPersNr) And blnLSoeffnet = False Then
                    MessageBox.Show(Me, "Bitte überprüfen Sie den Übergabeparameter 'BauleiterPersNr'." & vbNewLine & "Die Personalnummer '" & AppSettings.BauleiterPersNr & "' liegt in den Mitarbeiterdaten nicht vor." & vbNewLine & "Die Anzeige wird auf alle Bauleiter eingestellt.", "Prüfe Personalnummer des Bauleiters....", MessageBoxButton.OK, MessageBoxImage.Asterisk)
                    AppSettings.BauleiterPersNr = ""
                    .SelectedIndex = 0
                Else
                    If Not String.IsNullOrEmpty(AppSettings.BauleiterPersNr) AndAlso blnLSoeffnet = True Then
                    Else
                        If String.IsNullOrEmpty(AppSettings.BauleiterPersNr) Then
                            If IsNothing(.SelectedItem) Then .SelectedIndex = 0
                        End If
                    End If
                End If
            End With

            ' The same loader returns vehicles when its first argument is True and machines when
            ' it is False.
            AppSettings.Fahrzeuge = BZPData.ProjektData.GetDataFahrzeugeMaschinen(True, True)
            AppSettings.Maschinen = BZPData.ProjektData.GetDataFahrzeugeMaschinen(False, True)
            AppSettings.ProjektArten = BZPData.ProjektData.GetDataProjektArten

            ' Geräte-/Fahrzeuge- und Projektarten-Gridview...
            radgrdMaschinen.ItemsSource = AppSettings.Maschinen
            ' The grids are bound directly to the lists held in AppSettings, so they show the same
            ' objects.
            radgrdFahrzeuge.ItemsSource = AppSettings.Fahrzeuge
            radgrdProjektArten.ItemsSource = AppSettings.ProjektArten
            AppSettings.MitarbeiterZuordnungWinPlaner = BZPData.ProjektData.GetDataMitarbeiterWinPlaner
            AppSettings.FahrzeugeMaschinenZuordnungWinPlaner = BZPData.ProjektData.GetDataFahrzeugeMaschinenWinPlaner

            ' Holidays are read for the company's NKZ and stored state, with 0 passed as the year
            ' argument; the state may have just been set above.
            AppSettings.Feiertage = CommonPlanBZP.Classes.FeiertageXML.GetDataFeiertage(AppSettings.FirmenAdresse.NKZ, AppSettings.FirmenAdresse.Bundesland, 0)

            AppSettings.Lohnarten = BZPData.ProjektData.GetDataLohnarten

            ' Projektauswahl- und Projektübersichtliste einlesen...
            GetProjektAuswahl()

            ' In infoboard mode only the project timeline and the slider are set; otherwise the
            ' crew timeline gets the same span. Weeks are converted to days, e.g. a setting of 4
            ' gives VisibleDays 28.
            If AppSettings.Infoboard Then
                radschedViewTimeLineProjektÜbersicht.VisibleDays = (My.Settings.VisibleWeeksInfoboard * 7)
                radsldVisibleWeeks.Value = My.Settings.VisibleWeeksInfoboard
            Else
                radschedViewTimeLineProjektÜbersicht.VisibleDays = (My.Settings.VisibleWeeksDefault * 7)
                Kolonnenplanung.radschedViewTimeLineKolonnenÜbersicht.VisibleDays = (My.Settings.VisibleWeeksDefault * 7)
                radsldVisibleWeeks.Value = My.Settings.VisibleWeeksDefault
            End If

            Cursor = AppSettings.curDefault

            ' Termin bearbeiten...
            AddHandler ProjektÜbersichtBauleiter.radschedProjektKalender.AppointmentEditing, AddressOf Me.Event_radschedProjektÜbersichtBauleiter_AppointmentEditing
            AddHandler ProjektÜbsersichtGeräte.radschedProjektKalender.AppointmentEditing, AddressOf Me.Event_radschedProjektÜbersichtGeräte_AppointmentEditing
            AddHandler ProjektÜbersichtMitarbeiter.radschedProjektKalender.AppointmentEditing, AddressOf Me.Event_radschedProjektÜbersichtMitarbeiter_AppointmentEditing

            ' 05.08.2025 hier können wir die Lade-Ladebalken-Perfomance bei geöffnetem Projekt erhöhen
            AddHandler ProjektÜbersichtBauleiter.radschedProjektKalender.VisibleRangeChanged, AddressOf Me.Event_radSchedProjektÜbersichtBauleiter_VisibleRangeChanged

            ' Event_AfterAppointmentEdited handles StartAppointmentEditingAfterDrop raised by
            ' Global.CustomDragDropBehavior.
            AddHandler Global.CustomDragDropBehavior.StartAppointmentEditingAfterDrop, AddressOf Event_AfterAppointmentEdited

            ' Attached only after SelectedIndex was set at the start of this method, so that
            ' initial assignment runs without this handler.
            AddHandler radcboAnsicht.SelectionChanged, AddressOf Event_radcboAnsicht_SelectionChanged
            ' The project calendar row starts collapsed to zero height. SwitchView then applies
            ' the company's default view.
            rowProjektkalender.Height = New GridLength(0)

            SwitchView(AppSettings.EinstellungenFirma.AnsichtDefaultEnum)

            ' Menü-Farbschema festlegen...
            Dim strMenuTheme As String = Common.VB.Classes.DataAccess.CStr(AppSettings.DataAccess.DBScalar("XVELVELORGlobal", "SELECT Wert FROM XVELVELORGlobal_Einstellungen WHERE Einstellung LIKE 'CodexMenuFarbschema' AND (UserID = '' OR UserID IS NULL)", Nothing))
            Dim colorTheme As Common.VB.Styles.EnumCodexMenuColorTheme
            ' Any value that does not parse as an EnumCodexMenuColorTheme name falls back to
            ' Online.
            If Not [Enum].TryParse(strMenuTheme, colorTheme) Then colorTheme = Common.VB.Styles.EnumCodexMenuColorTheme.Online
            Common.VB.Styles.CodexMenuStyle.Colors.MenuColorTheme = colorTheme

            With radmnuMain
                ' The style dictionary is loaded after MenuColorTheme has been assigned.
                .Resources = New ResourceDictionary With {.Source = New Uri("WinBZP;component/Common/Styles/CodexMenuStyle.xaml", System.UriKind.Relative)}
            End With

            Return True
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.InitControls()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
            Return False
        Finally
            Cursor = AppSettings.curDefault
        End Try
    End Function
#End Region

#Region "Events Termine und Feiertage"
    ''' <summary>
    ''' The built-in editing is always cancelled. For an appointment with exactly one resource, the
    ''' first appointment in the project overview with the same Url is selected, and the overview
    ''' jumps to its start date.
    ''' </summary>
    Private Sub Event_radschedProjektÜbersichtBauleiter_AppointmentEditing(sender As Object, e As Telerik.Windows.Controls.AppointmentEditingEventArgs)
        e.Cancel = True
        e.Handled = True
        If e.Appointment.Resources.Count = 1 Then
            Dim strApptUrl As String = CType(e.Appointment, Telerik.Windows.Controls.ScheduleView.Appointment).Url
            For Each appointment As Telerik.Windows.Controls.ScheduleView.Appointment In radSchedProjektÜbersicht.AppointmentsSource
                If appointment.Url = strApptUrl Then
                    radSchedProjektÜbersicht.SelectedAppointment = appointment
                    radSchedProjektÜbersicht.CurrentDate = appointment.Start
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Editing is always suppressed in the equipment overview calendar; nothing else happens.
    ''' </summary>
    Private Sub Event_radschedProjektÜbersichtGeräte_AppointmentEditing(sender As Object, e As Telerik.Windows.Controls.AppointmentEditingEventArgs)
        e.Cancel = True
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Editing is always suppressed in the staff overview calendar; nothing else happens.
    ''' </summary>
    Private Sub Event_radschedProjektÜbersichtMitarbeiter_AppointmentEditing(sender As Object, e As Telerik.Windows.Controls.AppointmentEditingEventArgs)
        e.Cancel = True
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Fills the holiday grid for the selected state and year from the company's NKZ.
    ''' </summary>
    Private Sub ListFeiertageBundeslandJahr()
        Try
            Dim lstFeiertage As List(Of CommonPlanBZP.DataObjects.DataObjectFeiertag) = New List(Of CommonPlanBZP.DataObjects.DataObjectFeiertag)
            Dim intBundesland As Integer = 0
            Dim intFeiertageJahr As Integer = 0

            If Not IsNothing(radcboBundesland.SelectedItem) Then
                If Not IsNothing(radcboFeiertageJahr.SelectedItem) Then
                    intBundesland = CType(radcboBundesland.SelectedValue, Integer)
                    intFeiertageJahr = CType(CType(radcboFeiertageJahr.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Tag, Integer)
                    ' Holidays are loaded only when both combo boxes have a selection and either a
                    ' state above 0 is chosen or the state list has a single entry. Otherwise the
                    ' list stays empty.
                    If intBundesland > 0 Or radcboBundesland.Items.Count = 1 Then
                        lstFeiertage = CommonPlanBZP.Classes.FeiertageXML.GetDataFeiertage(AppSettings.FirmenAdresse.NKZ, intBundesland, intFeiertageJahr)
                    End If
                End If
            End If

            If Not IsNothing(Me.radgrdFeiertage) Then
                ' An empty result for a chosen state above 0 triggers a notice. The state dropdown
                ' is closed before the message appears.
                If lstFeiertage.Count = 0 And intBundesland > 0 Then
                    radcboBundesland.IsDropDownOpen = False
                    MessageBox.Show(Me, "Für das Bundesland: " + CType(radcboBundesland.SelectedItem, CommonPlanBZP.DataObjects.DataObjectBundesland).Bezeichnung + " sind für das Jahr: " + CType(radcboFeiertageJahr.SelectedItem, Telerik.Windows.Controls.RadComboBoxItem).Content + " keine Feiertage hinterlegt." + vbNewLine + "Bitte wenden Sie sich an Fa. Musterfirma und lassen Sie sich die Feiertage einspielen.", "prüfe Feiertage...", MessageBoxButton.OK, MessageBoxImage.Information)
                End If
                ' An empty list is still bound, so old rows disappear, and the grid is collapsed
                ' when there are no rows.
                Me.radgrdFeiertage.ItemsSource = lstFeiertage
                radgrdFeiertage.Visibility = If(lstFeiertage.Count = 0, Visibility.Collapsed, Visibility.Visible)
            End If
        Catch ex As Exception
            ' Errors here are shown through CdMsgBox.ShowErr and not rethrown.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
        End Try
    End Sub

#End Region

#Region "BackgroundWorker"
    ''' <summary>
    ''' Its DoWork and RunWorkerCompleted handlers are attached in the constructor.
    ''' </summary>
    Private _backgroundWorker As New System.ComponentModel.BackgroundWorker
#End Region

    Private _curDefault As Cursor = Me.Cursor
    Friend _bolMainLoaded As Boolean = False
    Private _strResNameBeforeEdit As String = ""
    Private _strResNameAfterEdit As String = ""
    Private _strPrjNrBringIntoView As String = ""
    Private _ColorChanged As Boolean = True
    Private _intRefreshIntervall As Integer = 5
    ''' <summary>
    ''' Holds one entry per PrjNr/Reparatur pair for each project opened through OpenProjekt, with
    ''' no duplicates.
    ''' </summary>
    Private _ProjektListeSpecial As New List(Of DataObjects.ProjektAuswahl)
    Private _EventHandlerIsActive As Boolean = False

    ''' <summary>
    ''' The drag-and-drop execution mode is set before InitializeComponent builds the controls. The
    ''' window language follows the current culture, so WPF bindings format dates and numbers in
    ''' that culture.
    ''' </summary>
    Public Sub New()
        Try
            Telerik.Windows.Controls.DragDrop.RadDragAndDropManager.ExecutionMode = Telerik.Windows.Controls.DragDrop.DragExecutionMode.Native
            InitializeComponent()

            ' Here we set the language according to the current culture
            Language = System.Windows.Markup.XmlLanguage.GetLanguage(System.Globalization.CultureInfo.CurrentCulture.IetfLanguageTag)
            ' if CustomDragDropBehavior is used set EnableNativeDrag to true
            Telerik.Windows.Controls.DragDrop.RadDragAndDropManager.EnableNativeDrag = True

#Region "BackgroundWorker"
            ' The worker is set up to report progress and accept cancellation; bw_DoWork runs the
            ' work and bw_Completed handles the end.
            _backgroundWorker.WorkerReportsProgress = True
            _backgroundWorker.WorkerSupportsCancellation = True
            AddHandler _backgroundWorker.DoWork, AddressOf bw_DoWork
            AddHandler _backgroundWorker.RunWorkerCompleted, AddressOf bw_Completed
#End Region
        Catch ex As Exception
            ' A failure is only shown, so the window object still exists with whatever was set
            ' before the exception.
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.New()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A project is identified by number plus repair flag, so the same number can exist once as a
    ''' normal project and once as a repair project.
    ''' </summary>
    Private Sub OpenProjekt(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean)
        Try
            ' Pending changes of the current project go through ExitProjekt before the new project
            ' is loaded.
            If AppSettings.PrjChanged Then
                ' Projekt schliessen --> kontrollieren, ob Projekt verändert und ggf. Verändungen speichern. 
                ExitProjekt()
            End If
            Cursor = Cursors.Wait

            ' When no entry matches, a message is shown, focus returns to the project number box
            ' and nothing else changes.
            Dim objProjektAuswahl As DataObjects.ProjektAuswahl = AppSettings.ProjektAuswahl.Find(Function(Projekt) Projekt.PrjNr = pstrPrjNr AndAlso Projekt.Reparatur = pbolReparatur)
            If Not IsNothing(objProjektAuswahl) Then
                SetHeaderData(pstrPrjNr, pbolReparatur)
                Me.radexpProjekt.IsExpanded = True
                ' Adds the pair to _ProjektListeSpecial only when it is not already there.
                If IsNothing(_ProjektListeSpecial.Find(Function(Projekt) Projekt.PrjNr = objProjektAuswahl.PrjNr AndAlso Projekt.Reparatur = objProjektAuswahl.Reparatur)) Then
                    _ProjektListeSpecial.Add(New DataObjects.ProjektAuswahl With {.PrjNr = objProjektAuswahl.PrjNr, .Reparatur = objProjektAuswahl.Reparatur})
                End If
            Else
                Cursor = AppSettings.curDefault
                MessageBox.Show(Me, "Es wurde kein Projekt mit der Nr.: " + pstrPrjNr + " angelegt.", "Projekt öffnen...", MessageBoxButton.OK, MessageBoxImage.Information)
                actbProjektNr.Focus()
                Exit Sub
            End If

            ' Zum Beginn der ersten Bauphase scrollen...
            Dim lstFoundBauphase As List(Of CommonPlanBZP.DataObjects.Bauphase) = AppSettings.ProjektÜbersichtBauphasen.FindAll(Function(Bauphase As CommonPlanBZP.DataObjects.Bauphase) Bauphase.PrjNr = pstrPrjNr)
            ' Phases are matched by project number only, ignoring the repair flag. After sorting
            ' with SortBauphasenByBeginn, the first phase's Beginn becomes the overview's current
            ' date.
            If lstFoundBauphase.Count > 0 Then
                lstFoundBauphase.Sort(AddressOf CommonPlanBZP.DataObjects.Bauphase.SortBauphasenByBeginn)
                radSchedProjektÜbersicht.CurrentDate = lstFoundBauphase(0).Beginn
            End If

            ' PrjChanged is cleared right after this load.
            SetDataProjektÜbersicht(pstrPrjNr, False, Date.MinValue, False)

            ' Flagge setzen, dass das Projekt unverändert ist...
            AppSettings.PrjChanged = False

            ' Selects the first appointment whose first resource has the project number as
            ' DisplayName; appointments without resources are skipped.
            If Not IsNothing(radSchedProjektÜbersicht.AppointmentsSource) Then
                For Each Appointment As Telerik.Windows.Controls.ScheduleView.Appointment In radSchedProjektÜbersicht.AppointmentsSource
                    If Appointment.Resources.Count > 0 Then
                        If Appointment.Resources(0).DisplayName = pstrPrjNr Then
                            radSchedProjektÜbersicht.SelectedAppointment = Appointment
                            Exit For
                        End If
                    End If
                Next
            End If

            ' Projektkalender ins Bild scrollen...
            ScrollProjektInToVisibleView(pstrPrjNr)

        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.OpenProjekt()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        Finally
            Cursor = AppSettings.curDefault
        End Try
    End Sub

    ''' <summary>
    ''' Handles the import's RefreshProjektÜbersicht event. It reloads the project selection first
    ''' so the imported project can be found, rebinds the crew-planning project grid to the new
    ''' list, then opens the project.
    ''' </summary>
    Public Sub RefreshProjektÜbersichtAfterImport(ByVal pstrPrjNr As String, ByVal pbolReparatur As Boolean) Handles VelveLorImport.RefreshProjektÜbersicht
        Try
            GetProjektAuswahl()
            Kolonnenplanung.radgrdProjekte.ItemsSource = AppSettings.ProjektAuswahl
            OpenProjekt(pstrPrjNr, pbolReparatur)
        Catch ex As Exception
            MessageBox.Show(Me, "Fehler: " & ex.Message & " in Modul:Main.RefreshProjektÜbersichtAfterImport()", "Fehlermeldung...", MessageBoxButton.OK, MessageBoxImage.Error)
        End Try
    End Sub
End Class
