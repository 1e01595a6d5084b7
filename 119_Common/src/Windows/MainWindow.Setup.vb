' Sets up the main window: it builds the list of info-center modules in
' AppSettings.InfoCenterModule, applies display positions and a lock list from the settings to it,
' loads a logo and adapts the appointment views. InitControls fixes the order of setup: settings
' are loaded and the module list is built before SetModuleSettings uses it, then the exit timer,
' the event hooks and the logo follow. Clicking a tile or its list box maximizes that tile. A
' DispatcherTimer closes the window once the companion client process has ended. Helpers show a
' busy panel that repaints during long work, download the newest missing newsletter PDF and open a
' newsletter viewer.
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Classes

Namespace Windows

    Partial Public Class MainWindow
        Inherits System.Windows.Window
        Implements Common.VB.Interfaces.IViewStateManagerClient

#Region "Fields"

        ''' <summary>
        ''' Because it is a DispatcherTimer, Tick runs on the UI thread, so the handler can call
        ''' Me.Close and show dialogs without marshalling.
        ''' </summary>
        Private WithEvents VelveLorClosedTimer As New DispatcherTimer
        ''' <summary>
        ''' One client instance for this window; NewsletterDownloaden reuses it for each download.
        ''' </summary>
        Private _WebServerClient As New Common.VB.Classes.WebServerClient
        ''' <summary>
        ''' Set the first time GetModulInfoFromSettings falls back to the default order, and never
        ''' cleared, so that reset happens at most once per window instance.
        ''' </summary>
        Private _DefaultOrderRestored As Boolean

#End Region

#Region "Eventhandler"

        ''' <summary>
        ''' Tiles react to MouseLeftButtonDown, and list boxes react to MouseLeftButtonUp so that
        ''' the list's own selection click finishes first. The Apps tile has no list box in this
        ''' set, so it can only be maximized through the tile itself.
        ''' </summary>
        Private Sub Evt_radTileViewItem_Click(sender As Object, e As MouseButtonEventArgs) Handles radtivitmPrjRep.MouseLeftButtonDown, radlstPrjRep.MouseLeftButtonUp, radtivitmWartung.MouseLeftButtonDown, radlstWartung.MouseLeftButtonUp, radtivitmApps.MouseLeftButtonDown, radtivitmOP.MouseLeftButtonDown, radlstOP.MouseLeftButtonUp, radtivitmMitarbeiter.MouseLeftButtonDown, radlstMitarbeiter.MouseLeftButtonUp, radtivitmTermine.MouseLeftButtonDown, radlstTermine.MouseLeftButtonUp, radtivitmAbwesenheit.MouseLeftButtonDown, radlstAbwesenheit.MouseLeftButtonUp, radtivitmArchiv.MouseLeftButtonDown, radlstArchiv.MouseLeftButtonUp, radtivitmRechPruef.MouseLeftButtonDown, radlstRechPruef.MouseLeftButtonUp

            Try

                ' A tile is maximized directly; for a list box the Select Case below maps it to
                ' the tile that holds it.
                If TypeOf sender Is RadTileViewItem Then
                    CType(sender, RadTileViewItem).TileState = Telerik.Windows.Controls.TileViewItemState.Maximized

                ElseIf TypeOf sender Is RadListBox Then

                    ' Select Case True compares object references, so only the exact list box
                    ' instances listed here match; any other RadListBox sender falls through and
                    ' changes nothing.
                    Select Case True
                        Case sender Is radlstPrjRep
                            radtivitmPrjRep.TileState = TileViewItemState.Maximized
                        Case sender Is radlstWartung
                            radtivitmWartung.TileState = TileViewItemState.Maximized
                        Case sender Is radlstOP
                            radtivitmOP.TileState = TileViewItemState.Maximized
                        Case sender Is radlstMitarbeiter
                            radtivitmMitarbeiter.TileState = TileViewItemState.Maximized
                        Case sender Is radlstTermine
                            radtivitmTermine.TileState = TileViewItemState.Maximized
                        Case sender Is radlstAbwesenheit
                            radtivitmAbwesenheit.TileState = TileViewItemState.Maximized
                        Case sender Is radlstArchiv
                            radtivitmArchiv.TileState = TileViewItemState.Maximized
                        Case sender Is radlstRechPruef
                            radtivitmRechPruef.TileState = TileViewItemState.Maximized
                    End Select
                End If

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Closes this window once neither the client process named in
        ''' AppSettings.VelvelorClientName nor a process named "VB6" is running; the second name is
        ''' checked only when the first finds none.
        ''' </summary>
        Private Sub Evt_VelveLorClosedTimer_Tick(sender As Object, e As EventArgs)

            Try
                Dim arProcESSinfo() As Process

                arProcESSinfo = Process.GetProcessesByName(AppSettings.VelvelorClientName)

                ' GetProcessesByName returns an empty array, not Nothing, when no process matches,
                ' so a Length check is enough.
                If arProcESSinfo.Length <= 0 Then
                    arProcESSinfo = Process.GetProcessesByName("VB6")
                    If arProcESSinfo.Length <= 0 Then

                        Common.VB.Classes.Logging.Logger.WriteEntry("Velvelor (" & AppSettings.VelvelorClientName & ") wurde geschlossen -> IxtaRex wird geschlossen.", TraceEventType.Information)

                        Me.Close()
                    End If
                End If

            Catch ex As Exception
                ' The timer is stopped before the dialog is shown; otherwise every later tick
                ' would fail again and open another error box.
                VelveLorClosedTimer.Stop()
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

#End Region

#Region "Methods"

        ''' <summary>
        ''' Runs only InitializeComponent and the tile-state start values; module and settings setup
        ''' happens later in InitControls.
        ''' </summary>
        Public Sub New()

            ' Dieser Aufruf ist für den Designer erforderlich.
            Try
                InitializeComponent()

                ' The XAML language drives culture-aware formatting in bindings, so dates and
                ' numbers show in German format across the window.
                Language = XmlLanguage.GetLanguage("de-DE")

                _PreviousTileViewItem = Nothing
                ' The tracked tile starts at whatever tile the XAML marks as maximized, and there
                ' is no previous tile yet.
                _CurrentTileViewItem = radtivInfoCenter.MaximizedItem

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try

            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        End Sub

        ''' <summary>
        ''' All three controls share one handler for their request to delete reminders. The handlers
        ''' are added once from InitControls; calling this a second time would run the handler twice
        ''' for each request.
        ''' </summary>
        Private Sub AddEventHandler()
            Try
                AddHandler ucProjekte.RequestErinnerungenLoeschen, AddressOf Evt_RequestErinnerungenLoeschen
                AddHandler ucWartungen.RequestErinnerungenLoeschen, AddressOf Evt_RequestErinnerungenLoeschen
                AddHandler ucArchiv.RequestErinnerungenLoeschen, AddressOf Evt_RequestErinnerungenLoeschen

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Replaces any earlier list with a new one. Each module gets its default position 0 to 8,
        ''' and the matching tile's Tag holds the same number, so a tile can be traced back to its
        ''' module. GetModulInfoFromSettings finds entries by these names, so a name changed here
        ''' must also change there.
        ''' </summary>
        Private Sub CreateModulContainer()
            Try
                AppSettings.InfoCenterModule = New List(Of DataObjectModul)

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "PrjRep",
                        .ModulIndex = 0
                    })

                radtivitmPrjRep.Tag = 0

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Wartung",
                        .ModulIndex = 1
                    })

                radtivitmWartung.Tag = 1

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Apps",
                        .ModulIndex = 2
                    })

                radtivitmApps.Tag = 2

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "OP",
                        .ModulIndex = 3
                    })

                radtivitmOP.Tag = 3

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Mitarbeiter",
                        .ModulIndex = 4
                    })

                radtivitmMitarbeiter.Tag = 4

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Termine",
                        .ModulIndex = 5
                    })

                radtivitmTermine.Tag = 5

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Abwesenheit",
                        .ModulIndex = 6
                    })

                radtivitmAbwesenheit.Tag = 6

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "Archiv",
                        .ModulIndex = 7
                    })

                radtivitmArchiv.Tag = 7

                AppSettings.InfoCenterModule.Add(New DataObjectModul With {
                        .ModulName = "RechPruef",
                        .ModulIndex = 8
                    })

                radtivitmRechPruef.Tag = 8

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Starts the asynchronous refresh and returns before it has finished, so callers cannot
        ''' wait for it or catch its exceptions here.
        ''' </summary>
        Public Sub DatenAktualisieren()
            DatenAktualisierenAsync()
        End Sub

        ''' <summary>
        ''' The order matters: both settings stores must be loaded before CreateModulContainer and
        ''' GetModulInfoFromSettings read positions from them. The print menu is bound to the print
        ''' settings context after that context has loaded its settings.
        ''' </summary>
        Private Sub GetAppSettings()
            Try
                AppSettings.Einstellungen.LoadSettings()
                AppSettings.DruckDataContext.DruckEinstellungen.LoadSettings()

                radmnuitmDrucken.DataContext = AppSettings.DruckDataContext
                CreateModulContainer()
                GetModulInfoFromSettings()

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Overwrites each module's default position with its stored display position; a negative
        ''' ModulIndex marks the module as hidden. If a name is missing from the list, Find returns
        ''' Nothing and the assignment throws, which ends up in the catch below.
        ''' </summary>
        Private Sub GetModulInfoFromSettings()
            Try
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "PrjRep").ModulIndex = AppSettings.Einstellungen.DisplayPrjRep
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Wartung").ModulIndex = AppSettings.Einstellungen.DisplayWartung
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Apps").ModulIndex = AppSettings.Einstellungen.DisplayApps
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "OP").ModulIndex = AppSettings.Einstellungen.DisplayOP
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Mitarbeiter").ModulIndex = AppSettings.Einstellungen.DisplayMitarbeiter
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Termine").ModulIndex = AppSettings.Einstellungen.DisplayTermine
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Abwesenheit").ModulIndex = AppSettings.Einstellungen.DisplayAbwesenheit
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Archiv").ModulIndex = AppSettings.Einstellungen.DisplayArchiv
                AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "RechPruef").ModulIndex = AppSettings.Einstellungen.DisplayRechPruef

                ' The lock list uses the default positions from CreateModulContainer as ids, not
                ' the stored display positions. For example, "1,7" hides Wartung and Archiv
                ' whatever order the user has set.
                If AppSettings.LockingList <> String.Empty Then
                    '-> 0,1,2,3,4,5,6
                    Dim arr() As String = AppSettings.LockingList.Split(CChar(","))
                    For Each strbaustein As String In arr
                        Dim baustein As Integer = 0

                        ' Integer.TryParse allows leading and trailing spaces, so "1, 7" works
                        ' too. Entries that are not numbers are skipped, as are numbers outside 0
                        ' to 8, and a repeated id only hides its module again.
                        If Integer.TryParse(strbaustein, baustein) Then

                            Select Case baustein
                                Case 0
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "PrjRep").ModulIndex = -1
                                Case 1
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Wartung").ModulIndex = -1
                                Case 2
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Apps").ModulIndex = -1
                                Case 3
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "OP").ModulIndex = -1
                                Case 4
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Mitarbeiter").ModulIndex = -1
                                Case 5
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Termine").ModulIndex = -1
                                Case 6
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Abwesenheit").ModulIndex = -1
                                Case 7
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "Archiv").ModulIndex = -1
                                Case 8
                                    AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulName = "RechPruef").ModulIndex = -1
                            End Select
                        End If

                    Next
                End If

                ' If no module is left visible (all display settings and locks give -1), the
                ' default order 0 to 8 is saved and the method runs again. Setting _DefaultOrderRestored
                ' first stops a second reset, so if the lock list still hides every module, the
                ' recursion ends.
                If IsNothing(AppSettings.InfoCenterModule.Find(Function(fc) fc.ModulIndex >= 0)) AndAlso _DefaultOrderRestored = False Then
                    AppSettings.Einstellungen.DisplayPrjRep = 0
                    AppSettings.Einstellungen.DisplayWartung = 1
                    AppSettings.Einstellungen.DisplayApps = 2
                    AppSettings.Einstellungen.DisplayOP = 3
                    AppSettings.Einstellungen.DisplayMitarbeiter = 4
                    AppSettings.Einstellungen.DisplayTermine = 5
                    AppSettings.Einstellungen.DisplayAbwesenheit = 6
                    AppSettings.Einstellungen.DisplayArchiv = 7
                    AppSettings.Einstellungen.DisplayRechPruef = 8

                    AppSettings.Einstellungen.SaveSettings()

                    _DefaultOrderRestored = True

                    GetModulInfoFromSettings()
                End If

                ' Both the day view and the week view of the appointments control get the same
                ' minimum time-ruler extent, 800 when the setting has no value.
                Dim factor = AppSettings.Einstellungen.MinTimeRulerExtent

                If Not IsNothing(factor) Then
                    ucTermine.OutlookDayView.MinTimeRulerExtent = factor
                    ucTermine.OutlookWeekView.MinTimeRulerExtent = factor
                Else
                    ucTermine.OutlookDayView.MinTimeRulerExtent = 800
                    ucTermine.OutlookWeekView.MinTimeRulerExtent = 800
                End If

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' When pbolActivate is False the panel is collapsed, but its text is still replaced. The
        ''' synchronous Dispatcher.Invoke at Background priority queues behind pending render and
        ''' layout work, so the new text is drawn even while the UI thread is busy with the work
        ''' that called this.
        ''' </summary>
        Public Sub InfoPanel(ByVal pstrInfoText As String, Optional ByVal pbolActivate As Boolean = True)
            With borWait
                If pbolActivate Then
                    .Visibility = Visibility.Visible
                Else
                    .Visibility = Visibility.Collapsed
                End If
                txbInfoText.Text = pstrInfoText
                ' CrossAppDomainDelegate serves only as a ready-made parameterless Sub delegate
                ' type for RefreshInfoText.
                .Dispatcher.Invoke(New CrossAppDomainDelegate(AddressOf RefreshInfoText), DispatcherPriority.Background, Nothing)
            End With
        End Sub

        ''' <summary>
        ''' One failing step aborts the steps after it, because they share one Try. For example, an
        ''' exception in SetModuleSettings means the exit timer, event handlers and logo are not set
        ''' up.
        ''' </summary>
        Private Sub InitControls()
            Try

                GetAppSettings()
                SetModuleSettings()
                StartVelveLorExitTimer()
                AddEventHandler()
                LoadLogo()

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        Private Sub LoadLogo()
            Try
                ' InfoCenterStartPath is joined without a separator, so it must end with one. The
                ' folder is created up front so the user has a place to drop a custom logo.
                Dim logoDirectory As String = AppSettings.InfoCenterStartPath & "Logo"

                If Not Directory.Exists(logoDirectory) Then
                    Directory.CreateDirectory(logoDirectory)
                End If

                Dim pathExternalLogo As String = logoDirectory & "\Logo.png"

                ' A Logo.png placed in that folder takes precedence. Otherwise the logo compiled
                ' into the application is loaded through a relative pack URI.
                If File.Exists(pathExternalLogo) Then
                    'Externes Logo vorhanden
                    imgLogo.Source = New Media.Imaging.BitmapImage(New Uri(pathExternalLogo, UriKind.Absolute))
                Else
                    'Internes Logo laden
                    imgLogo.Source = New Media.Imaging.BitmapImage(New Uri("/IxtaRex;Component/Graphics/codex-online.png", UriKind.Relative))
                End If

                ' The tooltip shows the full logo folder path, so the user knows where to copy
                ' their own PNG.
                imgLogo.ToolTip = "Info: Bei Bedarf können Sie sich ihr eigenes Logo hinterlegen." & vbCrLf & "Kopieren Sie dazu eine Datei (PNG-Format) mit dem Namen: Logo.png in das Verzeichnis: " & logoDirectory

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Downloads at most one newsletter per call. The list is sorted by VersionNr, highest
        ''' first, and the first of the top ten whose PDF is not yet at the server path is
        ''' downloaded. For example, with versions 40 to 45 where 45 and 44 are already there, only
        ''' 43.pdf is fetched. If the list is empty or all ten files exist, nothing happens.
        ''' </summary>
        Private Sub NewsletterDownloaden(pNewsletterVersionen As NewsletterVersionen,
                                         pbolShowErrMsg As Boolean)
            Try
                Dim NewsletterPath As String = String.Empty

                Dim TopTen = (From nl In pNewsletterVersionen.Liste
                              Order By nl.VersionNr Descending Take 10).ToList()

                For Each nldate In TopTen
                    ' VelvelorPfadServer must end with a path separator. With VersionNr 42 the
                    ' target is <VelvelorPfadServer>IxtaRex\Newsletter\42.pdf.
                    Dim text = AppSettings.VelvelorPfadServer & "IxtaRex\Newsletter\" & nldate.VersionNr.ToString() & ".pdf"

                    ' An existing file marks a version as already downloaded; the loop stops at
                    ' the first missing one, which is the newest missing version.
                    If (Not System.IO.File.Exists(text)) Then
                        NewsletterPath = text
                        Exit For

                    End If
                Next

                If Not String.IsNullOrEmpty(NewsletterPath) Then
                    Dim ERRMsg As String = ""
                    ' The local file name becomes the remote name, and the full path is where the
                    ' file is stored. Failures come back as text in ERRMsg, and the code then
                    ' checks that text.
                    _WebServerClient.SSHDownloadFileBackground(Path.GetFileName(NewsletterPath), NewsletterPath, AppSettings.FTPServer, AppSettings.FTPServerDirectory, AppSettings.FTPServerUser, AppSettings.FTPServerPassword, ERRMsg)

                    If Not String.IsNullOrEmpty(ERRMsg) Then
                        ' When pbolShowErrMsg is False, for example on a background run, download
                        ' failures and exceptions stay silent and nothing is shown to the user.
                        If pbolShowErrMsg Then
                            Dim titel As String = "Fehler beim Herunterladen des Newsletters"
                            Dim beschreibung As String = titel
                            Dim details As String = beschreibung + vbCrLf + vbCrLf + ERRMsg

                            Common.VB.Dialogs.CdMsgBox.ShowMsg(titel, "Fehlermeldung", details, "Details", MessageBoxButton.OK, MessageBoxImage.Error)
                        End If

                    End If
                End If

            Catch ex As Exception
                If pbolShowErrMsg Then
                    Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' The viewer is sized from this window, e.g. a 1000 x 1600 window gives a 900 x 1120
        ''' viewer, centered on the screen. ShowDialog blocks until the viewer closes.
        ''' </summary>
        Private Sub OpenCalvarioNewsletter()
            Try

                Dim Viewer As New CalvarioNews
                Viewer.Height = Me.Height * 0.9
                Viewer.Width = Me.Width * 0.7
                Viewer.WindowStartupLocation = WindowStartupLocation.CenterScreen
                Viewer.ShowDialog()

            Catch ex As Exception
                Common.VB.Dialogs.CdMsgBox.ShowErr(ex, "")
            End Try
        End Sub

        ''' <summary>
        ''' Called through the dispatcher in InfoPanel; UpdateLayout forces an immediate measure and
        ''' arrange of the busy panel with its new text.
        ''' </summary>
        Private Sub RefreshInfoText()
            borWait.UpdateLayout()
        End Sub

#End Region


    End Class


End Namespace
