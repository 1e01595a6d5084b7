namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
    using Calvobex.GoogleMap.GeoData;

    /// <summary>
    /// Provides event data for mouse events over the Map UserControl in relation to Features rendered on the map.
    /// </summary>
    public class FeatureMouseClickRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// RoutedEvent is not set by this constructor; the raiser has to assign it before
        /// RaiseEvent or WPF throws.
        /// </summary>
        private string layerId;
        private int featureIndex;
        private Point position;
        private LatLng location;
        private EMouseButtonType button;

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
            // -1 means no feature under the cursor; because the setter accepts any value, code
            // that uses this as a list index should test it first.
            get { return this.featureIndex; }
            set { this.featureIndex = value; }
        }

        /// <summary>
        /// Gets or sets the position of the cursor, in the coordinate space of a specified element.
        /// </summary>
        public Point Position
        {
            // Point is a value type, so this returns a copy and changing it does not alter the
            // stored position.
            get { return this.position; }
            set { this.position = value; }
        }

        /// <summary>
        /// Gets or sets the global LatLng position where the event occored.
        /// </summary>
        public LatLng Location
        {
            get { return this.location; }
            set { this.location = value; }
        }

        /// <summary>
        /// Gets or sets the mouse button for this event.
        /// </summary>
        public EMouseButtonType Button
        {
            get { return this.button; }
            set { this.button = value; }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FeatureMouseClickRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="layerId">The layer ID (if present) of the mouse event.</param>
        /// <param name="featureIndex">The feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control.</param>
        /// <param name="position">The position of the cursor in the control</param>
        /// <param name="location">The global latitude/longitude location, where the event occurred.</param>
        /// <param name="button">The mouse button, which was clicked.</param>
        public FeatureMouseClickRoutedEventArgs(string layerId, int featureIndex, Point position, LatLng location, EMouseButtonType button)
        {
            // Setting LayerId first has no effect on the others; the properties are independent
            // and can be set in any order.
            this.LayerId = layerId;
            this.FeatureIndex = featureIndex;
            this.Position = position;
            this.Location = location;
            // Button is what separates click data from FeatureMouseRoutedEventArgs; everything
            // else matches that class field for field.
            this.Button = button;
        }
    }
}
