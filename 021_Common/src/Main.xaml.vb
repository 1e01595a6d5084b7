' Main window of a device-management application, coordinating startup, the device grid, check-out
' and check-in, and barcode scanner input. On load it sets up an optional barcode scanner and runs
' a licence check and a customer-record check, shutting the application down if either fails. It
' then selects a tenant, verifies the database, loads staff, projects and devices, shows overdue
' alarms, applies a menu color theme and starts a one-minute timer. Device data lives in shared
' Classes.ProjektData lists. Actions that change data set these lists to Nothing, assign them back
' to the grid's ItemsSource and rebind. Scanner values arrive through an event, collect in a
' pipe-separated buffer and are handed to a list dialog on demand.
Imports Common.VB.Dialogs
Imports Common.VB.Classes
Imports Common.VB.Data
Imports Common.VB.Data.Repositories
Imports Common.VB.Styles
Imports ScannerInterface
Imports SQL_DB_Interface
Imports Telerik.Windows.Controls
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media

Class Main

	Public Const ParaMandant As String = "DateStart"

	''' <summary>
	''' Prefix for the countdown label; the remaining minutes and " Min." are appended in SetTimer
	''' and on every tick.
	''' </summary>
	Private Const _DefTextAktualisierung As String = "nächste Aktualisierung in "
	''' <summary>
	''' Created and started in SetTimer with a one-minute interval, so each Tick represents one
	''' minute of the countdown.
	''' </summary>
	Private _dispTimer As System.Windows.Threading.DispatcherTimer
	''' <summary>
	''' Number of one-minute ticks between automatic refreshes of the device grid.
	''' </summary>
	Private _intRefreshIntervall As Integer = 3
	''' <summary>
	''' Filled on first use by the CustomFilterDescriptor property and then reused, so the grid
	''' holds exactly one instance of this filter.
	''' </summary>
	Private _CustomFilterDescriptorGeräte As Common.VB.Classes.CustomFilterDescriptor = Nothing
	''' <summary>
	''' Starts as Nothing; the VB = operator treats Nothing as equal to String.Empty, so the
	''' emptiness checks below also hold before the first scan.
	''' </summary>
	Private _ScansDeviceBuffer As String

#Region "Properties"

	''' <summary>
	''' Lazily builds the search filter from the grid's data columns and registers it with the grid
	''' once. Later calls return the same object, so changing its FilterValue refilters the grid
	''' without stacking duplicate descriptors.
	''' </summary>
	Public ReadOnly Property CustomFilterDescriptor() As Common.VB.Classes.CustomFilterDescriptor
		Get
			If _CustomFilterDescriptorGeräte Is Nothing Then
				_CustomFilterDescriptorGeräte = New Common.VB.Classes.CustomFilterDescriptor(radgrdGeräte.Columns.OfType(Of GridViewDataColumn)())
				radgrdGeräte.FilterDescriptors.Add(_CustomFilterDescriptorGeräte)
			End If
			Return _CustomFilterDescriptorGeräte
		End Get
	End Property

	Public Property ScansDeviceBuffer() As String
		Get
			Return _ScansDeviceBuffer
		End Get
		Set(ByVal value As String)
			_ScansDeviceBuffer = value
		End Set
	End Property

#End Region

