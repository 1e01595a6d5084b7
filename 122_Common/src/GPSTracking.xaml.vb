' A window that shows where the selected devices were on a chosen date, as pins on the RadMap
' radmapFahrzeugOrtung, and asks Bing for a driving route between one device's positions. On
' ContentRendered, InitControls fills the device checkbox list and GetGPSPositions loads the day's
' positions into _GPSLocations, which DisplayGPSLocations then shows as one pin per device at its
' latest position. A route hyperlink redraws only that device's positions and calls
' StreckeAnzeigenBerechnen, which sends an asynchronous request. The result arrives in
' Evt_routeProvider_RoutingCompleted, which draws it on routeLayer. Demo mode swaps
' AppSettings.KundeNr and the closing handler puts the saved value back.
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Globalization
Imports DataObjects
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Threading
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Map
Imports Telerik.Windows.Controls.DataVisualization.Map
Imports System.Windows.Media
Imports System.Web
Imports Common.VB.Dialogs

Public Class GPSTracking
    ''' <summary>
    ''' Zoom used when focusing on a single position, and the ceiling applied after a calculated
    ''' route sets the view.
    ''' </summary>
    Private Const _MaxZoomLevel As Integer = 19
    Private routeProvider As BingRestMapProvider
    ''' <summary>
    ''' Passed to SynchroData.GetDataGPS, and checked on Closing to decide whether
    ''' AppSettings.KundeNr must be restored.
    ''' </summary>
    Private _bolDemoModus As Boolean = False
    ''' <summary>
    ''' Map centre used by InitControls before any positions are loaded.
    ''' </summary>
    Private _DefLoc As Location = New Location With {.Latitude = 50.1346, .Longitude = 9.4125}
    Private _DemoKundeNr As String = "1234567"
    ''' <summary>
    ''' Every position from the last fetch, replaced as a whole by GetGPSPositions.
    ''' DisplayGPSLocations sorts this list in place and writes a Color into its items, so later
    ''' readers see that order and those colours.
    ''' </summary>
    Private _GPSLocations As List(Of GPSLocation) = New List(Of GPSLocation)
    ''' <summary>
    ''' Holds the device whose route was last requested; it is set just before the request is sent.
    ''' </summary>
    Private _strGeräteIDRouteCalculated As String = Nothing
    ''' <summary>
    ''' AppSettings.KundeNr as it was before demo mode switched it, restored when the window closes.
    ''' </summary>
    Private _strKundeNrRestore As String

