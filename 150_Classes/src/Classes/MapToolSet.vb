' Shared helpers for a Telerik RadMap: they clear an InformationLayer, add pins, lines and
' polygons to it, set the map's center, zoom and provider, and turn address text into coordinates
' through a geocoder and a shared cache. Callers pass in the map and the layer on each call, and
' the view helpers fit or center the map on whatever the layer holds. Most methods catch their own
' exceptions and show them in a dialog, so callers get no exception back. DisplayNextPinPoint and
' the geocoding cache keep state between calls.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Collections.Concurrent
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Map
Imports Common.VB.Dialogs
Imports Address = Geocoding.Address

Namespace Classes
  Public Class MapToolSet
#Region "Public Declarations"
    Public Const ThunderforestApiKey As String = "YOUR_THUNDERFOREST_API_KEY"
    Public Const MaxZoomLevel As Integer = 19
#End Region

#Region "Private Declarations"
    ''' <summary>
    ''' Keyed by the exact query text, so "Berlin" and "berlin " are separate entries; it lives for
    ''' the whole process and is never trimmed.
    ''' </summary>
    Private Shared _LocationsCache As New ConcurrentDictionary(Of String, Location)
    Private Shared _DefLoc As Location
    Private Shared _InformationLayer As InformationLayer

#End Region

#Region "Public Event INITMap"
    Public Shared Event InitProgress As EventHandler
#End Region

#Region "Public Event InfoLabel"
    Public Shared Event SendMessageInfo As EventHandler
#End Region

#Region "Public Event SendProgress"
    Public Shared Event SendProgress As EventHandler
#End Region

#Region "Public Event SendSchlagSelectorUnSelect"

    Public Shared Event SendSchlagSelectorUnSelect As EventHandler
#End Region

#Region "Public Event  SetInfoPanel"
    Public Shared Event SetInfoPanel As EventHandler
