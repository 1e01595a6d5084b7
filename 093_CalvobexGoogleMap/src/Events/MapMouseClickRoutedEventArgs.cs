/*
 * Extends the map mouse event data with the mouse button of the click. Position and location are
 * passed to the base constructor, so only Button is stored here.
 */
using System.Windows;
using Calvobex.GoogleMap.GeoData;


namespace Calvobex.GoogleMap.Events
{
    public class MapMouseClickRoutedEventArgs : MapMouseRoutedEventArgs
    {
        private EMouseButtonType button;

        public EMouseButtonType Button
        {
            get { return button; }
            set { button = value; }
        }

        public MapMouseClickRoutedEventArgs(EMouseButtonType button, Point position, LatLng location) : base(position, location)
        {
            Button = button;
        }
    }
}
