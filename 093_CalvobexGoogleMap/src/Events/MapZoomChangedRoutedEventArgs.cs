/*
 * Carries the map's new integer zoom level for a routed event. The value is stored as given, with
 * no range check.
 */
using System.Windows;


namespace Calvobex.GoogleMap.Events
{
    public class MapZoomChangedRoutedEventArgs : RoutedEventArgs
    {
        private int mapZoom;

        public int MapZoom
        {
            get { return mapZoom; }
            set { mapZoom = value; }
        }

        public MapZoomChangedRoutedEventArgs(int mapZoom)
        {
            MapZoom = mapZoom;
        }
    }
}
