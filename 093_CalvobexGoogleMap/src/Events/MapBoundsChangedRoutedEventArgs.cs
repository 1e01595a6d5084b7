/*
 * Carries the map's new LatLngBounds for a bounds-change routed event. The value is stored exactly
 * as given, with no null check.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapBoundsChangedRoutedEventArgs : RoutedEventArgs
    {
        private LatLngBounds mapBounds;

        public LatLngBounds MapBounds
        {
            get { return mapBounds; }
            set { mapBounds = value; }
        }

        public MapBoundsChangedRoutedEventArgs(LatLngBounds mapBounds)
        {
            MapBounds = mapBounds;
        }
    }
}
