/*
 * Gives an idle-map routed event a picture of the map: its center, integer zoom level and bounds.
 * The constructor sets all three together, and each can later be replaced on its own through its
 * setter.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapIdleRoutedEventArgs : RoutedEventArgs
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

        public MapIdleRoutedEventArgs(LatLng mapCenter, int mapZoom, LatLngBounds mapBounds)
        {
            MapCenter = mapCenter;
            MapZoom = mapZoom;
            MapBounds = mapBounds;
        }
    }
}
