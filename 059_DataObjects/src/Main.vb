' Main window of the planner, covering startup, live saving of settings and the shutdown sequence.
' Loaded runs first: it reads the command line and calls InitControls, which fills the shared
' AppSettings lists and the grids, and it closes the window if that fails. ContentRendered comes
' next. It checks the licence and the customer record, opens document management and builds the
' services stored in AppSettings (DokuManSrv, OutlookHelper, Wetterbericht, AppLicenseChecker),
' imports or selects projects, and finally sets the start date, which loads the day plan. Closing
' saves print-list choices and user settings and can upload the day plan. Errors come back as
' message strings (empty meaning success) or as exceptions shown through CdMsgBox.
Imports System.Data.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.IO
Imports System.Xml
Imports EvdaVel.Services
Imports EvdaVel.Modells
Imports System.Windows.Threading
Imports CommonPlanBZP.Classes
Imports CommonPlanBZP.DataObjects
Imports Calvario.Configuration
Imports Calvario.AppLicenseCheck
Imports Calvario.INetConCheck
Imports Common.VB.Classes
Imports Common.VB.Classes.WeatherForecast
Imports Common.VB.Classes.Logging
Imports Microsoft.Extensions.Logging
Imports Common.VB.Dialogs
Imports Common.VB.Data.Entities
Imports Common.VB.Data.Repositories
Imports Calvario.Configuration.Contract
Imports Dokumentenmanagement.API
Imports LIC_Check_Interfaces
Imports Calvario.AppLicenseCheck.Contract
Imports Calvario.INetConCheck.Contract
Imports Common.VB.Classes.Lizenzierung
Imports Calvario.OpenWeatherMap.Contract.Consts
Imports Calvario.OpenWeatherMap.Contract


