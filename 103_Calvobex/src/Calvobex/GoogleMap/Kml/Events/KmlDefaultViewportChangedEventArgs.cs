using System;

namespace Calvobex.GoogleMap.Kml.Events
{
    /// <summary>
    /// Provides the data of the KmlLayer.DefaultViewportChanged event.
    /// </summary>
    public class KmlDefaultViewportChangedEventArgs : EventArgs
    {
        /// <summary>
        /// Gets or sets the identifier of the changed layer of a Kml.
        /// </summary>
        public string LayerId { get; set; }
    }
}
