/*
 * Bundles a KML layer's identifier with its new status as WPF routed event data. The constructor
 * requires both values but checks neither, so a null identifier passes straight through.
 */
using System.Windows;
using Calvobex.GoogleMap.Kml;


namespace Calvobex.GoogleMap.Events
{
    public class KmlLayerStatusChangedRoutedEventArgs : RoutedEventArgs
    {
        private string layerId;
        private EKmlLayerStatus status;

        public string LayerId
        {
            get { return layerId; }
            set { layerId = value; }
        }

        public EKmlLayerStatus Status
        {
            get { return status; }
            set { status = value; }
        }

        public KmlLayerStatusChangedRoutedEventArgs(string layerId, EKmlLayerStatus status)
        {
            LayerId = layerId;
            Status = status;
        }
    }
}
