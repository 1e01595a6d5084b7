' Code-behind for the main window: it routes hyperlink and menu clicks to app tabs, tiles, reports
' and the newsletter, and it intercepts closing. After the first render it initialises the
' controls, reloads the data and subscribes to the web server client's newsletter download event.
' Each tile state change records the current and previous maximized tiles. The Closing handler
' uses the previous tile to leave the photo app view instead of closing. Printing writes settings
' and every data context into one XML file, which is handed to an external report program.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Renci.SshNet.Sftp
Imports Common.VB.Classes
Imports Common.VB.Classes.Logging
Imports Common.VB.Interfaces
Imports Common.VB.Dialogs
Imports Classes
Imports ViewModels
Imports ioF = System.IO.File

Namespace Windows
	Partial Public Class MainWindow
		Inherits Global.System.Windows.Window
		Implements IViewStateManagerClient

#Region "Private Fields"

		''' <summary>
		''' Created lazily by the VSM property on first access and reused afterwards.
		''' </summary>
		Private _VSM As ViewStateManager.ViewStateManager
		''' <summary>
		''' Holds the tile that was maximized before the latest TilesStateChanged; the Closing
		''' handler re-maximizes it when leaving the photo app.
		''' </summary>
		Private _PreviousTileViewItem As RadTileViewItem
		''' <summary>
		''' Holds the tile maximized after the latest TilesStateChanged; it becomes the previous
		''' tile on the next change.
		''' </summary>
		Private _CurrentTileViewItem As RadTileViewItem

#End Region ' Private Fields

#Region "Implements ICLient"

		''' <summary>
		''' StorageKey verknüpft Clients mit ihren gespeicherten Einstellungen.
		''' </summary>
		''' <value>Enthält einen Zeichenfolgeschlüssel, der eindeutig diesem Client zugeordnet ist.</value>
		''' <returns>Der Zeichenfolgeschlüssel, der eindeutig diesem Client zugeordnet ist.</returns>
		''' <remarks></remarks>
		Public ReadOnly Property StorageKey As String
			Get
				' Uses the runtime type name, so for this class the key is
				' "InfoCenter_MainWindow"; a subclass would get its own key.
				Return "InfoCenter_" & Me.GetType.Name
			End Get
		End Property

		''' <summary>
		''' Enthält das Hauptobjekt, mit dem die Ansichtsstatus des Clients verwaltet werden.
		''' </summary>
		''' <value>Enthält einen viewStateManager, der die Ansichtszustände dieses Clients verwaltet.</value>
		''' <returns>Der viewStateManager, der diesen Clienzuständen zugeordnet ist.</returns>
		''' <remarks></remarks>
		Private ReadOnly Property VSM As ViewStateManager.ViewStateManager Implements IViewStateManagerClient.VSM
			Get
				' Only the first access builds the manager, giving it one window view state bound
				' to the computer user settings under StorageKey.
				If IsNothing(_VSM) Then
					_VSM = New ViewStateManager.ViewStateManager
					_VSM.ViewStates.Add(New ViewStateManager.WindowViewState(StorageKey, AppSettings.ComputerUserSettings))
				End If
				Return _VSM
			End Get
		End Property

		''' <summary>
		''' ViewModel für Projektrepository-Dokumente in der CalvarioApp
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Private ReadOnly Property CalvarioAppProDoksVM As CalvarioAppProDoksViewModel
			Get
				' A view model is only created while the control has no DataContext; after that
				' the existing one is cast and returned.
				If IsNothing(ucSelreVex.ucCalvarioAppProDoks.DataContext) Then
					Dim DSrc As New DataSource

					' Both delegates point at methods of one DataSource instance, so the view
					' model loads orders and pictures through it on demand.
					Dim _LoadAuftraege As New CalvarioAppProDoksViewModel.LoadAuftraegeByAuftragKeysDelegate(AddressOf DSrc.PrjRepAuftraegeLaden)
					Dim _LoadDoks As New CalvarioAppProDoksViewModel.LoadDokumenteByErstellDatum(AddressOf DSrc.CalvarioAppProBilderLaden)

					' The date filter starts at today only, and the user may widen it back 15
					' days; for example, with today on the 20th the earliest selectable date is
					' the 5th.
					ucSelreVex.ucCalvarioAppProDoks.DataContext = New CalvarioAppProDoksViewModel(_LoadAuftraege, _LoadDoks, "Bilder") With {.ErstellDatumVon = Date.Today,
																																										  .ErstellDatumBis = Date.Today,
																																										  .MinErstellDatum = Date.Today.AddDays(-15),
																																										  .MaxErstellDatum = Date.Today}

				End If
				Return CType(ucSelreVex.ucCalvarioAppProDoks.DataContext, CalvarioAppProDoksViewModel)
			End Get
		End Property


#End Region ' Implements ICLient

#Region "Targets von Hyperlink-Klicks"

		''' <summary>
		''' EventHandler für die als Hyperlinks konzipierten Calvario Apps
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub Evt_hypApp_Click(sender As Object, e As RoutedEventArgs) Handles hypPhotoApp.Click,
																					  hypZeitApp.Click,
																					  hypDachApp.Click,
																					  hypDokuApp.Click
			Try
				' Select Case True compares the sender's identity to each hyperlink, so exactly
				' the matching app tab is selected.
				Select Case True
					Case sender Is hypPhotoApp : ucSelreVex.radtabAppPhoto.IsSelected = True
					Case sender Is hypZeitApp : ucSelreVex.radtabAppZeit.IsSelected = True
					Case sender Is hypDachApp : ucSelreVex.radtabAppDach.IsSelected = True
					Case sender Is hypDokuApp : ucSelreVex.radtabAppDoku.IsSelected = True
				End Select
				' Maximizing the apps tile afterwards makes the newly selected tab visible
				' regardless of which tile was open.
				radtivitmApps.TileState = TileViewItemState.Maximized

			Catch ex As Exception
				VelveLorClosedTimer.Stop()
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub


#End Region ' Targets von Hyperlink-Klicks

#Region "Targets von Menuitem-Klicks"

		Private Sub Evt_radtivInfoCenter_TilesStateChanged(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles radtivInfoCenter.TilesStateChanged
			' When no tile is maximized, MaximizedItem is Nothing and so the current tile becomes
			' Nothing.
			Dim _RadTIVItm As RadTileViewItem = CType(CType(e.Source, RadTileView).MaximizedItem, RadTileViewItem)
			' The shift must happen before the assignment below, or the previous value would be
			' lost.
			_PreviousTileViewItem = _CurrentTileViewItem
			_CurrentTileViewItem = _RadTIVItm
		End Sub

		''' <summary>
		''' EventHandler für das MainWindows.Closing-Event
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub Evt_MainWindow_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles Me.Closing
			Try
				Logger.WriteEntry("> Evt_MainWindow_Closing", TraceEventType.Verbose, "")
				' Closing is cancelled only when all three hold: the photo app is licensed, the
				' apps tile is maximized and the photo tab is selected. Instead the layout is
				' reset, so the first close leaves the photo view and a second close proceeds.
				' Plain And evaluates every operand.
				If AppSettings.CodexAppProPhotoAppLizenziert And _
				   radtivitmApps.TileState = TileViewItemState.Maximized And _
				   ucSelreVex.radtabAppPhoto.IsSelected = True Then
					ucSelreVex.radtabAppPhoto.IsSelected = False
					rowHeaderInfoCenter.Height = New GridLength(180)
					radtivInfoCenter.MinimizedRowHeight = New GridLength(210)
					' If no tile was maximized before, the heights are still reset but no tile is
					' restored.
					If Not IsNothing(_PreviousTileViewItem) Then
						_PreviousTileViewItem.TileState = TileViewItemState.Maximized
					End If
					e.Cancel = True
				End If
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub


		''' <summary>
		''' The subscription is added only after InitControls and DatenAktualisieren succeed; an
		''' exception in either skips it.
		''' </summary>
		Private Sub Evt_MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
			Try
				InitControls()
				DatenAktualisieren()
				AddHandler _WebServerClient.SSHDownloadCompleted, AddressOf Evt_NewsletterDownloadIsCompleted
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		''' <summary>
		''' EventHandler für runderneuerte NewsletterDownload...
		''' </summary>
		''' <param name="sender"></param>
		''' <param name="e"></param>
		''' <remarks></remarks>
		Private Sub Evt_NewsletterDownloadIsCompleted(ByVal sender As Object, ByVal e As SftpDownloadAsyncResult)
			Try
				' A finished download marks the newsletter menu item red and refreshes the list; a
				' cancelled download is only logged as an error.
				If Not e.IsDownloadCanceled Then
					radmnuitmNewsInfo.Background = New SolidColorBrush(Colors.Red)

					NewsletterRefreshAsyncAfterDownload()

				Else
					Logger.WriteEntry("Fehler beim Herunterladen des Newsletters.", TraceEventType.Error, "")
				End If

			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub


		''' <summary>
		''' Close raises Closing, so the photo app check there can still cancel this exit.
		''' </summary>
		Private Sub Evt_mnuitmExit_Click(sender As Object, e As RoutedEventArgs)
			Try
				Logger.WriteEntry("Evt_mnuitmExit_Click -> IxtaRex wird geschlossen.", TraceEventType.Verbose, "")
				Me.Close()
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		Private Sub Evt_mnuitmICOpen_Click(sender As Object, e As RoutedEventArgs)
			Try
				DatenAktualisieren()
				WindowHelper.BringToFront(Me)
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		Private Sub Evt_radmnuitmAktualisieren_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
			Try
				' The Finally block clears the info panel whether or not the reload throws.
				InfoPanel("Bitte etwas Geduld, Daten werden neu geladen...", True)
				DatenAktualisieren()
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			Finally
				InfoPanel(String.Empty, False)
			End Try
		End Sub

		''' <summary>
		''' Close raises Closing, so the photo app check there can still cancel this exit.
		''' </summary>
		Private Sub Evt_radmnuitmBeenden_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
			Try
				Logger.WriteEntry("Evt_radmnuitmBeenden_Click -> IxtaRex wird geschlossen.", TraceEventType.Verbose, "")
				Me.Close()
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		Private Sub Evt_radmnuitmDrucken_SubmenuCheckedChanged(sender As Object, e As RoutedEventArgs) Handles _
			   radmnuitmDrucken.Checked,
			   radmnuitmDrucken.Unchecked
			Try
				' Each check and uncheck saves the print settings immediately.
				AppSettings.DruckDataContext.DruckEinstellungen.SaveSettings()
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try

		End Sub

		Private Sub Evt_radmnuitmDruck_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs) Handles _
				  radmnuitmDruck.Click,
				  radmnuitmDesign.Click
			Dim reportLib As XElement, ReportParameter As XElement
			Dim strModus As String

			Try
				Dim _relstSelection As Reporting.ReportFile = TryCast(radcboListen.SelectedItem, Reporting.ReportFile)
				' Without a selected report file neither printing nor design starts.
				If IsNothing(_relstSelection) Then Exit Sub

				Dim _Sender As FrameworkElement = CType(sender, FrameworkElement)

				' The XML has a Report root holding a timestamp comment, a Variablen element with
				' print and general settings, and a Gesamt element with all module data.
				reportLib = New XElement("Report")

				reportLib.Add(New XComment("Datenaufbereitung Wiedervorlage aus IxtaRex (" & Date.Now.ToString("dd.MM.yyyy, HH:mm") & ")"))

				'---- Parameter aufbereiten ----'
				ReportParameter = New XElement("Variablen")
				AppSettings.DruckDataContext.DruckEinstellungen.ToXElem("DruckEinstellungen", "Druck.").Elements.ToList.ForEach(AddressOf ReportParameter.Add)
				' Missing data contexts are replaced by empty instances, so every section is
				' written even before the data has been loaded.
				Dim _GeneralData As GeneralData = If(AppSettings.GeneralDataContext, New GeneralData)
				_GeneralData.ToXElem("GeneralData", "Allg.").Elements.ToList.ForEach(AddressOf ReportParameter.Add)
				reportLib.Add(ReportParameter)

				'---- xElement für den Datafilter aufbereiten ----'
				Dim _Gesamt As New Gesamt With {.AppPrj = If(AppSettings.AppsDachDataContext, New AppProjekte),
												.Erinner = If(AppSettings.ErinnerungDataContext, New Erinnerungen),
												.Geb = If(AppSettings.GeburtstageDataContext, New Geburtstage),
												.OP = If(AppSettings.OPDataContext, New Buchungen),
												.Outlook = If(AppSettings.OutlookDataContext, New Termine),
												.Prj = If(AppSettings.ProjekteDataContext, New Projekte),
												.Wart = If(AppSettings.WartungenDataContext, New Projekte),
												.Wetter = If(AppSettings.WetterDataContext, New WetterInfos)}
				reportLib.Add(_Gesamt.ToXElem("Gesamt"))

				'---- Daten als permanente Datei speichern ----'
				If Not Directory.Exists(AppSettings.ReportPfad) Then Directory.CreateDirectory(AppSettings.ReportPfad)

				' ReportPfad is concatenated directly, so it must end with a path separator. Any
				' existing file is deleted and then rewritten.
				Dim StrFile As String = AppSettings.ReportPfad & "Wiedervorlage.xml"
				If ioF.Exists(StrFile) Then ioF.Delete(StrFile)
				reportLib.Save(StrFile)

				' The design menu item yields mode "D"; every other sender, here the print item,
				' yields "P".
				strModus = If(_Sender.Name = radmnuitmDesign.Name, "D", "P")
				' Module 6001 is passed together with the company number, the quoted XML path, the
				' report file path and the window title; for example "Modus=P Modul=6001
				' FirmenNr=1 XML="...Wiedervorlage.xml" ...".
				ProgramCaller.CallWinReport("Modus=" & strModus & " Modul=" & 6001 & " FirmenNr=" & AppSettings.DataAccess.FirmenNr.ToString & " XML=" & ControlChars.Quote & StrFile & ControlChars.Quote & " ReportFile=" & ControlChars.Quote & _relstSelection.ReportFilePath & ControlChars.Quote & " WinTitle=" & ControlChars.Quote & "IxtaRex - Wiedervorlage" & ControlChars.Quote, False)

			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		Private Sub Evt_radmnuitmKonfiguration_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
			Try
				'Konfigurationsfenster anzeigen
				Dim _win As New Konfiguration(radtivInfoCenter)
				_win.ShowDialog()

				If Not _win.Cancel Then
					SetModuleSettings()
				End If
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

		Private Sub Evt_radmnuitmradmnuitmNewsInfo_Click(sender As Object, e As Telerik.Windows.RadRoutedEventArgs)
			Try
				' If no newsletter data context exists, the click does nothing; an empty list
				' shows an information message instead.
				If Not IsNothing(AppSettings.NewsletterDataContext) Then
					If AppSettings.NewsletterDataContext.Liste.Count > 0 Then
						OpenCalvarioNewsletter()
					Else
						MessageBox.Show("Es liegen keine Calvario Newsletter vor. ", "Newsletter-Info...", MessageBoxButton.OK, MessageBoxImage.Information)
					End If
				End If
			Catch ex As Exception
				CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
			End Try
		End Sub

#End Region ' Targets von Menuitem-Klicks

	End Class
End Namespace
