/*
 * Pairs a WPF Point with a LatLng in a plain internal class. Unlike MapMouseRoutedEventArgs, it
 * does not derive from RoutedEventArgs, so it cannot be raised as a routed event.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap
{
    internal class MouseEventArgsEx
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

        public MouseEventArgsEx(Point position, LatLng location)
        {
            Position = position;
            Location = location;
        }
    }
}