#End Region

    ''' <summary>
    ''' Runs once before any shared member is used, so SetDefaultLocation always has a location
    ''' (latitude 50, longitude 8).
    ''' </summary>
    Shared Sub New()
      _DefLoc = New Location
      _DefLoc.Latitude = 50
      _DefLoc.Longitude = 8
    End Sub

    ''' <summary>
    ''' Demoliste Pinpoint-Objekte
    ''' </summary>
    Public Shared Property PinPointDemoList As List(Of MapPinPointSpecial)

    ''' <summary>
    ''' Instance setter that writes a shared field, so every instance overwrites the same layer
    ''' reference.
    ''' </summary>
    Public WriteOnly Property InformationLayer As InformationLayer
      Set(value As InformationLayer)
        _InformationLayer = value
      End Set
    End Property

    Public Shared Property PolyonSelectIsActive As Boolean

    Public Shared Sub ChangeArcGisMode(ByVal pProvider As ArcGisMapProvider, ByVal pMode As ArcGisMapMode)
      Try
        pProvider.Mode = pMode
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#Region "Map Editing"
    ''' <summary>
    ''' Removes every pin, line and polygon at once, because all of them are added to the same Items
    ''' collection.
    ''' </summary>
    Public Shared Sub ClearLayer(ByVal pInformationLayer As InformationLayer)
      Try
        pInformationLayer.Items.Clear()
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Public Shared Sub DisplayEmptyMap(ByVal pMap As RadMap, ByVal pInformationLayer As InformationLayer)
      Try
        ClearLayer(pInformationLayer)
        Dim defLoc As New Location With {.Latitude = 49.052365179, .Longitude = 7.9563921689}
        pMap.Center = defLoc
        pMap.ZoomLevel = 13
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    ''' <summary>
    ''' sequentielles Anzeigen des Pinpoints aus einer Liste 
    ''' für Demo-Show
    ''' </summary>
    Public Shared Sub DisplayNextPinPoint(ByVal pMap As RadMap, ByVal pInformationLayer As InformationLayer)
      ' A Static local, so the position survives between calls and is shared by all callers; -1
      ' marks that no pin has been shown yet.
      Static intIndex As Integer = -1
      ' Taken before SetBestView changes the zoom, so the final centering brings back the zoom the
      ' user had.
      Dim intZoomLevel As Integer = pMap.ZoomLevel
      Try
        If intIndex < 0 Then
          intIndex = 0
        Else
          intIndex += 1
          ' With 3 demo pins the calls show index 0, 1, 2; the fourth call reaches 3, clears the
          ' layer and starts again at 0. Earlier pins stay on the layer until then.
          If intIndex > PinPointDemoList.Count - 1 Then
            ClearLayer(pInformationLayer)
            intIndex = 0
          End If
        End If

        ' An empty or unset demo list makes this throw, and the catch shows the error.
        Dim pinP As MapPinPointSpecial = PinPointDemoList(intIndex)
        Dim lst As New List(Of MapPinPointSpecial)
        lst.Add(pinP)
        DrawPinPoints(pMap, pInformationLayer, lst)
        ' The best view is computed first, but SetCenterView then recenters on the new pin at the
        ' saved zoom, so only the center of the fit remains.
        SetBestView(pMap, pInformationLayer)
        Dim loc As New Location(pinP.Location.Latitude, pinP.Location.Longitude)
        SetCenterView(pMap, loc, intZoomLevel)
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Public Shared Sub DrawLines(ByVal pMap As RadMap, ByVal pInformationLayer As InformationLayer, ByVal pLines As List(Of MapLineSpecial))
      Try
        For Each line As MapLineSpecial In pLines
          Dim mapLine As New MapLine With {.Point1 = line.LocationStart, .Point2 = line.LocationEnd}
          mapLine.Stroke = line.Color
          mapLine.StrokeThickness = line.Thickness
          mapLine.ToolTip = line.ToolTip
          pInformationLayer.Items.Add(mapLine)
        Next
        pInformationLayer.UpdateLayout()
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Public Shared Sub DrawPinPoints(ByVal pMap As RadMap, ByVal pInformationLayer As InformationLayer,
                                    ByVal pPinPoints As List(Of MapPinPointSpecial),
                                    Optional ByVal pbolMouseLeftButtonEvent As Boolean = False,
                                    Optional ByVal pintSlowDown As Integer = 0,
                                    Optional ByVal pbolPropertyTagIsMeldung As Boolean = True)
      Dim cnt As Integer
      Dim lastLocation As Location
      Dim locNIL As Location? = Nothing
      Try
        cnt = 0
        ' The map stays hidden while the pins are added and is shown again only after the loop.
        pMap.Visibility = Visibility.Hidden
        For Each thePin As MapPinPointSpecial In pPinPoints
          cnt += 1
          Dim oPin As New MapPinPoint With {.ImageSource = thePin.Image,
                                        .ToolTip = thePin.ToolTip,
                                        .Text = thePin.Text,
                                        .Background = thePin.Background,
                                        .Foreground = thePin.Foreground,
                                        .BorderBrush = thePin.BorderBrush}
          oPin.Visibility = thePin.Visibility


          ' Each pin keeps its source object in Tag, so code that handles pin events can find the
          ' record it came from.
          oPin.Tag = thePin.Source

          lastLocation = New Location
          lastLocation.Latitude = thePin.Location.Latitude
          lastLocation.Longitude = thePin.Location.Longitude
          ' Only visible pins can become the final center. If none are visible, the center is
          ' still the last pin's location from the loop. With an empty list the center does not
          ' change.
          If thePin.Visibility = Visibility.Visible Then
            locNIL = lastLocation
          End If
          pMap.Center = lastLocation
          oPin.SetValue(MapLayer.LocationProperty, lastLocation)

          pInformationLayer.Items.Add(oPin)
          ' Blocks the calling thread for this many milliseconds after each pin, so 20 pins with
          ' 100 take at least two seconds.
          If pintSlowDown > 0 Then Thread.Sleep(pintSlowDown)
        Next
        If locNIL.HasValue Then pMap.Center = locNIL.Value
        pInformationLayer.UpdateLayout()
        pMap.Visibility = Visibility.Visible
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

    Public Shared Sub DrawPolygons(ByVal pInformationLayer As InformationLayer, ByVal pPolygones As List(Of MapPolygonSpecial))
      Try
        For Each Polygone As MapPolygonSpecial In pPolygones
          Dim e As New MapPolygon
          e.Points = Polygone.Points
          e.Stroke = Polygone.StrokeColor
          e.Fill = Polygone.FillColor
          e.ToolTip = Polygone.ToolTip
          e.Opacity = 0.65
          e.StrokeThickness = Polygone.Thickness
          ' The polygon's ID goes in Tag so that a polygon clicked on the layer can be matched to
          ' its source record.
          e.Tag = Polygone.ID
          pInformationLayer.Items.Add(e)
        Next
        pInformationLayer.UpdateLayout()
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#End Region

#Region "View-Functions"

    Public Shared Sub SetBestView(ByVal pMap As RadMap, pInformationLayer As InformationLayer)
      Try
        ' GetBestView returns a LocationRect that encloses every item on the layer.
        Dim locrecMap = pInformationLayer.GetBestView(pInformationLayer.Items.Cast(Of Object))
        ' The rectangle works out its ZoomLevel against the map it is attached to, so the map is
        ' set before ZoomLevel is read.
        locrecMap.MapControl = pMap
        pMap.Center = locrecMap.Center
        pMap.ZoomLevel = locrecMap.ZoomLevel
      Catch ex As Exception
        CdMsgBox.ShowMsg(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
      End Try
    End Sub

    Public Shared Sub SetCenterView(ByVal pMap As RadMap, ByVal pLocation As Location, Optional ByVal pintZoomLevel As Integer = 0)
      Try
        pMap.Center = pLocation
        ' A zoom of 0 or less keeps the current zoom, so callers can recenter without zooming.
        If pintZoomLevel > 0 Then
          pMap.ZoomLevel = pintZoomLevel
        End If
        pMap.UpdateLayout()
      Catch ex As Exception
        CdMsgBox.ShowMsg(ex.Message, "Fehler...", MessageBoxButton.OK, MessageBoxImage.Asterisk, MessageBoxResult.None)
      End Try
    End Sub

    Public Shared Sub SetDefaultLocation(ByVal pMap As RadMap)
      Try
        pMap.Center = _DefLoc
        pMap.ZoomLevel = 15
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#End Region

#Region "Providers"
    Public Shared Sub SetProviderArcGis(ByVal pMap As RadMap, ByVal pMapMode As ArcGisMapMode)
      Try
        Dim provider As New ArcGisMapProvider
        provider.Mode = pMapMode
        pMap.Provider = provider
      Catch ex As Exception
        CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
      End Try
    End Sub

#End Region
#Region "Geocoding"

    Public Shared Async Function GetLocationAsync(searchQuery As String) As Task(Of Location)
      Dim loc As Location
      If _LocationsCache.TryGetValue(searchQuery, loc) Then
        Return loc
      End If

      loc = Await SearchLocationAsync(searchQuery)

      ' Only a real hit is cached. The (0, 0) that means "not found" is not stored, so a failed or
      ' blank query is geocoded again on the next call. Two calls for the same text at the same
      ' time may both geocode, and TryAdd keeps the first result.
      If loc.Latitude <> 0 Or loc.Longitude <> 0 Then
        _LocationsCache.TryAdd(searchQuery, loc)
      End If

      Return loc
    End Function

    Private Shared Async Function SearchLocationAsync(searchQuery As String) As Task(Of Location)
      If (String.IsNullOrWhiteSpace(searchQuery)) Then
        Return New Location With {.Latitude = 0, .Longitude = 0}
      End If

      ' A new geocoder is built on every uncached lookup and configured from the application's
      ' stored company address data.
      Dim gcf As New Common.VB.Classes.Geocoding.GeocoderFactory
      Dim geocoder = gcf.CreateGeocoder(AppData.FirmenAdresse.NKZ, "")
      Dim addresses As IEnumerable(Of Address)
      Dim address As Address
      addresses = Await geocoder.GeocodeAsync(searchQuery)
      ' Only the first match is used. Any further candidates for an ambiguous address are ignored.
      address = addresses.FirstOrDefault()

      If IsNothing(address) Then
        ' (0, 0) stands for "no result" here, and callers test for it instead of for Nothing.
        Return New Location With {.Latitude = 0, .Longitude = 0}
      Else
        Return New Location With {.Latitude = address.Coordinates.Latitude,
                                  .Longitude = address.Coordinates.Longitude}
      End If

    End Function

    Public Shared Async Function SearchAddressAsync(ByVal pMap As RadMap,
                                                    ByVal pInformationLayer As InformationLayer,
                                                    ByVal pstrAdresse As String) As Task(Of Boolean)
        Try
            Dim location As Location = Await GetLocationAsync(pstrAdresse)
            If IsNothing(location) Then
                Return False
            End If

            ' A result at exactly latitude 0 and longitude 0 would also count as not found.
            If location.Latitude <> 0 Or location.Longitude <> 0 Then
                Dim oPin As New MapPinPoint
                oPin.SetValue(MapLayer.LocationProperty, location)
                oPin.ToolTip = pstrAdresse
                oPin.ImageSource = New BitmapImage(New Uri("/Graphics/location_24.png", UriKind.Relative))
                oPin.Background = New SolidColorBrush(Colors.White)
                oPin.BorderBrush = New SolidColorBrush(Colors.Red)
                oPin.BorderThickness = New Thickness(1)
                ' The pin is added next to whatever is already on the layer. Nothing is cleared
                ' first.
                pInformationLayer.Items.Add(oPin)

                SetBestView(pMap, pInformationLayer)
                ' Recenters on the found address at zoom 18, replacing the zoom chosen by
                ' SetBestView.
                SetCenterView(pMap, location, 18)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            ' Errors from the geocoder reach this catch through Await, are shown, and are reported
            ' as False, the same result as an address that was not found.
            CdMsgBox.ShowErr(ex, "", MessageBoxButton.OK)
            Return False
        End Try

    End Function

#End Region

  End Class
End Namespace
