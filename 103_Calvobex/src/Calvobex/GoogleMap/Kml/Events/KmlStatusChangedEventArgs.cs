using Calvobex.GoogleMap.Kml.Data;
using System;

namespace Calvobex.GoogleMap.Kml.Events
{
    /// <summary>
    /// Provides the data of the KmlLayer.StatusChanged event.
    /// </summary>
    public class KmlStatusChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the identifier of the changed layer of a Kml.
        /// </summary>
        public string LayerId { get; set; }
        /// <summary>
        /// Gets or sets the status of a KmlLayer.
        /// </summary>
        public KmlLayerStatusOption Status { get; set; }
    }
}