Partial Public Class Main
    Inherits System.Windows.Window


    Private WithEvents BringProjektIntoVisibleViewTimer As DispatcherTimer

    ''' <summary>
    ''' Shared, so subscribers attach to the class itself rather than to a particular window
    ''' instance.
    ''' </summary>
    Public Shared Event InformWochenplanArbAuftraege As EventHandler

    ''' <summary>
    ''' Snapshot of the notes text as last loaded from the database for the selected date;
    ''' SetNotizen sets it together with the text box.
    ''' </summary>
    Private _Notizen As String
    ''' <summary>
    ''' Becomes True only at the very end of the ContentRendered startup, so it stays False whenever
    ''' that startup returns early or throws.
    ''' </summary>
    Private _ContentRendered As Boolean

    ''' <summary>
    ''' Shared holders for an item being dragged, one per kind of data object. Being Shared, they
    ''' are reachable without a reference to the window.
    ''' </summary>
    Public Shared Property DropProjekt As DataObjects.DataObjectProjekt
    Public Shared Property DropStandardProjekt As DataObjects.DataObjectProjektStandard
    Public Shared Property DropMitarbeiter As DataObjects.DataObjectMitarbeiter
    Public Shared Property DropFahrzeugMaschine As DataObjects.DataObjectFahrzeugMaschine


    ''' <summary>
    ''' Shutdown ends the whole application, not just this window.
    ''' </summary>
    Private Sub Event_btnEnde_Click(sender As Object, e As RoutedEventArgs)
        Try
            '*** Programm beenden
            Application.Current.Shutdown()

        Catch ex As Exception
            Dim mstrErr As String = ""
            ' Each Event_ handler in this class catches its own exceptions and shows them, so no
            ' exception escapes into the WPF event dispatch.
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows or hides the wait panel with a message. The synchronous Dispatcher.Invoke at
    ''' Background priority makes the dispatcher process higher-priority work, such as layout and
    ''' rendering, before it returns. The panel therefore appears even while the caller keeps the UI
    ''' thread busy, as in the Closing sequence.
    ''' </summary>
    Public Sub InfoPanel(pstrInfoText As String, Optional pbolActivate As Boolean = True)
        With borWait
            ' IIf returns Object. CByte turns the chosen Visibility value into a Byte, which
            ' converts back to Visibility on assignment. For example, False gives Collapsed and
            ' hides the panel without reserving layout space.
            .Visibility = CByte(IIf(pbolActivate, Visibility.Visible, Visibility.Collapsed))
            txbInfoText.Text = pstrInfoText
            ' CrossAppDomainDelegate serves only as a ready-made parameterless Sub delegate type
            ' matching RefreshInfoText; no extra arguments are passed.
            .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), DispatcherPriority.Background, Nothing)
        End With
    End Sub
    Private Sub RefreshInfoText()
        borWait.UpdateLayout()
    End Sub

    Private Sub Event_EinstellungenFirma_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            ' An empty PropertyName is ignored, so a change notification that names no single
            ' property triggers no save at all.
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                Dim mstrErr As String = ""
                ' Only the property that changed is saved: its name is wrapped in a one-item list,
                ' so UpdateXPlanerEinstellungen receives exactly one column to write. For example,
                ' a change to TagesplanungAutoUploadToOutlook writes just that setting.
                Dim mlstPropName As New List(Of String) From {e.PropertyName}
                ' This handler is attached in InitControls only after the company settings have
                ' been loaded, so loading them does not cause saves.
                PlanData.ProjektData.UpdateXPlanerEinstellungen(AppSettings.Einstellungen.Firma, mstrErr, mlstPropName)
                If Not String.IsNullOrEmpty(mstrErr) Then
                    Dim mstrMsg As String = "Fehler beim Speichern der Firmen-spezifischen WinPlaner-Einstellungen."
                    CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Same save-on-change scheme as the company handler, but for the settings object shared across
    ''' companies (AppSettings.Einstellungen.Global).
    ''' </summary>
    Private Sub Event_EinstellungenGlobal_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs)
        Try
            If Not String.IsNullOrEmpty(e.PropertyName) Then
                Dim mstrErr As String = ""
                Dim mlstPropName As New List(Of String) From {e.PropertyName}
                PlanData.ProjektData.UpdateXPlanerGlobalEinstellungen(AppSettings.Einstellungen.Global, mstrErr, mlstPropName)
                If Not String.IsNullOrEmpty(mstrErr) Then
                    Dim mstrMsg As String = "Fehler beim Speichern der Firmen-übergreifenden Einstellungen."
                    CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                End If
            End If

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

    Private Sub Event_Main_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' A Static local keeps its value between calls. The save sequence below therefore runs on
        ' the first Closing only, and any later Closing passes straight through. The close is
        ' never cancelled here.
        Static blnCloseOnce As Boolean = False
        If Not blnCloseOnce Then
            blnCloseOnce = True
            Try
                Dim mstrInfoText As String = "Bitte etwas Geduld..." & vbNewLine &
                                             "Einstellungsparameter werden gespeichert..."
                ' Every later step passes txbInfoText.Text plus a new line, so the panel builds up
                ' a running list of progress lines. The final call clears and hides it.
                InfoPanel(mstrInfoText, True)
                '*** Jetzt Objekt XML-File abspeichern
                ucDruckAuswahl.VM.DruckListen.SaveSelectedReportFiles(New Common.VB.Classes.UserConfigSettings(My.Settings), NameOf(ucDruckAuswahl))
                ' The print-list selections of both views are stored in the user settings, each
                ' under the name of its control as key.
                MitarbeiterJahresübersicht.DruckListenDataContext.SaveSelectedReportFiles(New Common.VB.Classes.UserConfigSettings(My.Settings), NameOf(MitarbeiterJahresübersicht))

                ' CheckChanges on the time-entry control is called only while its tab is the
                ' selected one.
                If radtabitmStundenerfassung.IsSelected Then Stundenerfassung.CheckChanges()

                Dim mstrErr As String
                ' Each upload step resets mstrErr before the call, so a message left from an
                ' earlier step is not mistaken for this one's error. A failed upload is reported,
                ' but shutdown continues.
                If AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToSelreVex Then
                    InfoPanel(txbInfoText.Text & vbNewLine & "übertrage die Projekte aus der Tagesplanung auf die Calvario-Apps ...", True)
                    mstrErr = ""
                    TagesplanungUploadToSelreVex(mstrErr)
                    If Not String.IsNullOrEmpty(mstrErr) Then
                        Dim mstrMsg As String = "Fehler beim Übertragen der Tagesplanung auf die Calvario-Apps."
                        CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                End If

                If AppSettings.Einstellungen.Firma.TagesplanungAutoUploadToOutlook Then
                    InfoPanel(txbInfoText.Text & vbNewLine & "übertrage die Projekte aus der Tagesplanung in den Outlook-Kalender ...", True)
                    mstrErr = ""
                    TagesplanungUploadToOutlook(mstrErr)
                    If Not String.IsNullOrEmpty(mstrErr) Then
                        Dim mstrMsg As String = "Fehler beim Übertragen der Tagesplanung in den Outlook-Kalender."
                        CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    End If
                End If

                ' Weather refresh and saving the last site manager and planning view happen only
                ' when the day plan holds projects. With an empty day plan, My.Settings is not
                ' saved here.
                If AppSettings.Projekte.Count > 0 Then
                    Me.Cursor = Cursors.Wait
                    InfoPanel(txbInfoText.Text & vbNewLine & "aktualisiere Wetterdaten...", True)
                    AppSettings.Wetterbericht.GetWeatherProjekteOfDay(Date.Today, False)

                    My.Settings.BauleiterPersNrLastSession = AppSettings.BauleiterNummer
                    ' The view index is stored as 0 for the detail tab and 1 for the comfort tab,
                    ' and ContentRendered restores it. If any other tab is selected, the stored
                    ' value stays unchanged.
                    If radtabPlanung.SelectedItem Is radtabitmPlanungDetail Then
                        My.Settings.PlanungAnsicht = 0
                    ElseIf radtabPlanung.SelectedItem Is radtabitmPlanungKomfort Then
                        My.Settings.PlanungAnsicht = 1
                    End If
                    My.Settings.Save()

                    Me.Cursor = Nothing
                End If

                ' The customer-number check runs on every first close, whether or not projects
                ' were loaded.
                InfoPanel(txbInfoText.Text & vbNewLine & "Abgleich der Kundennummern mit VelveLor...", True)
                PlanData.ProjektData.CheckKundeNrFromVelveLor()

                '*** Bildschirm löschen
                InfoPanel(String.Empty, False)

            Catch ex As Exception
                Dim mstrErr As String = ""
                CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
            End Try

        End If
    End Sub


    ''' <summary>
    ''' Startup runs in a fixed order: restore the planning view, licence, customer record, document
    ''' management, services, project import and selection, site manager, start date. RaiseErrorMsg
    ''' marks the point after which an exception is only shown. Before that point, any exception
    ''' also shuts the application down.
    ''' </summary>
    Private Sub Event_Main_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Dim RaiseErrorMsg As Boolean = False
        Try
            Select Case My.Settings.PlanungAnsicht
                Case 0 : radtabPlanung.SelectedItem = radtabitmPlanungDetail
                Case 1 : radtabPlanung.SelectedItem = radtabitmPlanungKomfort

            End Select

            '*** Lizenzinformationen einlesen ------------------------
            Dim mobjConBuilder = New SqlConnectionStringBuilder(AppSettings.ConnectionString_SQLClient)
            Dim mstrSQLServer As String = mobjConBuilder.DataSource
            Dim mstrSQLPassword As String = mobjConBuilder.Password
            Dim mstrSQLUser As String = mobjConBuilder.UserID
            Dim mobjLicense As ILizenzierung = Nothing

            Dim mstrRegPath As String = PathHelper.GetProgramDataDirectory() & "\Calvario\Client\WinLizenzierung"
            Dim mstrCrossAppPath As String = AppSettings.VelvelorPathServer & "Daten"
            Dim mintInterval As Integer = 300 '5 Minuten

            ' A False result ends the application. On success, the call has supplied mobjLicense,
            ' which the next line reads the licences into.
            If Not LizenzPruefung(Me, mstrRegPath, mstrCrossAppPath, mstrSQLServer, mstrSQLPassword, mstrSQLUser, mintInterval, mobjLicense) Then
                Application.Current.Shutdown()
                Return
            End If
            mobjLicense.LizenzenEinlesen()

            ' A non-empty LastError means the licences could not be read, and the application
            ' ends. Only a successfully read licence object is stored in AppSettings.Lizenzierung,
            ' which the module checks below rely on.
            If Not String.IsNullOrEmpty(mobjLicense.LastError) Then
                Dim mstrMsg As String = "Fehler beim Einlesen der Lizenz-Informationen"
                CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mobjLicense.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Application.Current.Shutdown()
                Return
            Else
                AppSettings.Lizenzierung = mobjLicense
            End If

            '*** AppID einlesen -------------------------------------
            Dim mrepVelvelorTransmit As VelvelorTransmitRepository = New VelvelorTransmitRepository(AppSettings.DataAccess)
            Dim mstrErrAppID As String = ""
            ' The customer record is required. A read error ends the application, and so does a
            ' missing record or an empty Kunde, after a warning. Its GUID and Kunde are later
            ' passed to AppLicenseChecker.
            Dim mobjVelvelorTransmit As VelvelorTransmit = mrepVelvelorTransmit.Get(mstrErrAppID)
            If Not String.IsNullOrEmpty(mstrErrAppID) Then
                Dim mstrMsg As String = "Fehler beim Einlesen der Calvario-Kundendaten"
                CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErrAppID, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Application.Current.Shutdown()
                Return
            ElseIf IsNothing(mobjVelvelorTransmit) OrElse String.IsNullOrEmpty(mobjVelvelorTransmit.Kunde) Then
                MessageBox.Show(Me, "Sie haben keine Berechtigung WinPlaner zu starten, bitte führen Sie das Setup aus" & vbNewLine &
                            "oder wenden Sie sich an den Calvario-Support", "KundenNr nicht vorhanden", MessageBoxButton.OK, MessageBoxImage.Warning)
                Application.Current.Shutdown()
                Return
            End If

            '*** Jetzt weitermachen, auch wenn im SQL-Server unten noch ein Fehler kommen sollte!
            RaiseErrorMsg = True

            ' GetAccessWinArchivDMS shows its own error message, so a False result only needs to
            ' end the application here.
            If Not GetAccessWinArchivDMS() Then
                Application.Current.Shutdown()
                Return
            End If

            '*** Zugriff auf Archiv-DMS - Schnittstelle initialisieren
            Dim mobjDMSOld As IDokumentenmanagement = Nothing
            ' A second document-management instance is created only when this licence module is
            ' active; otherwise mobjDMSOld stays Nothing when DokuManService is built. If its Init
            ' reports an error, Return skips the rest of startup without shutting down. The
            ' services, project selection, start date and _ContentRendered are then left unset.
            If AppSettings.Lizenzierung.IstModulAktiviert(1500) Then
                mobjDMSOld = DokumentenmanagementFactory.Create
                mobjDMSOld.Init(AppSettings.DataAccess.Server,
                                    AppSettings.DataAccess.User,
                                    AppSettings.DataAccess.Password, Environment.UserName, 0, "WinPlaner")
                If Not String.IsNullOrEmpty(mobjDMSOld.LastError) Then
                    Dim mstrMsg As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                    CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & vbNewLine & vbNewLine & mobjDMSOld.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    Return
                End If
            End If
            AppSettings.DokuManSrv = New DokuManService(mobjDMSOld, AppSettings.AppName, Environment.UserName, Environment.MachineName)

            '*** Outlook-Unterstützung initialisieren
            AppSettings.OutlookHelper = New OutlookHelper(New NetCoreLoggerAdapter(LogLevel.Information))

            '*** Wetterbericht
            Dim mobjWeatherForecastProvider = New OpenWeatherForecastProvider(AppSettings.FirmenAdresse.NKZ, 5, WeatherIconStyle.FlatIcons)
            AppSettings.Wetterbericht = New Wetterbericht(New WeatherForecastService(mobjWeatherForecastProvider))

            '*** AppLicenseChecker deklarieren
            Dim mobjDbConSettings = New DbConnectionSettings With {
                    .DbProvider = DbProvider.SqlServer,
                    .Server = AppSettings.DataAccess.Server,
                    .UserId = AppSettings.DataAccess.User,
                    .Password = AppSettings.DataAccess.Password
                    }
            ' Two settings stores are built from the same connection: one for the WinPlaner
            ' settings database and one for the default one. Both are passed to AppLicenseChecker
            ' together with the customer identity.
            Dim mobjUserDbSettingsApp = New Calvario.Configuration.UserDbSettings(mobjDbConSettings, 0, SettingsDb.WinPlaner, UserScope.System)
            Dim mobjUserDbSettingsClient = New Calvario.Configuration.UserDbSettings(mobjDbConSettings, 0, SettingsDb.Default, UserScope.System)
            AppSettings.AppLicenseChecker = New AppLicenseChecker(New INetConChecker,
                                                    mobjUserDbSettingsApp,
                                                    mobjUserDbSettingsClient,
                                                    mobjVelvelorTransmit.GUID,
                                                    mobjVelvelorTransmit.Kunde)

            '*** Projekt über Velvelor-PrjNrVelveLor anzeigen, wenn vorhanden
            '*** Projekte aus VelveLor importieren
            If Not String.IsNullOrEmpty(AppSettings.PrjNrVelveLor) Then
                ' The project is imported only if no entry with the same number and repair flag is
                ' already in the list. The number is prefixed with "R" for a repair and "P"
                ' otherwise. For example, number 4711 with PrjRepVelveLor True is requested as
                ' "R4711".
                If IsNothing(AppSettings.ProjektList.Find(Function(fc) fc.PrjNr = AppSettings.PrjNrVelveLor And fc.Reparatur = AppSettings.PrjRepVelveLor)) Then
                    Dim mstrProjektNr As String = (If(AppSettings.PrjRepVelveLor, "R", "P") & AppSettings.PrjNrVelveLor)
                    Dim mstrErrProjekt As String = ""
                    Dim mlstDOProjekte As List(Of DataObjectProjektAuswahlVelveLor) = PlanBZPData.GetDataProjektAuswahlVelveLor(AppSettings.PrjRepVelveLor, mstrErrProjekt,
                                                                        mstrProjektNr,
                                                                        True)
                    If Not String.IsNullOrEmpty(mstrErrProjekt) Then
                        Dim mstrMsg As String = "Fehler beim Laden des Projekts aus VelveLor."
                        CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErrProjekt, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                    ElseIf mlstDOProjekte.Count > 0 Then
                        ' Only the first returned project is inserted. An empty result inserts
                        ' nothing and leaves the list unchanged.
                        PlanBZPData.InsertProjektVelveLor(mlstDOProjekte(0), 0, "", "", 0.0, Nothing, False)
                        '*** Projektliste aktualisieren
                        ProjektListeAktualisieren()
                    End If
                End If
                ' Selection and scrolling run whether the project was already listed or was just
                ' imported.
                DragDropActions.SelectProjektAndScrollIntoView(AppSettings.PrjNrVelveLor, AppSettings.PrjRepVelveLor)
            End If

            ' The import receives the keys of all listed projects in the same R/P-plus-number
            ' form. The list is reloaded only when the import reports True.
            If ImportXML.StartImportXML((From p As DataObjects.DataObjectProjekt In AppSettings.ProjektList Select (If(p.Reparatur, "R", "P") & p.PrjNr)).ToList) Then
                '*** wenn Projekt importiert wurde, Projektliste aktualisieren
                ProjektListeAktualisieren()
            End If

            '*** Als erstes den Parameter AppSettings.BauleiterNummer richtig stellen!
            With radcboBauleiter
                .IsDropDownOpen = True
                .IsDropDownOpen = False
            End With

            '*** letztes gewähltes Datum setzen. Das löst dann auch die Aktualisierung der Tagesplanung aus!
            Dim mobjEvdaVelInterface = EvdaVelInterface.Instance
            Dim mblnAppInstalled As Boolean = mobjEvdaVelInterface.ZeitAppRegistriert
            ' The day plan is loaded last, after the site manager is settled, because
            ' SelectedDateChanged triggers its refresh.
            SelectedDateChanged(AppSettings.StartDate)
            '-----------------------------------------------------------------
            _ContentRendered = True
        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
            ' An exception that happens after the customer and licence checks are passed leaves
            ' the application running with only the error shown.
            If Not RaiseErrorMsg Then
                '*** Anwendung beenden
                Application.Current.Shutdown()
            End If
        End Try
    End Sub

    ' After an insert or an import, the list is reloaded, sorted by project number descending,
    ' and the grid is rebound. The grid shows only entries that are not work orders. If the
    ' reload fails, the error is shown and the previous list stays.
    Private Sub ProjektListeAktualisieren()
        ' Repeats the list loading done in InitControls, but replaces AppSettings.ProjektList only
        ' when the reload reports no error.
        Dim mstrErrProj As String = ""
        Dim mlstProjektList = PlanData.ProjektData.GetDataProjektAuswahl(mstrErrProj, True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
        If Not String.IsNullOrEmpty(mstrErrProj) Then
            Dim mstrMsg As String = "Fehler beim Aktualisieren der Projektliste."
            CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErrProj, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
        Else
            AppSettings.ProjektList = mlstProjektList
            '*** und sortieren
            AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
            ' FindAll returns a new filtered list, so the grid is bound to a copy without work
            ' orders, while AppSettings.ProjektList still contains them.
            radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) Not f.Arbeitsauftrag)
        End If
    End Sub

    ''' <summary>
    ''' Creates and connects the document-management interface stored in AppSettings.DokuMan. It
    ''' returns False after showing the error, either when Init reports LastError or when an
    ''' exception occurs.
    ''' </summary>
    Private Function GetAccessWinArchivDMS() As Boolean
        Try
            ' DokuMan is cleared first, so if Create throws, no instance from an earlier call
            ' remains in AppSettings.
            AppSettings.DokuMan = Nothing

            '*** Zugriff auf Archiv-DMS - Schnittstelle initialisieren
            AppSettings.DokuMan = DokumentenmanagementFactory.Create

            '*** now make the connection to WinArchiv
            AppSettings.DokuMan.Init(AppSettings.DataAccess.Server,
                                        AppSettings.DataAccess.User,
                                        AppSettings.DataAccess.Password, Environment.UserName, 0, "WinPlaner")
            ' After a failed Init, the instance stays in AppSettings.DokuMan. The caller ends the
            ' application on the False result.
            If Not String.IsNullOrEmpty(AppSettings.DokuMan.LastError) Then
                Dim mstrMsg As String = "Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden."
                CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine &
                                       AppSettings.DokuMan.LastError, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                Return False
            End If

            Return True

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Komponenten initialisieren: loads the company's planner settings, address, holidays, wage types, all employees
    ''' (the day plan names its positions from them) and the project list, and fills the side lists (employees,
    ''' vehicles, machines, crews, standard projects, site managers, print lists) from the company's data, as the
    ''' master data window reloads them, and registers the drag and drop of the lists and tiles. False on an error.
    ''' </summary>
    Private Function InitControls() As Boolean
        Try
            Dim strErr As String = ""
            ' The address is read only if the settings read reported no error. Either error is
            ' then thrown, which reaches the Catch and makes the function return False.
            AppSettings.Einstellungen.Firma = PlanData.ProjektData.GetXPlanerEinstellungen(strErr)
            If strErr = "" Then AppSettings.FirmenAdresse = PlanData.ProjektData.GetFirmenAdresse(strErr)
            If strErr <> "" Then Throw New Exception(strErr)
            ' The save handler is attached after the company settings are loaded, so only later
            ' edits are written back.
            AddHandler AppSettings.Einstellungen.Firma.PropertyChanged, AddressOf Event_EinstellungenFirma_PropertyChanged
            ' The holidays are fixed here from the stored federal state. Changing the state in the
            ' combo box later takes effect only on the next start.
            AppSettings.Feiertage = CommonPlanBZP.Classes.FeiertageXML.GetDataFeiertage(AppSettings.FirmenAdresse.NKZ, AppSettings.FirmenAdresse.Bundesland)
            AppSettings.Lohnarten = PlanData.ProjektData.GetDataLohnarten()
            AppSettings.MitarbeiterAll = PlanData.ProjektData.GetDataMitarbeiter(False, False)
            AppSettings.ProjektList = PlanData.ProjektData.GetDataProjektAuswahl(strErr, True, AppSettings.Einstellungen.Global.BilderAnzahlAnzeigen)
            ' The list is sorted by project number in descending order before the grid receives
            ' its filtered copy without work orders.
            AppSettings.ProjektList.Sort(AddressOf DataObjects.DataObjectProjekt.SortProjekteByPrjNrDesc)
            radgrdProjekte.ItemsSource = AppSettings.ProjektList.FindAll(Function(f) Not f.Arbeitsauftrag)
            AppSettings.Mitarbeiter = PlanData.ProjektData.GetDataMitarbeiter(False, True)
            AppSettings.Fahrzeuge = PlanData.ProjektData.GetDataFahrzeugeMaschinen(True, True)
            AppSettings.Maschinen = PlanData.ProjektData.GetDataFahrzeugeMaschinen(False, True)
            radgrdMitarbeiter.ItemsSource = AppSettings.Mitarbeiter
            radgrdFahrzeuge.ItemsSource = AppSettings.Fahrzeuge
            radgrdMaschinen.ItemsSource = AppSettings.Maschinen
            AppSettings.Kolonnen = PlanData.ProjektData.GetDataKolonnen(True)
            radcboKolonne.ItemsSource = AppSettings.Kolonnen
            ' The first crew is preselected only when at least one exists, because index 0 is
            ' invalid for an empty list.
            If AppSettings.Kolonnen.Count > 0 Then radcboKolonne.SelectedIndex = 0
            Dim strMsg As String = ""
            AppSettings.ProjektListStandard = PlanData.ProjektData.GetDataProjektAuswahlStandard(strMsg)
            radgrdProjekteStandard.ItemsSource = AppSettings.ProjektListStandard
            SetAuswahlBauleiter()
            DruckListenEinlesen()
            AddDragDropHandler()
            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return False
        End Try
    End Function

    Private Sub InitLogging()
    End Sub

    ''' <summary>
    ''' Runs before ContentRendered. If InitControls fails, Me.Close raises Closing, so the shutdown
    ''' sequence still runs.
    ''' </summary>
    Private Sub Event_Main_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Try
            AppSettings.curDefault = Me.Cursor
            GetCommandLineArgs()

            '*** Komponenten initialisieren
            If Not InitControls() Then
                Me.Close()
            Else
                '*** alte Dateien entfernen
                FileHelper.DeleteFile(AppSettings.WinPlanerPathServer & "WinPlaner.exe")
                FileHelper.DeleteFile(AppSettings.WinPlanerPathServer & "WinPlaner.exe.config")
            End If

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Follows the ApplicationSettingsBase pattern: while UpgradeNewRelease is set, Upgrade copies
    ''' the previous version's user settings. Clearing the flag and saving makes this happen only
    ''' once.
    ''' </summary>
    Private Sub CheckUpgrade()
        Try
            Dim mobjSettings As My.MySettings = My.Settings
            If mobjSettings.UpgradeNewRelease Then
                mobjSettings.Upgrade()
                mobjSettings.UpgradeNewRelease = False
                mobjSettings.Save()
            End If
            mobjSettings = Nothing

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub


    ''' <summary>
    ''' Loads the day-plan projects, fills their wage values, stores them in AppSettings.Projekte
    ''' and then reloads the notes. Declared without a return type, it returns Nothing.
    ''' </summary>
    Private Function SetDataTagesplanung()
        Try
            Me.Cursor = Cursors.Wait
            Dim mstrErr As String = ""

            '*** now load the data for the tagesplanung
            Dim mlstDO As List(Of DataObjects.DataObjectProjekt)
            mlstDO = PlanData.ProjektData.GetDataProjekteTagesplanung(Date.MinValue, False, False)

            '*** die Lohnwerte für alle MA laden
            mstrErr = ""
            ' The wage values are written into the loaded project objects. A failure is reported,
            ' but the projects are still stored below.
            PlanData.ProjektData.GetDataLohnwerte(mlstDO, mstrErr, Nothing, Nothing)
            If Not String.IsNullOrEmpty(mstrErr) Then
                Dim mstrMsg As String = "Fehler beim Laden der Lohnwerte."
                CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
            End If

            AppSettings.Projekte = mlstDO

            SetNotizen()

            Me.Cursor = Nothing
        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Function

    ''' <summary>
    ''' Reads the notes for AppSettings.SelectedDate and records the loaded text in _Notizen, so the
    ''' field and the text box start out equal.
    ''' </summary>
    Private Sub SetNotizen()
        Try
            txtNotizen.Text = PlanData.ProjektData.GetDataNotizen(AppSettings.SelectedDate)
            _Notizen = txtNotizen.Text

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub


    '	*** Lade-Events
    Private Sub Event_radcboBundesland_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            '*** Feiertage neu anzeigen
            ListFeiertageBundeslandJahr()

            ' The holiday list is refreshed first for any selection. Saving happens only when the
            ' selected state differs from the stored one, so reselecting the current state writes
            ' nothing.
            If Not IsNothing(radcboBundesland.SelectedValue) Then
                Dim mintBundesland As Integer = CInt(radcboBundesland.SelectedValue)

                If mintBundesland <> AppSettings.FirmenAdresse.Bundesland Then
                    '*** neues Bundesland sichern
                    AppSettings.FirmenAdresse.Bundesland = mintBundesland
                    Dim mstrErr As String = ""
                    PlanData.ProjektData.UpdateFirmenAdresse(AppSettings.FirmenAdresse, mstrErr)
                    If Not String.IsNullOrEmpty(mstrErr) Then
                        Dim mstrMsg As String = "Fehler beim Speichern des Bundeslandes."
                        CdMsgBox.ShowMsg(mstrMsg, "Fehlermeldung", mstrMsg & ControlChars.NewLine & ControlChars.NewLine & mstrErr, "Details", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.None)
                        Exit Sub
                    Else
                        ' The holidays used for planning were loaded at startup from the old
                        ' state, which is why a restart is requested.
                        MessageBox.Show(Me, "Die bundeslandspezifischen Feiertage werden erst bei der nächsten Arbeitssitzung aktiviert." & vbNewLine &
                                           "Bitte starten Sie daher jetzt den Planer neu.", "Umstellung Bundesland...", MessageBoxButton.OK, MessageBoxImage.Information)
                    End If
                End If
            End If
            ' Marking the event handled stops the bubbling SelectionChanged from reaching handlers
            ' further up the element tree.
            e.Handled = True

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Changing the year only redisplays the holiday list; nothing is saved.
    ''' </summary>
    Private Sub Event_radcboFeiertageJahr_SelectionChanged(sender As Object, e As SelectionChangedEventArgs)
        Try
            '*** Feiertage neu anzeigen
            ListFeiertageBundeslandJahr()

        Catch ex As Exception
            Dim mstrErr As String = ""
            CdMsgBox.ShowErr(ex, mstrErr, MessageBoxButton.OK)
        End Try
    End Sub

End Class
