' Shows a map with an information layer of pins bound to itemCollection, plus an address search
' that moves the view to the place it finds. The constructor builds the provider and wires its
' search events before it binds the layer. SearchHandler then sends Search as an asynchronous
' request, and the completion handler or the error handler either moves the view or reports the
' failure. ZoomLevel is applied after each successful search, while the slider and the two radio
' buttons change zoom and map mode directly. Exceptions in the handlers are shown through CdMsgBox
' and not rethrown.
Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.Windows
Imports Common.VB.Dialogs
Imports Telerik.Windows.Controls
Imports Telerik.Windows.Controls.Map

Partial Public Class GeoMap
    ''' <summary>
    ''' The information layer is bound to this collection and reads each item's Location property,
    ''' so items added or removed here appear or vanish on the map at once.
    ''' </summary>
    Public itemCollection As ObservableCollection(Of GeoMapItem) = New ObservableCollection(Of GeoMapItem)()
    Private _provider As BingRestMapProvider

    Public Property Search As String
    ''' <summary>
    ''' Applied after a found location has been framed, so it replaces the zoom that SetView chose.
    ''' </summary>
    Public Property ZoomLevel As Integer

    Private Sub Evt_Provider_SearchLocationCompleted(sender As Object, e As BingRestSearchLocationCompletedEventArgs)
        Try
            ' An empty result list makes the index throw, and a non-Resource entry leaves
            ' locationEntity Nothing; both cases end in the catch below.
            Dim locationEntity = TryCast(e.Locations(0), Telerik.Windows.Controls.DataVisualization.Map.BingRest.Resource)
            Dim boundingBox = locationEntity.BoundingBox
            ' Bing REST bounding boxes are ordered south, west, north, east, so indexes 2,1 give
            ' the north-west corner and 0,3 the south-east corner.
            Dim locationRect = New LocationRect(New Location(boundingBox(2), boundingBox(1)), New Location(boundingBox(0), boundingBox(3)))
            radmap.SetView(locationRect)
            radmap.ZoomLevel = _ZoomLevel
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_Provider_SearchLocationError(sender As Object, e As BingRestSearchLocationErrorEventArgs)
        Try
            MessageBox.Show("Adresse: " & _Search & " nicht gefunden.", "Suche Adresse...", MessageBoxButton.OK, MessageBoxImage.Information)
            ' Error details are appended only when both the event args and their Error are
            ' present.
            Common.VB.Classes.Logging.Logger.WriteEntry("GeoMap.Evt_Provider_SearchLocationError: Adresse: " & _Search & " nicht gefunden." &
                                                        If(IsNothing(e) OrElse IsNothing(e.Error), "", vbCrLf & Common.VB.Classes.ErrorHelper.GetErrMsg(e.Error, False)))
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radradAnsicht_Click(sender As Object, e As RoutedEventArgs)
        Try
            ' Select Case True runs the first branch whose condition holds, so the mode follows
            ' whichever radio button raised the click; any other sender leaves the mode unchanged.
            Select Case True
                Case sender Is Me.radradAnsichtSatellit : _provider.Mode = MapMode.Aerial
                Case sender Is Me.radradAnsichtStrasse : _provider.Mode = MapMode.Road
            End Select
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Private Sub Evt_radsldZoomLevel_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double)) Handles radsldZoomLevel.ValueChanged
        Try
            ' The guard covers ValueChanged firing while radmap is still unassigned, such as
            ' during InitializeComponent.
            If Not IsNothing(radmap) Then radmap.ZoomLevel = Me.radsldZoomLevel.Value
        Catch ex As Exception
            CdMsgBox.ShowErr(ex)
        End Try
    End Sub

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Must follow InitializeComponent because it assigns the provider to radmap.
        SetProvider()
        Me.informationLayer.DataMappings.Add(New DataMapping("Location", DataMember.Location))
        Dim binding = New System.Windows.Data.Binding()
        binding.Source = Me.itemCollection
        Me.informationLayer.SetBinding(System.Windows.Controls.ItemsControl.ItemsSourceProperty, binding)
    End Sub

    Public Sub SearchHandler()
        ' A null or empty Search sends nothing; results arrive only through the handlers wired in
        ' SetProvider.
        If Not String.IsNullOrEmpty(Me.Search) Then
            Dim searchLocationRequest = New BingRestSearchLocationRequest()
            searchLocationRequest.Culture = New CultureInfo("de-DE")
            searchLocationRequest.Query = _Search
            _provider.SearchLocationAsync(searchLocationRequest)
        End If
    End Sub

    Private Sub SetProvider()
        _provider = New BingRestMapProvider(MapMode.Aerial, True, "YOUR_BING_MAPS_KEY") With {
            .IsTileCachingEnabled = True
        }

        ' These handlers are attached in the constructor, so they are in place before any
        ' SearchHandler call can produce a result.
        AddHandler _provider.SearchLocationCompleted, AddressOf Evt_Provider_SearchLocationCompleted
        AddHandler _provider.SearchLocationError, AddressOf Evt_Provider_SearchLocationError

        radmap.Provider = _provider
    End Sub
End Class
