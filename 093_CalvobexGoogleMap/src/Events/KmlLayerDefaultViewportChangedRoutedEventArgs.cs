/*
 * Reports, by identifier string, which KML layer had its default viewport change, as WPF routed
 * event data set through the constructor.
 */
using System.Windows;


namespace Calvobex.GoogleMap.Events
{
    public class KmlLayerDefaultViewportChangedRoutedEventArgs : RoutedEventArgs
    {
        private string layerId;

        public string LayerId
        {
            get { return layerId; }
            set { layerId = value; }
        }

        public KmlLayerDefaultViewportChangedRoutedEventArgs(string layerId)
        {
            LayerId = layerId;
        }
    }
}
