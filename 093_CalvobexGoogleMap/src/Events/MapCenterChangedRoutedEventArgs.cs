/*
 * Carries the map's new center as a LatLng for a center-change routed event. The constructor
 * stores it unchecked.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapCenterChangedRoutedEventArgs : RoutedEventArgs
    {
        private LatLng mapCenter;

        public LatLng MapCenter
        {
            get { return mapCenter; }
            set { mapCenter = value; }
        }

        public MapCenterChangedRoutedEventArgs(LatLng mapCenter)
        {
            MapCenter = mapCenter;
        }
    }
}
