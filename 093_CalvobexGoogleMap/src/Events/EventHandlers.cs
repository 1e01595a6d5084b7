// The handler types of the map's routed events (map.cs), each with the event data its event carries (no file
// declared them; written from map.cs and Events/*).
using Calvobex.GoogleMap.Events;

namespace Calvobex.GoogleMap
{
    /// <summary>
    /// Each delegate takes (object sender, args), the shape WPF expects of routed-event handlers.
    /// Through parameter contravariance, a method whose args parameter is a base type of the
    /// declared args type can also be attached.
    /// </summary>
    public delegate void MapInitializedEventHandler(object sender, MapInitializedRoutedEventArgs e);
    public delegate void MapIdleEventHandler(object sender, MapIdleRoutedEventArgs e);
    public delegate void MapTypeIdChangedEventHandler(object sender, MapTypeIdChangedRoutedEventArgs e);
    public delegate void MapCenterChangedEventHandler(object sender, MapCenterChangedRoutedEventArgs e);
    public delegate void MapZoomChangedEventHandler(object sender, MapZoomChangedRoutedEventArgs e);
    public delegate void MapBoundsChangedEventHandler(object sender, MapBoundsChangedRoutedEventArgs e);
    /// <summary>
    /// Plain mouse events and click events use different argument types, so a click handler cannot
    /// be attached where this handler type is required.
    /// </summary>
    public delegate void MapMouseEventHandler(object sender, MapMouseRoutedEventArgs e);
    public delegate void MapMouseClickEventHandler(object sender, MapMouseClickRoutedEventArgs e);
    public delegate void FeatureMouseEventHandler(object sender, FeatureMouseRoutedEventArgs e);
    public delegate void FeatureMouseClickEventHandler(object sender, FeatureMouseClickRoutedEventArgs e);
    public delegate void GeocodingCompletedEventHandler(object sender, GeocodingCompletedRoutedEventArgs e);
    /// <summary>
    /// The delegate is named DirectionsCompleted, while its argument type is named
    /// DirectionsServiceCompleted…RoutedEventArgs.
    /// </summary>
    public delegate void DirectionsCompletedEventHandler(object sender, DirectionsServiceCompletedRoutedEventArgs e);
    public delegate void ElevationServiceCompletedEventHandler(object sender, ElevationServiceCompletedRoutedEventArgs e);
    public delegate void PlacesCompletedEventHandler(object sender, PlacesServiceCompletedRoutedEventArgs e);
    public delegate void GetPlaceDetailsCompletedEventHandler(object sender, GetPlaceDetailsCompletedRoutedEventArgs e);
    /// <summary>
    /// The three KML layer handlers each take their own argument type, so none of them can stand in
    /// for another.
    /// </summary>
    public delegate void KmlLayerStatusChangedEventHandler(object sender, KmlLayerStatusChangedRoutedEventArgs e);
    public delegate void KmlLayerDefaultViewportChangedEventHandler(object sender, KmlLayerDefaultViewportChangedRoutedEventArgs e);
    public delegate void KmlLayerClickEventHandler(object sender, KmlLayerClickRoutedEventArgs e);
    /// <summary>
    /// Add and remove share DataFeatureRoutedEventArgs, so one method can be attached to both
    /// events.
    /// </summary>
    public delegate void MapDataFeatureAddEventHandler(object sender, DataFeatureRoutedEventArgs e);
    public delegate void MapDataFeatureRemoveEventHandler(object sender, DataFeatureRoutedEventArgs e);
    /// <summary>
    /// As with the map and feature events above, click and general mouse events on data features
    /// take separate argument types.
    /// </summary>
    public delegate void MapDataFeatureMouseClickEventHandler(object sender, DataFeatureMouseClickRoutedEventArgs e);
    public delegate void MapDataFeatureMouseEventHandler(object sender, DataFeatureMouseRoutedEventArgs e);
}
