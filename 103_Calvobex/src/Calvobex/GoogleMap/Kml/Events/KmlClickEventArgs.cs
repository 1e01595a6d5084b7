using Calvobex.GoogleMap.Kml.Data;
using System;

namespace Calvobex.GoogleMap.Kml.Events
{
    /// <summary>
    /// Provides the data of the KmlLayer.Click event.
    /// </summary>
    public class KmlClickEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the identifier of the clicked layer of a Kml.
        /// </summary>
        public string LayerId { get; set; }
        /// <summary>
        /// Gets or sets the location and place ID of a clicked object, and properties of a KmlLayer, FeatureData, or FolderData.
        /// </summary>
        public KmlMouseEvent MouseEvent { get; set; }
    }
}