#Region "Formular-Events"

	Private Sub Event_radbtnRefresh_Click(sender As Object, e As RoutedEventArgs)
		Try
			RefreshAfterTimerEvent()
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' With the interval at 3, the label reads 3 after SetTimer, then 2, 1 and 0 on successive
	''' ticks. At 0 the grid refreshes and the label goes back to 3, giving one refresh every three
	''' minutes.
	''' </summary>
	Private Sub Event_dispTimer_Tick(sender As Object, e As EventArgs)
		' Static keeps the count between ticks; -1 marks that no tick has run yet.
		Static pcntCountDown As Integer = -1 ' Zähler bis zur nächsten Aktualisierung
		Try
			If pcntCountDown < 0 Then
				pcntCountDown = _intRefreshIntervall - 1
			Else
				pcntCountDown -= 1
			End If
			' On reaching zero the refresh runs only if CheckLoadedWindows allows it, but the
			' count is reset either way.
			If pcntCountDown = 0 Then
				If CheckLoadedWindows() Then
					RefreshAfterTimerEvent()
				End If
				pcntCountDown = _intRefreshIntervall
			End If
			txbRefreshTimer.Text = _DefTextAktualisierung & pcntCountDown.ToString & " Min."
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radbtnBarcodeScan_MouseRightButtonDown(sender As Object, e As MouseButtonEventArgs) Handles radbtnBarcodeScan.MouseRightButtonDown

	End Sub

	Private Sub Event_Window_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
		Try
			' F8 gives keyboard access to the same scan-list dialog as the scan button.
			If e.Key = Key.F8 Then
				ScanCompleted()
			End If
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radbtnBarcodeScan_Click(sender As Object, e As RoutedEventArgs)
		Try
			ScanCompleted()

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub


	Private Sub Event_radbtnBarcodeBufferDelete_Click(sender As Object, e As RoutedEventArgs)
		Try
			If _ScansDeviceBuffer = String.Empty Then
				MessageBox.Show("Aktuell sind keine Daten auf dem Barcodescanner aufgezeichnet", "Speicher löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
			Else
				' The buffer is discarded only after the user confirms, and the text box is set to
				' the same value so it mirrors the buffer.
				If MessageBox.Show("Wollen Sie die aufgezeichneten Daten vom Barcodescanner löschen?", "Speicher löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
					_ScansDeviceBuffer = String.Empty
					txtScanEvents.Text = _ScansDeviceBuffer
				End If
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radbtnProtokoll_Click(sender As Object, e As RoutedEventArgs)
		Try
			ShowProtokollDlg(ViewModels.ProtokollViewModel.EnumProtokollArt.Auslagerungen)
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radbtnGeräteÜbersicht_Click(sender As Object, e As RoutedEventArgs)
		Try
			ShowProtokollDlg(ViewModels.ProtokollViewModel.EnumProtokollArt.Geräte)
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radmnuitmVersionInfo_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			Dim dialog = New VersionInfo

			dialog.Owner = Me
			dialog.WindowStartupLocation = WindowStartupLocation.CenterScreen
			dialog.ShowDialog()

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radmnuitmKonfiguration_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			Dim win = New Konfiguration
			win.WindowStartupLocation = WindowStartupLocation.CenterScreen
			win.ShowDialog()
			' DataRefresh is read after the modal dialog closes and decides whether the grid is
			' reloaded.
			If win.DataRefresh Then
				RefreshAfterTimerEvent()
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radmnuitmDruck_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			' Dispatches on the clicked menu item's Name; names not listed here do nothing.
			Select Case CType(sender, RadMenuItem).Name
				Case "radmnuitmDruckGeräteliste"

					Dim win = New GerätSelect
					win.ShowDialog()

			End Select

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radgrdGeräte_DataLoaded(sender As Object, e As EventArgs) Handles radgrdGeräte.DataLoaded
		Try
			' The cast requires ItemsSource to be a List(Of Gerät); any other source throws and
			' the error is shown. The title carries the device count, and the tenant name is
			' appended only when one is set.
			Title = "WinControl (derzeit sind " & CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).Count.ToString & " Geräte registriert)"
			If Not String.IsNullOrEmpty(Classes.ApplicationWinControl.Firma.Name) Then
				Title &= "  - Mandant: " & Classes.ApplicationWinControl.Firma.Name
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_txtSuchbegriff_TextChanged(sender As Object, e As TextChangedEventArgs)
		Try
			' Reading the property creates and attaches the filter on the first keystroke, so each
			' later change only updates FilterValue.
			If Not IsNothing(CustomFilterDescriptor) Then
				CustomFilterDescriptor.FilterValue = txtSuchbegriff.Text
				txtSuchbegriff.Focus()
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_txtSuchbegriff_MouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles txtSuchbegriff.MouseRightButtonUp
		' Right-clicking the search box clears it, which raises TextChanged and so also clears the
		' filter.
		txtSuchbegriff.Text = String.Empty
	End Sub

	Private Sub Event_radbtnEinAusLagern_Click(sender As Object, e As RoutedEventArgs)
		Try
			' The button's Tag must hold the device's FM_Index as a boxed Integer; DirectCast
			' throws on any other type.
			Dim pintFMIndex As Integer = DirectCast(CType(sender, RadButton).Tag, Integer)
			EinAuslagern(pintFMIndex)

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radbtnEinAusLagern_TouchDown(sender As Object, e As TouchEventArgs)
		Try
			' Touch input takes the same path as a click.
			Dim pintFMIndex As Integer = DirectCast(CType(sender, RadButton).Tag, Integer)
			EinAuslagern(pintFMIndex)

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_Main_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
		Logging.Logger.WriteEntry("Event_Main_Loaded", TraceEventType.Verbose)

		' Becomes True once the licence and customer checks pass. The Catch block uses it to shut
		' down only for errors raised before that point; later errors leave the window open.
		Dim boolTrue As Boolean = False
		Try
			' Both scan buttons stay disabled until SetBarCodeScannerStatus decides from the
			' connection result.
			radbtnBarcodeScan.IsEnabled = False
			radbtnBarcodeBufferDelete.IsEnabled = False

			' Reset so that, when scanner support is switched off in settings, the status below
			' reports no scanner.
			ScanTools.ConnectDevicesSuccessful = False
			If My.Settings.ScannerSupport Then
				Logging.Logger.WriteEntry("Barcode-Scanner-Unterstützung ist aktiviert. Verbinde mit Barcode-Scanner ...", TraceEventType.Information)
				ScanTools.GetScanners()
				Logging.Logger.WriteEntry($"Verbindung mit Barcode-Scanner {If(ScanTools.ConnectDevicesSuccessful, "erfolgreich verlaufen", "fehlgeschlagen")}", TraceEventType.Information)
			End If
			SetBarCodeScannerStatus()  ' anzeigen ob Barcode-Scanner erkannt wurde...

			Logging.Logger.WriteEntry("Lizenz-Prüfung", TraceEventType.Verbose)
			' Splits the SQL client connection string into server, password and user, which the
			' licence check receives as separate arguments.
			Dim sdbSQLString = New SqlClient.SqlConnectionStringBuilder(Classes.ApplicationWinControl.ConnectionString_SQLClient)
			Dim pSource As String = sdbSQLString.DataSource
			Dim pPassword As String = sdbSQLString.Password
			Dim pUserID As String = sdbSQLString.UserID
			Dim pLizenzierung As LIC_Check_Interfaces.ILizenzierung = Nothing

			Dim plogLicenceCheck As Boolean = Common.VB.Classes.Lizenzierung.LizenzPruefung(Me,
																																									 PathHelper.GetProgramDataDirectory & "\Codex\Client\WinLizenzierung",
																																									 Classes.ApplicationWinControl.VelvelorPathServer & "\Daten",
																																									 pSource,
																																									 pPassword,
																																									 pUserID,
																																									 1100,
																																									 pLizenzierung)

			' Shutdown does not end this method, so Exit Sub is needed to skip the remaining
			' setup; the same pattern follows each failed check below.
			If Not plogLicenceCheck Then
				Application.Current.Shutdown()
				Exit Sub
			End If

			' check VelvelorTransmit
			Dim win_transmit = New VelvelorTransmitRepository(Classes.ApplicationWinControl.DataAccess)
			Dim errMsg As String = ""
			' Get reports problems through errMsg. A non-empty message is a read error and shuts
			' the application down. A missing record or one without Kunde shows a warning and also
			' shuts it down.
			Dim win_transmit1 As Entities.VelvelorTransmit = win_transmit.Get(errMsg)
			If Not String.IsNullOrEmpty(errMsg) Then
				Dim _msg = "Fehler beim Einlesen der Codex-Kundendaten"
				CdMsgBox.ShowMsg(_msg, "Fehlermeldung",
												_msg & vbNewLine & vbNewLine & errMsg,
												"Details",
												MessageBoxButton.OK, MessageBoxImage.Error)
				Application.Current.Shutdown()
				Exit Sub
			ElseIf IsNothing(win_transmit1) OrElse String.IsNullOrEmpty(win_transmit1.Kunde) Then
				MessageBox.Show(Me, "Sie haben keine Berechtigung WinControl zu starten, bitte führen Sie das Setup aus" & vbNewLine &
												"oder wenden Sie sich an den Codex-Support", "KundenNr nicht vorhanden", MessageBoxButton.OK, MessageBoxImage.Warning)
				Application.Current.Shutdown()
				Exit Sub
			End If
			boolTrue = True

			' Tenant selection must succeed before any data access, because it sets the tenant
			' number on the shared data access object.
			If Not FirmenAuswahl() Then
				' das Programm wird beendet!
				Application.Current.Shutdown()
				Exit Sub
			End If

			CheckConnection()  ' da einstellungen für den Globalen Datenzugriff erst nach der Konfiguration gesetzt werden

			Me.Cursor = Cursors.Wait
			' The staff and project lists are loaded before the device list is assigned to the
			' grid, and the number check runs in between.
			Classes.ProjektData.Mitarbeiter = Classes.ProjektData.GetDataMitarbeiter()
			Classes.ProjektData.Projekte = Classes.ProjektData.GetDataProjekte()
			Classes.ProjektData.CheckDataFahrzeugeMaschinenNummer()
			radgrdGeräte.ItemsSource = Classes.ProjektData.Geräte

			' May open a modal alarm dialog before the main window becomes usable.
			CheckAlarm()

			Me.Cursor = Nothing
			stpColumnRight.Background = radmnuGeräteSelected.Background

			txtSuchbegriff.Focus()
			radgrdGeräte.Rebind()

			' CodexMenu-Einstellungen laden und anwenden
			Logging.Logger.WriteEntry("CodexMenu-Einstellungen", TraceEventType.Verbose)
			Dim menueFarbschema As EnumCodexMenuColorTheme
			' Reads the global setting with an empty or NULL UserID. A missing value or one that
			' does not parse as a theme name falls back to Online.
			If Not [Enum].TryParse(Of EnumCodexMenuColorTheme)(Common.VB.Classes.DataAccess.CStr(Classes.ApplicationWinControl.DataAccess.DBScalar("XVELVELORGlobal",
																																								 "SELECT Wert FROM XVELVELORGlobal_Einstellungen WHERE Einstellung LIKE 'CodexMenuFarbschema' AND (UserID = '' OR UserID IS NULL)")), menueFarbschema) Then
				menueFarbschema = EnumCodexMenuColorTheme.Online
			End If

			CodexMenuStyle.Colors.MenuColorTheme = menueFarbschema  ' Xaml-Resource aktualisieren
			' Loaded after the theme property is set, so the freshly built dictionary is created
			' with the chosen theme.
			radmnuMain.Resources = New ResourceDictionary() With {.Source = New Uri(String.Concat("Geräteverwaltung;component/", "Common/Styles/CodexMenuStyle.xaml"), UriKind.Relative)}

			' The refresh timer starts only if every earlier startup step completed without an
			' exception.
			SetTimer()

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
			If Not boolTrue Then
				Application.Current.Shutdown()
			End If
		End Try
	End Sub

	''' <summary>
	''' Called on load after the connection attempt. On success it subscribes GetScanInfo to the
	''' scanner's shared SendScanInfo event and enables the scan buttons. Otherwise it keeps the
	''' buttons disabled and shows a red status.
	''' </summary>
	Public Sub SetBarCodeScannerStatus()
		Logging.Logger.WriteEntry("SetBarCodeScannerStatus", TraceEventType.Verbose)
		Try

			If ScanTools.ConnectDevicesSuccessful Then
				AddHandler ScannerInterface.BarCode.SendScanInfo, AddressOf GetScanInfo
				radbtnBarcodeScan.IsEnabled = True
				radbtnBarcodeBufferDelete.IsEnabled = True
				borBarCodeScanner.Background = New SolidColorBrush(Colors.Green)
				lblBarCodeScanner.Content = "Barcode-Scanner erkannt..."
			Else
				radbtnBarcodeScan.IsEnabled = False
				radbtnBarcodeBufferDelete.IsEnabled = False
				borBarCodeScanner.Background = New SolidColorBrush(Colors.Red)
				lblBarCodeScanner.Content = "kein Barcode-Scanner erkannt..."
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radexpKalender_Collapsed(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			' Collapsing the calendar shrinks its row to a fixed 65 units, enough for the expander
			' header.
			rowKalender.Height = New GridLength(65)

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radschedGeräte_ShowDialog(sender As Object, e As ShowDialogEventArgs) Handles radschedGeräte.ShowDialog
		Try
			' disable the built-in dialogs
			If TypeOf e.DialogViewModel Is SchedulerDialogViewModel Then
				e.DefaultDialogResult = False
				e.Cancel = True
				e.Handled = True
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' User clicks Delete option in the context menu
	''' </summary>
	Private Sub Event_radschedGeräte_AppointmentDeleting(sender As Object, e As AppointmentDeletingEventArgs) Handles radschedGeräte.AppointmentDeleting
	End Sub

	''' <summary>
	''' Clearing the text fires TextChanged, which resets the grid filter; focus returns to the box
	''' for the next search.
	''' </summary>
	Private Sub Event_imgSuchbegriffLöschen_MouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs) Handles imgSuchbegriffLöschen.MouseLeftButtonDown
		Try
			With txtSuchbegriff
				.Text = String.Empty
				.Focus()
			End With
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radexpKalender_Expanded(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			' The expanded calendar takes 92% of the three rows' combined height. Rows of 100, 400
			' and 100 give 600, so the calendar row gets 552.
			Dim dblHeight As Double = rowSuchbegriff.ActualHeight + rowGeräte.ActualHeight + rowKalender.ActualHeight
			rowKalender.Height = New GridLength(dblHeight * 0.92)

			' SchedulerView Geräte 
			radschedGeräte.DataContext = New Classes.ViewModel()

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' Shared handler for the edit, delete, lock and new menu items. Edit, delete and lock work on
	''' the selected grid row and stop if none is selected. Any other sender gets a blank device
	''' with the next free number, today's purchase date and a warranty end of 31 December 2099.
	''' </summary>
	Private Sub Event_radmnuitmBearbeiten_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			Dim objGerät As DataObjects.Gerät = CType(radgrdGeräte.SelectedItem, DataObjects.Gerät)
			If sender Is radmnuitmBearbeiten Or sender Is radmnuitmLöschen Or sender Is radmnuitmSperren Then
				If IsNothing(objGerät) Then
					MessageBox.Show(Me, "Bitte wählen Sie zunächst ein Gerät aus.", "keine Geräte-Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
					Exit Sub
				End If
			Else
				' neues Gerät
				objGerät = New DataObjects.Gerät With {.FM_Index = 0,
					.Bezeichnung = String.Empty,
					.Defekt = False,
					.Nummer = GetGerätNextNr(),
					.Anschaffungsdatum = Date.Today,
					.SerienNr = String.Empty,
					.BezugsQuelle = String.Empty,
					.GarantieEnde = New Date(2099, 12, 31),
					.Zubehör = String.Empty}
			End If

			' Select Case True takes the first Case whose expression is True, so each branch
			' matches by which menu item raised the event.
			Select Case True
				Case sender Is radmnuitmBearbeiten, sender Is radmnuitmNeu
					' neues Gerät anlegen oder Gerät bearbeiten
					Dim win = New GerätEdit With {.Gerät = objGerät,
																				.lm = If(sender Is radmnuitmBearbeiten, True, False)}
					win.ShowDialog()
					' After a save the device list is reloaded, and the device is reselected by
					' Nummer because the reloaded list holds new objects. The grid then scrolls to
					' it.
					If Not win.Cancel Then
						Me.Cursor = Cursors.Wait
						Classes.ProjektData.Geräte = Nothing
						radgrdGeräte.ItemsSource = Classes.ProjektData.Geräte
						radgrdGeräte.SelectedItem = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).Find(Function(g) g.Nummer = objGerät.Nummer)
						Dim cont As Object = radgrdGeräte.SelectedItem
						Dim itemFrameWork = radgrdGeräte.ItemContainerGenerator.ContainerFromItem(cont)
						If cont IsNot Nothing Then radgrdGeräte.ScrollIntoView(cont)

						Me.Cursor = Nothing
					End If

				Case sender Is radmnuitmLöschen
					' Gerät löschen
					If MessageBox.Show(Me, "Gerät: " & objGerät.Bezeichnung & " (Nummer: " & objGerät.Nummer.ToString & ") löschen?",
										 "Gerät löschen...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
						' A device that is still referenced by the planning data (count above 0)
						' is refused here rather than deleted.
						If Classes.ProjektData.GetDataBezügeGeräteWinPlaner(objGerät.FM_Index) > 0 Then
							MessageBox.Show(Me, "Das Gerät: " & objGerät.Bezeichnung & " kann nicht gelöscht werden da dieses Gerät im WinPlaner zugeordnet wurde." & vbNewLine &
																	"Sie haben die Möglichkeit das Gerät über den WinPlaner zu löschen.",
																	"Gerät löschen...", MessageBoxButton.OK, MessageBoxImage.Information)
						Else
							Dim plstGeräte As New List(Of DataObjects.Gerät) From {objGerät}
							Dim fehlerBeiLoeschen As String = String.Empty
							' DeleteGeräteStamm reports failure through fehlerBeiLoeschen; the
							' grid is reloaded afterwards whether or not an error was reported.
							Classes.ProjektData.DeleteGeräteStamm(plstGeräte, fehlerBeiLoeschen)
							If Not String.IsNullOrEmpty(fehlerBeiLoeschen) Then
								MessageBox.Show(Me, "beim Löschen des Gerätes ist folgender Fehler aufgetreten: " & vbNewLine & fehlerBeiLoeschen,
									 "Fehler...", MessageBoxButton.OK, MessageBoxImage.Information)
							End If
							Me.Cursor = Cursors.Wait
							Classes.ProjektData.Geräte = Nothing
							radgrdGeräte.ItemsSource = Classes.ProjektData.Geräte

							Me.Cursor = Nothing
						End If
					End If

				Case sender Is radmnuitmSperren
					' Gerät sperren
					Dim win = New GerätSperre With {.Gerät = objGerät}
					win.ShowDialog()
					If Not win.Cancel Then
						Me.Cursor = Cursors.Wait
						' Stays Nothing unless the alarm box is checked. With a lock starting on
						' the 10th and an alarm value of 3, the alarm date becomes the 7th.
						Dim datAlarm As Date?
						If win.chkAlarm.IsChecked Then
							datAlarm = DateAdd(DateInterval.Day, -CDbl(win.radnumAlarm.Value), win.raddtpZeitraumVon.SelectedDate.Value)
						End If

						' Prüfung ob in diesem Zeitraum schon gebucht/gesperrt wurde
						Dim KollidierenderEintrag = Classes.ProjektData.GeräteVerwaltung.FindAll(Function(gv) gv.FM_Index = objGerät.FM_Index)
						If KollidierenderEintrag.Count > 0 Then
							For Each GV As DataObjects.GeräteVerwaltung In KollidierenderEintrag
								If win.raddtpZeitraumVon.SelectedValue >= GV.CheckOut AndAlso win.raddtpZeitraumVon.SelectedValue <= GV.CheckIn Then
									MessageBox.Show(Me, "Für diesen Zeitraum liegt bereits ein Eintrag vor.", "prüfe Zeitraum...", MessageBoxButton.OK, MessageBoxImage.Information)
									Exit Sub
								End If
							Next
						End If

						' The lock is stored as a management entry with Sperre set and a new GUID,
						' using the dialog's period and trimmed notes.
						Dim ele As New DataObjects.GeräteVerwaltung With {.CheckOut = win.raddtpZeitraumVon.SelectedValue,
																															.CheckIn = win.raddtpZeitraumBis.SelectedValue,
																															.FM_Index = objGerät.FM_Index,
																															.GUID = System.Guid.NewGuid.ToString,
																															.Notizen = win.txtNotizen.Text.Trim,
																															.Sperre = True,
																															.Alarm = datAlarm}
						' Writes the entry, reloads the shared management list, then updates the
						' device's status with False.
						Classes.ProjektData.SetDataGeräteVerwaltungOut(New List(Of DataObjects.GeräteVerwaltung) From {ele})
						Classes.ProjektData.GeräteVerwaltung = Classes.ProjektData.GetDataGeräteVerwaltung()
						Classes.ProjektData.SetStatusGerätCheckInOut(ele.FM_Index, False)
					End If
			End Select

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		Finally
			' Runs on every exit path, including the Exit Sub calls inside the Try, so the wait
			' cursor never stays on.
			Me.Cursor = Nothing
		End Try

	End Sub

	Private Sub Event_radgrdGeräte_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles radgrdGeräte.MouseDoubleClick
		Try
			' The double-click acts only when exactly one row is selected; it then checks the
			' device out or in like the row button.
			If radgrdGeräte.SelectedItems.Count = 1 Then
				Dim objGerät As DataObjects.Gerät = CType(radgrdGeräte.SelectedItem, DataObjects.Gerät)
				If IsNothing(objGerät) Then
					MessageBox.Show(Me, "Bitte wählen Sie zunächst ein Gerät aus.", "keine Geräte-Auswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
					Exit Sub
				End If

				EinAuslagern(objGerät.FM_Index)
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radmnuitmBeenden_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			Application.Current.Shutdown()

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

#End Region

#Region "Methoden"

	''' <summary>
	''' Opens the log dialog maximized and modal for the given log type, passing the shared staff
	''' and device lists to its view model.
	''' </summary>
	Private Sub ShowProtokollDlg(penuProtokollArt As ViewModels.ProtokollViewModel.EnumProtokollArt)
		Dim win = New Protokoll
		win.DataContext = New ViewModels.ProtokollViewModel(penuProtokollArt, Classes.ProjektData.Mitarbeiter, Classes.ProjektData.Geräte)
		win.Owner = Me
		win.WindowState = WindowState.Maximized
		win.ShowDialog()
	End Sub

	''' <summary>
	''' prüfe ob Fenster von Hintergrundprozessen geöffnet wurden die den Datencontext überschreiben würden
	''' </summary>
	''' <returns>True; falls man weiterfahren kann</returns>
	Private Function CheckLoadedWindows() As Boolean
		' Walks the open windows and tests the type of the active one, but takes no action on a
		' match. The result is True unless enumerating the windows throws, in which case the error
		' is shown and False is returned.
		Try
			For Each win As Window In My.Application.Windows
				If win.IsActive Then
					' Sind momentan andere Fenster geöffnet?
					If TypeOf win Is Main OrElse
						TypeOf win Is Konfiguration OrElse
						TypeOf win Is AusLagern OrElse
						TypeOf win Is AuslagernMulti OrElse
						TypeOf win Is GerätEdit OrElse
						TypeOf win Is GerätSperre OrElse
						TypeOf win Is Protokoll Then

					End If
				End If
			Next

			Return True
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
			Return False
		End Try
	End Function

	''' <summary>
	''' Reloads the grid without losing the user's place. It remembers the selected device's Nummer
	''' and the Nummer of every checked device, clears both shared lists and rebinds. It then pages
	''' through the grid to reselect the device and reapplies the check marks to the new objects.
	''' </summary>
	Private Sub RefreshAfterTimerEvent()
		Try
			With radgrdGeräte
				Dim intLastSelNr As Integer = 0
				If Not IsNothing(radgrdGeräte.SelectedItem) Then intLastSelNr = CType(radgrdGeräte.SelectedItem, DataObjects.Gerät).Nummer

				Dim plstSelectedGeräte As List(Of Integer) = (CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät))).FindAll(Function(g) g.IsSelected).Select(Function(g As DataObjects.Gerät) g.Nummer).ToList

				Classes.ProjektData.GeräteVerwaltung = Nothing
				Classes.ProjektData.Geräte = Nothing
				.ItemsSource = Classes.ProjektData.Geräte
				.Rebind()

				' A remembered Nummer of 0 means nothing was selected, so no page search happens.
				If intLastSelNr > 0 Then
					Dim pblnExit As Boolean = False

					' The pager is moved page by page until the device is found and stays on that
					' page. If the device is not found, the pager ends on the last page.
					For intPage As Integer = 0 To raddtpGeräte.PageCount - 1
						raddtpGeräte.PageIndex = intPage
						For introws As Integer = 0 To CType(raddtpGeräte.PagedSource, Telerik.Windows.Data.DataItemCollection).Count - 1
							If CType(CType(raddtpGeräte.PagedSource, Telerik.Windows.Data.DataItemCollection)(introws), DataObjects.Gerät).Nummer = intLastSelNr Then
								radgrdGeräte.SelectedItem = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).Find(Function(gr) gr.Nummer = intLastSelNr)
								pblnExit = True
								Exit For
							End If
						Next
						If pblnExit Then
							Exit For
						End If
					Next

				End If

				' markierte Geräte wurden gelöscht, könnte optimiert werden => nur passende Geräte einlesen 
				CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).ForEach(Sub(g)
																																							' The reloaded list contains new objects, so check
																																							' marks are matched by Nummer. If devices 5 and 12
																																							' were checked, only those two are flagged again.
																																							g.IsSelected = plstSelectedGeräte.Any(Function(nr) nr = g.Nummer)
																																						End Sub)
			End With

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' With a one-minute interval, _intRefreshIntervall counts minutes. The label is set to the
	''' full interval before the first tick.
	''' </summary>
	Private Sub SetTimer()
		Logging.Logger.WriteEntry("SetTimer", TraceEventType.Verbose)
		Try
			_dispTimer = New System.Windows.Threading.DispatcherTimer()
			AddHandler _dispTimer.Tick, AddressOf Event_dispTimer_Tick
			_dispTimer.Interval = New TimeSpan(0, 1, 0)
			_dispTimer.Start()
			txbRefreshTimer.Text = _DefTextAktualisierung & _intRefreshIntervall.ToString & " Min."

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub ScanCompleted()
		Try
			' Errors here are shown with a plain MessageBox rather than CdMsgBox.
			If _ScansDeviceBuffer = String.Empty Then
				MessageBox.Show("es liegen keine Daten vom Barcode-Scanner vor", "Prüfe Daten des Barcode-Scanners...", MessageBoxButton.OK, MessageBoxImage.Asterisk)
			Else
				' The dialog receives the whole pipe-separated buffer; the buffer itself is left
				' unchanged.
				Dim win = New ScanList With {.ScanDeviceBuffer = _ScansDeviceBuffer}
				win.ShowDialog()
			End If

		Catch excpt As Exception
			MessageBox.Show(excpt.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' Handler for the scanner's SendScanInfo event. A separator is added only when the buffer
	''' already holds data, so scans "A" then "B" give "A|B". The text box is updated through the
	''' dispatcher so it is written on the UI thread whatever thread raises the event.
	''' </summary>
	Private Sub GetScanInfo(pobjEventData As Object, e As EventArgs)
		Try
			If Not String.IsNullOrEmpty(_ScansDeviceBuffer) Then _ScansDeviceBuffer &= "|"
			_ScansDeviceBuffer &= pobjEventData.ToString
			Application.Current.Dispatcher.Invoke(Windows.Threading.DispatcherPriority.Normal, CType(Sub()
																																																 txtScanEvents.Text = _ScansDeviceBuffer
																																															 End Sub, System.Threading.ThreadStart))

		Catch excpt As Exception
			MessageBox.Show(excpt.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Error)
		End Try
	End Sub

	''' <summary>
	''' Shows overdue devices in a modal dialog where the user can mark them as defective. Unless
	''' the dialog is cancelled, only the devices flagged Defekt are written back; if none are
	''' flagged, nothing is saved.
	''' </summary>
	Private Sub CheckAlarm()
		Logging.Logger.WriteEntry("CheckAlarm", TraceEventType.Verbose)
		Try
			Dim plstOverDueGeräte As List(Of DataObjects.Gerät) = Classes.ProjektData.GetDataGeräteVerwaltungAlarm()
			If plstOverDueGeräte.Count > 0 Then
				Dim win = New Alarm
				win.radgrdGeräte.ItemsSource = plstOverDueGeräte
				win.ShowDialog()
				If Not win.Cancel Then
					Dim plstDefectGeräte As List(Of DataObjects.Gerät) = CType(win.radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).FindAll(Function(g) g.Defekt)
					If plstDefectGeräte.Count > 0 Then
						Classes.ProjektData.SetDataGeräteVerwaltungAlarm(plstDefectGeräte)
					End If
				End If
				win = Nothing
			End If
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub CheckConnection()
		Logging.Logger.WriteEntry("CheckConnection", TraceEventType.Verbose)
		Try
			Me.Cursor = Cursors.Wait
			Dim errMelung As String = String.Empty
			' The connection string must be assigned before CheckDatabase, which checks the tables
			' and may create them. A False result only shows a message, and startup continues.
			SQLDBInterface.ConnectionString = Classes.ApplicationWinControl.ConnectionString_SQLClient
			Dim lReturn As Boolean = SQLDBInterface.CheckDatabase(errMelung)  ' Tabellen prüfen und evtl. neu anlegen

			Me.Cursor = Nothing
			If lReturn = False Then
				MessageBox.Show(Me, "Beim Prüfen der Tabellen der Datenbank ist ein Fehler aufgetreten. " & vbNewLine &
												"Bitte wenden Sie sich an den Codex-Support." & vbNewLine &
												"Fehlermeldung: " & errMelung & vbNewLine &
												"mögliche Fehlerquelle: ungültiger Eintrag 'ConnectionString_SQLCLIENT' in der Konfigurationsdatei (WinPlaner.exe.config) ",
												"keine Datenverbindung...", MessageBoxButton.OK, MessageBoxImage.Error)
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' Looks up the device by FM_Index in the grid's list; an unknown index does nothing. A device
	''' in storage (Lager) is checked out through the AusLagern dialog, with a confirmation first if
	''' it is marked defective. Any other device is checked back in after confirmation, optionally
	''' with a defect report.
	''' </summary>
	Private Sub EinAuslagern(pintFMIndex As Integer)
		Try
			Dim objGerät As DataObjects.Gerät = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).Find(Function(g) g.FM_Index = pintFMIndex)
			If Not IsNothing(objGerät) Then
				If objGerät.Lager AndAlso objGerät.Defekt Then
					If MessageBox.Show(Me, "Gerät: " & objGerät.Bezeichnung & " wurde als Defekt gekennzeichnet." & vbNewLine &
																 "Wollen Sie das Gerät dennoch auslagern?",
																 "Gerät defekt...", MessageBoxButton.YesNo, MessageBoxImage.Question) <> MessageBoxResult.Yes Then
						Exit Sub
					End If
				End If
				If objGerät.Lager Then
					Dim win = New AusLagern With {.Gerät = objGerät}
					win.ShowDialog()
					radgrdGeräte.Rebind()
				Else
					' The default button is Yes for the return question and No for the defect
					' question, so pressing Enter returns the device as not defective.
					If MessageBox.Show(Me, "Gerät: " & objGerät.Bezeichnung & " (Nr.:" & objGerät.Nummer.ToString & ")  wieder einlagern?",
																"Geräte-Rückgabe...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.Yes) = MessageBoxResult.Yes Then
						If MessageBox.Show(Me, "Ist das Gerät: " & objGerät.Bezeichnung & " (Nr.:" & objGerät.Nummer.ToString & ")  defekt?",
																	"Geräte-Defekt melden...", MessageBoxButton.YesNo, MessageBoxImage.Question, MessageBoxResult.No) = MessageBoxResult.Yes Then
							' The edit dialog opens with Defekt pre-checked and the picture,
							' number and name fields locked, so only the notes are meant to
							' change.
							Dim win = New GerätEdit With {.Gerät = objGerät,
								.lm = True}
							win.chkDefekt.IsChecked = True
							win.hypBildZuordnen.IsEnabled = False
							win.radnumGeräteNr.IsEnabled = False
							win.txtBezeichnung.IsEnabled = False
							win.txtNotizen.Focus()
							win.ShowDialog()
							If Not win.Cancel Then
								Me.Cursor = Cursors.Wait
								objGerät.Defekt = True
								objGerät.Notizen = win.txtNotizen.Text.Trim
								Classes.ProjektData.SetDataGerätStamm(New List(Of DataObjects.Gerät) From {objGerät}, True)
								Me.Cursor = Nothing
							End If
							win = Nothing
						End If
						' The shared list is reloaded, the status updated and the grid rebound
						' only if the check-in reports success.
						If Classes.ProjektData.SetDataGeräteVerwaltungIn(New List(Of Integer) From {objGerät.FM_Index}) Then
							Classes.ProjektData.GeräteVerwaltung = Classes.ProjektData.GetDataGeräteVerwaltung()
							Classes.ProjektData.SetStatusGerätCheckInOut(objGerät.FM_Index, False)
							radgrdGeräte.Rebind()
						End If
					End If
				End If
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' Sets ApplicationWinControl.Firma and copies its Nr to the data access object. A single
	''' tenant is taken directly. With several tenants, a passed tenant number must match one of
	''' them; otherwise the user picks from a list. With no tenants, Firma keeps whatever value it
	''' had before. Returns False whenever startup should stop.
	''' </summary>
	Private Function FirmenAuswahl() As Boolean
		Logging.Logger.WriteEntry("FirmenAuswahl", TraceEventType.Verbose)
		Try
			' Auswahl des Mandanten bei mehreren Einträgen in Firmen, ansonsten werden die Daten des eingetragenen Mandanten genutzt
			Dim plstFirmen As List(Of DataObjects.Firma) = Classes.ProjektData.GetFirmen()
			If plstFirmen.Count = 1 Then
				' nur ein Mandant in der Firmen-Tabelle
				Classes.ApplicationWinControl.Firma = plstFirmen(0)
			ElseIf plstFirmen.Count > 1 Then
				' entsprechend Mandant aus Firma auswählen oder Liste anzeigen

				' Test auf übergebenen Mandanten
				If Classes.ApplicationWinControl.UebergebeneMandantenNr = 0 Then
					' Anzeigen der Mandantenliste, falls kein Mandant übergeben wurde
					Dim win As Mandant
					' Repeats the selection dialog until a tenant is chosen, or the user cancels
					' the reminder message, which returns False.
					Do
						win = New Mandant(plstFirmen)
						win.ShowDialog()
						If IsNothing(win.FirmaSelected) Then
							' Keinen Mandant ausgewählt
							If MessageBox.Show(Me, "bitte wählen Sie einen Mandanten aus.", "Prüfe Mandant...", MessageBoxButton.OKCancel, MessageBoxImage.Information) = MessageBoxResult.Cancel Then
								' Daten waren in Ordnung, aber Mandantenfenster mit Cancel abgebrochen
								Return False
							End If
						Else
							' Mandant erfolgreich gewählt
							Exit Do
						End If
					Loop
					Classes.ApplicationWinControl.Firma = win.FirmaSelected
				Else
					' Test auf vorhandenen Mandanten
					Dim firma As DataObjects.Firma = plstFirmen.Find(Function(f) f.Nr = Classes.ApplicationWinControl.UebergebeneMandantenNr)
					If Not IsNothing(firma) Then
						Classes.ApplicationWinControl.Firma = firma
					Else
						MessageBox.Show(Me, "die übergebene Mandantennummer: " & Classes.ApplicationWinControl.UebergebeneMandantenNr.ToString & " existiert nicht!", "Prüfe Mandant...", MessageBoxButton.OK, MessageBoxImage.Information)
						Return False
					End If
				End If
			End If
			' Later queries through the shared data access use this tenant number, so every path
			' that returns True must leave Firma set first.
			Classes.ApplicationWinControl.DataAccess.FirmenNr = Classes.ApplicationWinControl.Firma.Nr
			Return True

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
			Return False
		End Try
	End Function

	''' <summary>
	''' Returns the highest existing Nummer plus one: numbers 3, 7 and 5 give 8, and an empty list
	''' gives 1. If reading the list throws, the error is shown and 0 is returned.
	''' </summary>
	Private Function GetGerätNextNr() As Integer
		Dim intNr As Integer = 0
		Try
			Dim intMaxNr As Integer = 0
			For Each Gerät In Classes.ProjektData.Geräte
				If Gerät.Nummer > intMaxNr Then intMaxNr = Gerät.Nummer
			Next
			intNr = intMaxNr + 1
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
		Return intNr
	End Function

	''' <summary>
	''' Rebuilds the side list of checked devices each time a row checkbox is clicked; the checkbox
	''' Tag holds the device's FM_Index. The side list may mix stored and checked-out devices only
	''' transiently. In that case the clicked device is unchecked again, the flags are recomputed
	''' and the grid is rebound.
	''' </summary>
	Private Sub chkSelected_Click(sender As Object, e As RoutedEventArgs)
		Try
			If TypeOf sender Is CheckBox Then
				Dim objTag = CType(sender, CheckBox).Tag
				Dim objGerät As DataObjects.Gerät = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).Find(Function(g) g.FM_Index = CInt(objTag))
				Dim lst As New List(Of DataObjects.Gerät)
				With radlstGeräteSelected
					lst = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).FindAll(Function(gr) gr.IsSelected)
					Dim pblnLager As Boolean = False
					Dim pblnNotLager As Boolean = False
					For Each elm In lst
						If elm.Lager Then
							pblnLager = True
						Else
							pblnNotLager = True
						End If
					Next
					If pblnLager Then
						If pblnNotLager Then
							' Mischauswahl aus  Lager und nicht auf Lager 
							MessageBox.Show(Me, "Sie haben sowohl ein-, als auch ausgelagerte Geräte zur Auswahl markiert.", "ungültige Mehrfachauswahl...", MessageBoxButton.OK, MessageBoxImage.Information)
							lst.Remove(objGerät)
							objGerät.IsSelected = False
							pblnLager = lst.Exists(Function(g) g.Lager)
							pblnNotLager = lst.Exists(Function(g) Not g.Lager)
							radgrdGeräte.Rebind()
						End If
					End If
					' An empty side list disables the selection menu; otherwise the menu items are
					' reset before one of them is re-enabled.
					.ItemsSource = lst
					If lst.Count = 0 Then
						radmnuGeräteSelected.IsEnabled = False
					Else
						radmnuGeräteSelected.IsEnabled = True
						radmnuitmAuswahlAuslagern.IsEnabled = False
						radmnuitmAuswahlEinlagern.IsEnabled = False
						' At most one action is enabled: checkout when the remaining devices are
						' in storage, check-in when they are all checked out.
						If pblnLager Then
							radmnuitmAuswahlAuslagern.IsEnabled = True
						ElseIf pblnNotLager Then
							radmnuitmAuswahlEinlagern.IsEnabled = True
						End If
					End If
				End With
			End If

		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_chkSelected_CheckedOrUnchecked(sender As Object, e As RoutedEventArgs)
	End Sub

	Private Sub Event_radmnuitmAuswahlLöschen_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			' Clears every check mark in the grid's list and empties the side list, but only when
			' the side list currently has items.
			If radlstGeräteSelected.Items.Count > 0 Then
				For Each gr In CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät))
					gr.IsSelected = False
				Next
				radgrdGeräte.Rebind()
				radlstGeräteSelected.ItemsSource = Nothing
			End If
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	''' <summary>
	''' Hands the side list to the multi-checkout dialog and clears the selection afterwards,
	''' whatever the dialog's outcome.
	''' </summary>
	Private Sub Event_radmnuitmAuswahlAuslagern_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			Dim win = New AuslagernMulti
			win.Geräte = CType(radlstGeräteSelected.ItemsSource, List(Of DataObjects.Gerät))
			win.ShowDialog()

			radmnuGeräteSelected.IsEnabled = False
			radlstGeräteSelected.ItemsSource = Nothing
			radgrdGeräte.Rebind()
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

	Private Sub Event_radmnuitmAuswahlEinlagern_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
		Try
			' The devices to check in are taken from the IsSelected flags in the grid's list, not
			' from the side list.
			Dim plstGeräte As List(Of DataObjects.Gerät) = CType(radgrdGeräte.ItemsSource, List(Of DataObjects.Gerät)).FindAll(Function(g) g.IsSelected)
			If plstGeräte.Count > 0 Then
				If MessageBox.Show(Me, "Sollen die markierten Geräte wieder einlagert werden?",
														   "Einlagern Mehrfachauswahl...", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes Then
					Dim lst As New List(Of Integer)
					For Each elm In plstGeräte
						lst.Add(elm.FM_Index)
					Next
					Classes.ProjektData.SetDataGeräteVerwaltungIn(lst)
					Classes.ProjektData.GeräteVerwaltung = Classes.ProjektData.GetDataGeräteVerwaltung()
					' Called with index 0 and True, whereas the single-device path passes one
					' FM_Index and False.
					Classes.ProjektData.SetStatusGerätCheckInOut(0, True)
					radmnuGeräteSelected.IsEnabled = False
					radlstGeräteSelected.ItemsSource = Nothing
					radgrdGeräte.Rebind()
				End If
			End If
		Catch excpt As Exception
			CdMsgBox.ShowErr(excpt)
		End Try
	End Sub

#End Region

End Class
