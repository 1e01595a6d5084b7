/*
 * Holds the data for a click on a KML layer as a WPF routed event: the layer's identifier string
 * and the mouse event details. Neither value is validated.
 */
using System.Windows;
using Calvobex.GoogleMap.Kml;


namespace Calvobex.GoogleMap.Events
{
    public class KmlLayerClickRoutedEventArgs : RoutedEventArgs
    {
        private string layerId;
        private KmlMouseEvent mouseEvent;

        public string LayerId
        {
            get { return layerId; }
            set { layerId = value; }
        }

        public KmlMouseEvent MouseEvent
        {
            get { return mouseEvent; }
            set { mouseEvent = value; }
        }

        /// <summary>
        /// MouseEvent is null when the caller leaves it out.
        /// </summary>
        public KmlLayerClickRoutedEventArgs(string layerId, KmlMouseEvent mouseEvent = null)
        {
            LayerId = layerId;
            MouseEvent = mouseEvent;
        }
    }
}
