/*
 * Holds the map's center, integer zoom and bounds for an initialization routed event. It has the
 * same shape as MapIdleRoutedEventArgs but is a separate type, so handlers can tell the two events
 * apart by argument type.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapInitializedRoutedEventArgs : RoutedEventArgs
    {
        private LatLng mapCenter;
        private int mapZoom;
        private LatLngBounds mapBounds;

        public LatLng MapCenter
        {
            get { return mapCenter; }
            set { mapCenter = value; }
        }

        public int MapZoom
        {
            get { return mapZoom; }
            set { mapZoom = value; }
        }

        public LatLngBounds MapBounds
        {
            get { return mapBounds; }
            set { mapBounds = value; }
        }

        public MapInitializedRoutedEventArgs(LatLng mapCenter, int mapZoom, LatLngBounds mapBounds)
        {
            MapCenter = mapCenter;
            MapZoom = mapZoom;
            MapBounds = mapBounds;
        }
    }
}
