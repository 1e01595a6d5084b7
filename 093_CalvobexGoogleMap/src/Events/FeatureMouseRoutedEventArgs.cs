namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
    using Calvobex.GoogleMap.GeoData;

    /// <summary>
    /// Provides event data for mouse events over the Map UserControl in relation to Features rendered on the map.
    /// </summary>
    public class FeatureMouseRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// This is the hover counterpart of FeatureMouseClickRoutedEventArgs without a button;
        /// RoutedEvent stays unset until the raiser assigns it.
        /// </summary>
        private string layerId;
        private int featureIndex;
        private Point position;
        private LatLng location;

        /// <summary>
        /// Gets or sets the layer ID (if present) of the mouse event.
        /// </summary>
        public string LayerId
        {
            get { return this.layerId; }
            set { this.layerId = value; }
        }

        /// <summary>
        /// Gets or sets the feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control. 
        /// If there are no features under the mouse point at the time of the event this property will be -1.
        /// </summary>
        public int FeatureIndex
        {
            // As with clicks, -1 means no feature, but nothing enforces that, so any int can come
            // through.
            get { return this.featureIndex; }
            set { this.featureIndex = value; }
        }

        /// <summary>
        /// Gets or sets the position of the cursor, in the coordinate space of a specified element.
        /// </summary>
        public Point Position
        {
            get { return this.position; }
            set { this.position = value; }
        }

        /// <summary>
        /// Gets or sets the global LatLng position where the event occored.
        /// </summary>
        public LatLng Location
        {
            // Location is returned by reference if LatLng is a class, so a handler that mutates it
            // affects every later handler.
            get { return this.location; }
            set { this.location = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FeatureMouseRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="layerId">The layer ID (if present) of the mouse event.</param>
        /// <param name="featureIndex">The feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control.</param>
        /// <param name="position">The position of the cursor in the control</param>
        /// <param name="location">The global latitude/longitude location, where the event occurred.</param>
        public FeatureMouseRoutedEventArgs(string layerId, int featureIndex, Point position, LatLng location)
        {
            // A null or empty layer ID is stored unchanged, which is how a hover over no layer is
            // expected to show up.
            this.LayerId = layerId;
            this.FeatureIndex = featureIndex;
            this.Position = position;
            this.Location = location;
        }
    }
}
