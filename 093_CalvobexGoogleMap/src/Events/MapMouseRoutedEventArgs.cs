/*
 * Records a mouse event on the map in two forms: a WPF Point position and a LatLng location.
 * MapMouseClickRoutedEventArgs derives from it and adds the button.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapMouseRoutedEventArgs : RoutedEventArgs
    {
        private Point position;
        private LatLng location;

        public Point Position
        {
            get { return position; }
            set { position = value; }
        }

        public LatLng Location
        {
            get { return location; }
            set { location = value; }
        }

        public MapMouseRoutedEventArgs(Point position, LatLng location)
        {
            Position = position;
            Location = location;
        }
    }
}