#Region "private Methods"
    ''' <summary>
    ''' Centres and zooms the map so that all pins on informationLayer are in view.
    ''' </summary>
    Private Sub SetBestView()

        Try

            Dim bestView As Telerik.Windows.Controls.Map.LocationRect = informationLayer.GetBestView(informationLayer.Items.Cast(Of Object))

            ' The rect needs the map control to work out a zoom level that fits that map's
            ' viewport.
            bestView.MapControl = radmapFahrzeugOrtung
            radmapFahrzeugOrtung.Center = bestView.Center

            ' A zoom outside the slider range is not clamped to the nearer bound: both too low and
            ' too high end at the slider Maximum.
            If bestView.ZoomLevel < radsldZoomLevel.Minimum Or bestView.ZoomLevel > radsldZoomLevel.Maximum Then
                radmapFahrzeugOrtung.ZoomLevel = radsldZoomLevel.Maximum
            Else
                radmapFahrzeugOrtung.ZoomLevel = bestView.ZoomLevel
            End If


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Builds an empty polyline with the given stroke colour and width; points are added by the
    ''' caller. Returns Nothing if construction fails.
    ''' </summary>
    Private Function CreateNewPolyline(color As Color, thickness As Double) As Telerik.Windows.Controls.Map.PolylineData

        Try

            Dim pointData As Telerik.Windows.Controls.Map.PolylineData = New Telerik.Windows.Controls.Map.PolylineData() With {
                .ShapeFill = New Telerik.Windows.Controls.Map.MapShapeFill() With {
                    .Stroke = New SolidColorBrush(color),
                    .StrokeThickness = thickness
                    },
                .Points = New Telerik.Windows.Controls.Map.LocationCollection()
                }

            Return pointData
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return Nothing

        End Try


    End Function

    ''' <summary>
    ''' Rebuilds all pins on informationLayer. When pbolOnlyLastPostion is True, each device in pReg
    ''' gets one pin at its latest position and the result fills radgrdGPSPositionen. Otherwise all
    ''' positions are shown and fill radgrdWegpunkte, which Evt_hypWegpunkt_Click searches.
    ''' </summary>
    Private Sub DisplayGPSLocations(ByVal pReg As List(Of Registrierung),
                                    pbolOnlyLastPostion As Boolean)

        Try

            Me.Cursor = Cursors.Wait

            Me.informationLayer.Items.Clear()

            ' Palette of seven pin colours; devices beyond the seventh reuse it from the start.
            Dim arrColors As List(Of Color) = New List(Of Color)
            arrColors.Add(Colors.LightYellow)
            arrColors.Add(Colors.LightBlue)
            arrColors.Add(Colors.LightGreen)
            arrColors.Add(Colors.LightSalmon)
            arrColors.Add(Colors.LightSkyBlue)
            arrColors.Add(Colors.LightGoldenrodYellow)
            arrColors.Add(Colors.White)
            Dim mapPoint As MapPinPoint
            Dim strGeräteID As String = String.Empty
            Dim colorCurr As Color = Nothing

            Dim iColorCount As Integer = 0
            Dim GPSLocationsShow As List(Of GPSLocation) = New List(Of GPSLocation)
            If pbolOnlyLastPostion Then
                ' After this sort by GeräteID and then DatumZeit, FindLast on a device returns its
                ' entry with the latest DatumZeit. Devices without any position are skipped, and
                ' pins follow the order of pReg.
                _GPSLocations.Sort(AddressOf SortGPSLocationByGeräteIDDatumZeit)
                Dim lstGPsAnzeige As List(Of GPSLocation) = New List(Of GPSLocation)
                For Each itReg As Registrierung In pReg
                    Dim GPSLoc As GPSLocation = _GPSLocations.FindLast(Function(fc) fc.GeräteID = itReg.GeräteID)
                    If Not IsNothing(GPSLoc) Then lstGPsAnzeige.Add(GPSLoc)
                Next
                GPSLocationsShow = lstGPsAnzeige
            Else
                GPSLocationsShow = _GPSLocations
                ' The filter applies only to a single registration; with two or more, every loaded
                ' position is shown, whatever pReg holds.
                If pReg.Count = 1 Then
                    GPSLocationsShow = GPSLocationsShow.FindAll(Function(fc) fc.GeräteID = pReg(0).GeräteID)
                End If
            End If
            Dim iPositionCount As Integer = 0
            For Each GPSLoc As GPSLocation In GPSLocationsShow



                ' The colour changes whenever DeviceName differs from the previous item, so it
                ' relies on each device's positions being adjacent. Example: devices A, A, B, C
                ' get LightYellow, LightYellow, LightBlue, LightGreen, and an eighth distinct
                ' device wraps back to LightYellow.
                If strGeräteID = String.Empty Then
                    colorCurr = arrColors(0)
                    strGeräteID = GPSLoc.DeviceName
                ElseIf strGeräteID <> GPSLoc.DeviceName Then
                    strGeräteID = GPSLoc.DeviceName
                    iColorCount += 1
                    If iColorCount > arrColors.Count - 1 Then iColorCount = 0
                    colorCurr = arrColors(iColorCount)
                End If
                GPSLoc.Color = colorCurr

                Dim strImagePath As String = "/Images/flagfinish_32.png"
                Dim imgFahrzeug As System.Windows.Media.Imaging.BitmapImage = New System.Windows.Media.Imaging.BitmapImage(New Uri(strImagePath, UriKind.Relative))
                ' In full mode, the first of several positions gets the lorry image, the middle
                ' ones none, and the last keeps the finish flag. With three positions: lorry,
                ' none, flag. A single position keeps the flag. Because the last-position pass
                ' already sorted _GPSLocations by device and time, first means earliest.
                If pbolOnlyLastPostion = False Then
                    iPositionCount += 1
                    If iPositionCount = 1 And iPositionCount < GPSLocationsShow.Count Then
                        strImagePath = "/Images/lorry_32.png"
                        imgFahrzeug = New System.Windows.Media.Imaging.BitmapImage(New Uri(strImagePath, UriKind.Relative))
                    ElseIf iPositionCount < GPSLocationsShow.Count Then
                        imgFahrzeug = Nothing
                    End If
                End If
                mapPoint = New MapPinPoint() With {.ToolTip = GPSLoc.DeviceName,
                        .Background = New SolidColorBrush(colorCurr),
                        .Foreground = New SolidColorBrush(Colors.Navy),
                        .BorderBrush = New SolidColorBrush(Colors.Red),
                        .BorderThickness = New Thickness(1),
                        .Text = GPSLoc.Text,
                        .ImageSource = imgFahrzeug
                        }

                Dim locMapPoint As New Telerik.Windows.Controls.Map.Location
                locMapPoint.Latitude = GPSLoc.Latitude
                locMapPoint.Longitude = GPSLoc.Longitude
                ' Each pin moves the centre, but SetBestView after the loop sets the final centre
                ' and zoom.
                radmapFahrzeugOrtung.Center = locMapPoint
                mapPoint.SetValue(MapLayer.LocationProperty, locMapPoint)
                MapLayer.SetLocation(mapPoint, locMapPoint)
                informationLayer.Items.Add(mapPoint)
            Next

            SetBestView()

            Me.informationLayer.UpdateLayout()
            ' The waypoint panel is only shown for the single-device view that comes from a route
            ' link.
            If pbolOnlyLastPostion Then
                Me.radgrdGPSPositionen.ItemsSource = GPSLocationsShow
                Me.radgrdWegpunkte.ItemsSource = Nothing
                Me.stpWegpunkte.Visibility = Visibility.Collapsed
            Else
                Me.radgrdWegpunkte.ItemsSource = GPSLocationsShow
                SetAdressenLocations()
                Me.stpWegpunkte.Visibility = Visibility.Visible
            End If

            Me.Cursor = Nothing
        Catch ex As Exception
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Sends a fixed three-waypoint route request through routeProvider. Its result is handled by
    ''' Evt_routeProvider_RoutingCompleted, like any other route.
    ''' </summary>
    Private Sub ExecuteRoutingTest()
        Dim request As BingRestRouteRequest = New BingRestRouteRequest()


        Dim waypoint1 As Location = New Location(42.7072638273239, 23.3318710327148)
        Dim waypoint2 As Location = New Location(48.1364169716835, 11.577525883913)
        Dim waypoint3 As Location = New Location(52.3712052404881, 4.8920676112175)

        request.Waypoints.Add("42.7072638273239, 23.3318710327148")
        request.Waypoints.Add("48.1364169716835, 11.577525883913")
        request.Waypoints.Add("52.3712052404881, 4.8920676112175")

        Me.routeProvider.CalculateRouteAsync(request)
    End Sub

    ''' <summary>
    ''' Loads the selected date's positions for all checked devices and shows each device's latest
    ''' one. With nothing checked, or no data, it shows a message and leaves the previous map and
    ''' result panel untouched.
    ''' </summary>
    Private Sub GetGPSPositions()

        Try
            Dim lstReg As List(Of Registrierung) = New List(Of Registrierung)
            ' Each checkbox carries GeräteID in Tag and DeviceName in Content, as InitControls and
            ' the demo handler create them. An indeterminate (Nothing) check state counts as
            ' unchecked.
            For Each cb As CheckBox In Me.radlstGeräte.Items
                If cb.IsChecked = True Then
                    lstReg.Add(New Registrierung With {.GeräteID = cb.Tag, .DeviceName = cb.Content})
                End If
            Next

            If lstReg.Count = 0 Then
                MessageBox.Show("keine Geräte (Fahrzeuge) selektiert.", "Anzeige aktualisieren...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Me.Cursor = Cursors.Wait

            ' The whole list is replaced, so positions from an earlier date or selection are
            ' dropped.
            Me._GPSLocations = SynchroData.GetDataGPS(Me.raddtpDatum.SelectedDate, lstReg, _bolDemoModus)

            Me.Cursor = Nothing

            If _GPSLocations.Count = 0 Then
                MessageBox.Show("für das ausgewählte Datum und Geräte liegen keine Aufzeichnungen vor.", "Einlesen der GPS Daten...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            DisplayGPSLocations(lstReg, True)

            Me.stpErgebnis.Visibility = Visibility.Visible

        Catch ex As Exception
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex)
        End Try


    End Sub

    Private Sub SetAdressenLocations(Optional pGPSLocationsShow As List(Of GPSLocation) = Nothing)


    End Sub

    ''' <summary>
    ''' Comparison for List.Sort by timestamp only. If comparing fails, it reports the error and
    ''' treats the items as equal.
    ''' </summary>
    Private Function SortGPSLocationByDatumZeit(item1 As GPSLocation, item2 As GPSLocation) As Integer

        Try
            Return item1.DatumZeit.CompareTo(item2.DatumZeit)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Orders by GeräteID first and then by DatumZeit, which groups each device's positions
    ''' chronologically. That grouping is what DisplayGPSLocations relies on for FindLast and for
    ''' colour runs.
    ''' </summary>
    Private Function SortGPSLocationByGeräteIDDatumZeit(item1 As GPSLocation, item2 As GPSLocation) As Integer

        Dim iSort As Integer
        Try
            iSort = item1.GeräteID.CompareTo(item2.GeräteID)
            If iSort = 0 Then
                iSort = item1.DatumZeit.CompareTo(item2.DatumZeit)
            End If

            Return iSort

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Creates a new road-mode Bing provider with tile caching, wires its route completed and error
    ''' events, and makes it the map's provider. Each call replaces the provider that the map and
    ''' route requests use.
    ''' </summary>
    Private Sub SetProvider()

        Try

            Me.routeProvider = New BingRestMapProvider(MapMode.Road, True, "YOUR_BING_MAPS_KEY")
            Me.routeProvider.IsTileCachingEnabled = True


            AddHandler routeProvider.CalculateRouteCompleted, AddressOf Evt_routeProvider_RoutingCompleted
            AddHandler routeProvider.CalculateRouteError, AddressOf Evt_CalculateRouteError
            Me.radmapFahrzeugOrtung.Provider = Me.routeProvider


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Requests a distance-optimised route through one device's positions in time order. The wait
    ''' cursor stays on until the completed or error handler resets it.
    ''' </summary>
    Private Sub StreckeAnzeigenBerechnen(ByVal pstrGeräteID As String)

        Try
            Dim gpsLocations As List(Of GPSLocation) = Me._GPSLocations.FindAll(Function(fc) fc.GeräteID = pstrGeräteID)
            gpsLocations.Sort(AddressOf SortGPSLocationByDatumZeit)

            ' Routing needs a start and an end, so a device with zero or one position is refused
            ' with a message.
            If gpsLocations.Count < 2 Then
                MessageBox.Show("Zur Berechnung der Strecke benötigen Sie min. zwei Positionen.", "Streckenberechnung...", MessageBoxButton.OK, MessageBoxImage.Information)
                Exit Sub
            End If

            Me.Cursor = Cursors.Wait

            ' Clears the previous route line before the new request is sent.
            routeLayer.Items.Clear()
            Dim request As BingRestRouteRequest = New BingRestRouteRequest()
            request.Options.RouteAttributes = BingRestRouteAttributes.All

            Dim strWaypoints As String = String.Empty
            Dim itemcount = 0
            For Each location As GPSLocation In gpsLocations
                itemcount += 1
                Dim bolAdd As Boolean = False
                ' At most 25 waypoints are sent: the first position plus the last 24. Example with
                ' 30 positions: itemcount 1 is kept, then items 7 to 30 are kept because they
                ' exceed 30 - 24 = 6, which makes 25 in total.
                If gpsLocations.Count > 25 Then
                    If itemcount = 1 Then
                        bolAdd = True
                    ElseIf itemcount > gpsLocations.Count - 24 Then
                        bolAdd = True
                    End If
                Else
                    bolAdd = True
                End If
                strWaypoints = strWaypoints & "Latitude.: " & location.Latitude.ToString & "  -  Longitude: " & location.Longitude.ToString & vbNewLine
                If bolAdd = True Then
                    request.Waypoints.Add(location.Latitude.ToString & ", " & location.Longitude.ToString)
                    Dim ll = request.Waypoints.Count
                End If

            Next
            If gpsLocations.Count > 25 Then
                MessageBox.Show("Für die Streckenberechnung können max. " & 25.ToString & " Wegpunkte berücksichtigt werden." & vbCrLf & _
                          "Es liegen jedoch " & gpsLocations.Count.ToString & " Wegpunkte vor. In der Berechnung wurde der Startpunkt und die letzten " & 24.ToString & " Positionen berücksichtigt." _
                          , "Streckenberechnung...", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
            Me._strGeräteIDRouteCalculated = pstrGeräteID

            request.Culture = New CultureInfo("de-DE")
            request.Options.RouteAttributes = BingRestRouteAttributes.All
            request.Options.Optimization = BingRestRouteOptimization.Distance

            Me.routeProvider.CalculateRouteAsync(request)

        Catch ex As Exception
            Me.Cursor = Nothing
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub
#End Region


#Region "Settings/Initialisations"
    ''' <summary>
    ''' Only the provider is set up here; the map view, date and device list are filled by
    ''' InitControls once content has rendered.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        Try
            ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
            SetProvider()

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Resets the window to its start state: result panel hidden, a fresh provider, default centre
    ''' at zoom 8, today's date, and every registered device listed and checked. It returns False
    ''' when no device is registered or an error occurs, which stops the first fetch.
    ''' </summary>
    Private Function InitControls() As Boolean

        Try
            Me.stpErgebnis.Visibility = Visibility.Collapsed
            SetProvider()

            Dim locMapPoint As New Telerik.Windows.Controls.Map.Location
            locMapPoint.Latitude = _DefLoc.Latitude
            locMapPoint.Longitude = _DefLoc.Longitude
            With Me.radmapFahrzeugOrtung
                .Center = _DefLoc
                .ZoomLevel = 8
            End With
            Me.raddtpDatum.SelectedDate = Date.Today
            Dim lstReg As List(Of Registrierung) = SynchroData.GetDataRegistrierungWebServer(New List(Of String) From {"Z", "T"})
            Me.radlstGeräte.Items.Clear()
            For Each itReg As Registrierung In lstReg
                Dim cb As New CheckBox With {.Content = itReg.DeviceName,
                    .Tag = itReg.GeräteID,
                    .IsChecked = True}
                Me.radlstGeräte.Items.Add(cb)
            Next
            If lstReg.Count = 0 Then
                MessageBox.Show("Sie haben keine Geräte für die Tempora App aktiviert.", "prüfe Geräte für die Fahrzeugverfolgung...", MessageBoxButton.OK, MessageBoxImage.Information)
                Return False
            End If

            Return True
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
            Return False
        End Try

    End Function
#End Region
    ''' <summary>
    ''' The cursor is reset here because a failed route never reaches the completed handler.
    ''' </summary>
    Private Sub Evt_CalculateRouteError(ByVal sender As Object, ByVal e As BingRestCalculateRouteErrorEventArgs)
        Me.Cursor = Nothing
        CdMsgBox.ShowErr(e.Error)
    End Sub

    ''' <summary>
    ''' Sets every device checkbox to the state of the clicked checkbox; an indeterminate state
    ''' unchecks them all.
    ''' </summary>
    Private Sub Evt_chkGruppierung_Checked(sender As Object, e As RoutedEventArgs) Handles chkAlleGeräte.Click

        Try
            Dim bolCheck As Boolean = False
            If CType(sender, CheckBox).IsChecked Then bolCheck = True

            For Each cb As CheckBox In Me.radlstGeräte.Items
                cb.IsChecked = bolCheck
            Next


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Puts back the customer number that demo mode replaced, so the change does not outlast this
    ''' window.
    ''' </summary>
    Private Sub Evt_GPSTracking_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        If _bolDemoModus Then
            AppSettings.KundeNr = _strKundeNrRestore
        End If
    End Sub

    Private Sub Evt_GPSTracking_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try

            If InitControls() = False Then Exit Sub

            GetGPSPositions()
            Exit Sub


        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_hypBestView_Click(sender As Object, e As RoutedEventArgs) Handles hypBestView.Click

        Try
            SetBestView()
            informationLayer.UpdateLayout()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The hyperlink's Tag holds a GeräteID. Building a list with only the matching device makes
    ''' DisplayGPSLocations take its single-device filter before the route is requested.
    ''' </summary>
    Private Sub Evt_hypRoute_Click(sender As Object, e As RoutedEventArgs)

        Try

            Dim strGeräteID As String = CType(sender, Documents.Hyperlink).Tag
            Dim lstRegs As List(Of Registrierung) = New List(Of Registrierung)
            For Each cb As CheckBox In Me.radlstGeräte.Items
                If cb.Tag = strGeräteID Then lstRegs.Add(New Registrierung With {.GeräteID = cb.Tag, .DeviceName = cb.Content})
            Next
            DisplayGPSLocations(lstRegs, False)
            StreckeAnzeigenBerechnen(strGeräteID)

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The hyperlink's Tag holds the waypoint's DatumZeit. The first waypoint with that exact
    ''' timestamp is centred at maximum zoom.
    ''' </summary>
    Private Sub Evt_hypWegpunkt_Click(sender As Object, e As RoutedEventArgs)
        Try
            If TypeOf sender Is Documents.Hyperlink Then
                Dim dtCurr As Date = CType(sender, Documents.Hyperlink).Tag
                Dim gpsLocation As GPSLocation = CType(Me.radgrdWegpunkte.ItemsSource, List(Of GPSLocation)).Find(Function(fc) fc.DatumZeit = dtCurr)
                If Not IsNothing(gpsLocation) Then
                    Dim locMapPoint As New Telerik.Windows.Controls.Map.Location
                    locMapPoint.Latitude = gpsLocation.Latitude
                    locMapPoint.Longitude = gpsLocation.Longitude
                    radmapFahrzeugOrtung.Center = locMapPoint
                    radmapFahrzeugOrtung.ZoomLevel = _MaxZoomLevel
                End If
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    Private Sub Evt_radbtnAktualiseren_Click(sender As Object, e As RoutedEventArgs) Handles radbtnAktualiseren.Click

        Try
            GetGPSPositions()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radbtnClose_Click(sender As Object, e As RoutedEventArgs) Handles radbtnClose.Click

        Try
            Me.Close()
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' The button hides itself, so demo mode can be entered only once per window. The real customer
    ''' number is saved before being swapped for _DemoKundeNr, and the device list and positions are
    ''' then reloaded under it.
    ''' </summary>
    Private Sub Evt_radbtnDemoModus_Click(sender As Object, e As RoutedEventArgs) Handles radbtnDemoModus.Click

        Try
            Me.radbtnDemoModus.Visibility = Visibility.Collapsed
            _strKundeNrRestore = AppSettings.KundeNr
            AppSettings.KundeNr = _DemoKundeNr
            _bolDemoModus = True
            Dim lstReg As List(Of Registrierung) = SynchroData.GetDataRegistrierungWebServer(New List(Of String) From {"Z", "T"})
            Me.radlstGeräte.Items.Clear()
            For Each itReg As Registrierung In lstReg
                Dim cb As New CheckBox With {.Content = itReg.DeviceName,
                    .Tag = itReg.GeräteID,
                    .IsChecked = True}
                Me.radlstGeräte.Items.Add(cb)
            Next
            GetGPSPositions()
            Exit Sub

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try


    End Sub

    ''' <summary>
    ''' Centres the map on the clicked position at maximum zoom. The selection is then cleared so
    ''' that clicking the same row again raises SelectionChanged again; the clearing event itself
    ''' adds no items and is skipped by the count check.
    ''' </summary>
    Private Sub Evt_radgrdStdProjektLohnart_SelectionChanged(sender As Object, e As SelectionChangeEventArgs) Handles radgrdGPSPositionen.SelectionChanged

        Try
            If e.AddedItems.Count > 0 Then
                Dim LocationPositon As GPSLocation = e.AddedItems(0)
                Dim locMapPoint As New Telerik.Windows.Controls.Map.Location
                locMapPoint.Latitude = LocationPositon.Latitude
                locMapPoint.Longitude = LocationPositon.Longitude
                radmapFahrzeugOrtung.Center = locMapPoint
                radmapFahrzeugOrtung.ZoomLevel = _MaxZoomLevel
                radgrdGPSPositionen.SelectedItem = Nothing
            End If

        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radsldZoomLevel_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles radsldZoomLevel.ValueChanged

        Try
            ' The map check guards against the slider raising this event before the map field is
            ' assigned. CInt rounds half to even, so 12.5 gives 12 and 13.5 gives 14.
            If Not IsNothing(Me.radmapFahrzeugOrtung) Then Me.radmapFahrzeugOrtung.ZoomLevel = CInt(Me.radsldZoomLevel.Value)

            Exit Sub
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Draws the returned route as a red line, three units wide, on routeLayer and fits the map to
    ''' the route's bounding box. The Finally block resets the cursor even when no route came back.
    ''' </summary>
    Private Sub Evt_routeProvider_RoutingCompleted(ByVal sender As Object, ByVal e As BingRestRoutingCompletedEventArgs)

        Try
            Dim route As Telerik.Windows.Controls.DataVisualization.Map.BingRest.Route = e.Route
            If route IsNot Nothing Then
                Dim pointData As Telerik.Windows.Controls.Map.PolylineData = CreateNewPolyline(Colors.Red, 3)

                ' Each coordinate pair is latitude at index 0 and longitude at index 1.
                For Each coordinate As Double() In route.RoutePath.Line.Coordinates
                    Dim location As Location = New Location(coordinate(0), coordinate(1))
                    pointData.Points.Add(location)
                Next

                routeLayer.Items.Add(pointData)
                Dim box As Double() = route.BoundingBox
                ' The Bing bounding box is ordered south, west, north, east, so the rect runs from
                ' north-west (box(2), box(1)) to south-east (box(0), box(3)).
                Dim locationRect As LocationRect = New LocationRect(New Location(box(2), box(1)), New Location(box(0), box(3)))
                radmapFahrzeugOrtung.SetView(locationRect)
                If radmapFahrzeugOrtung.ZoomLevel > _MaxZoomLevel Then radmapFahrzeugOrtung.ZoomLevel = _MaxZoomLevel
            End If

            Exit Sub
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        Finally
            Me.Cursor = Nothing
        End Try


    End Sub

    Private Sub Evt_Rückverfolgung_Click(sender As Object, e As RoutedEventArgs) Handles radbtnRückverfolgung.Click

    End Sub
End Class
