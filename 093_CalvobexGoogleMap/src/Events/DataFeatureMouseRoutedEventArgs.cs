namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
    using Calvobex.GoogleMap.GeoData;

    /// <summary>
    /// Provides event data for mouse events over the Map UserControl in relation to DataFeatures rendered on the map.
    /// </summary>
    public class DataFeatureMouseRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Gets Gets or sets the feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control. 
        /// If there are no features under the mouse point at the time of the event this property will be -1.
        /// </summary>
        public int FeatureIndex { get; set; }

        /// <summary>
        /// Gets or sets the position of the cursor, in the coordinate space of a specified element.
        /// </summary>
        public Point Position { get; set; }
        
        /// <summary>
        /// Gets or sets the global LatLng position where the event occored.
        /// </summary>
        public LatLng Location { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="DataFeatureMouseRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="featureIndex">The feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control.</param>
        /// <param name="position">The position of the cursor in the control</param>
        /// <param name="location">The global latitude/longitude location, where the event occurred.</param>
        public DataFeatureMouseRoutedEventArgs(int featureIndex, Point position, LatLng location)
        {
            // As with the click variant, RoutedEvent is left unset here and must be set by the
            // raiser before RaiseEvent.
            this.FeatureIndex = featureIndex;
            this.Position = position;
            // A null LatLng passes through unchanged, so handlers that read Location must allow
            // for it.
            this.Location = location;
        }
    }
}
