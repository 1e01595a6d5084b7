namespace Calvobex.GoogleMap.Events
{
	using System.Windows;
	using System.Security.Permissions;
    using Calvobex.GoogleMap.GeoData;

    /// <summary>
    /// Provides event data for mouse events over the Map UserControl in relation to DataFeatures rendered on the map.
    /// </summary>
    public class DataFeatureMouseClickRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Constructed through the parameterless RoutedEventArgs base, so RoutedEvent and Source
        /// start unset; whoever raises this must set RoutedEvent first, because WPF rejects raising
        /// args without one.
        /// </summary>
        private int featureIndex;
        private Point position;
        private LatLng location;
        private EMouseButtonType button;

        /// <summary>
        /// Gets Gets or sets the feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control. 
        /// If there are no features under the mouse point at the time of the event this property will be -1.
        /// </summary>
        public int FeatureIndex
        {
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
        /// Initializes a new instance of the <see cref="DataFeatureMouseClickRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="featureIndex">The feature index (if present) of the mouse event, if overlapping features, this will be in the lowest rendering index in terms of the element order in the map control.</param>
        /// <param name="position">The position of the cursor in the control</param>
        /// <param name="location">The global latitude/longitude location, where the event occurred.</param>
        /// <param name="button">The mouse button, which was clicked.</param>
        public DataFeatureMouseClickRoutedEventArgs(int featureIndex, Point position, LatLng location, EMouseButtonType button)
        {
            // Assigned through the public setters, so any logic later added to a setter also runs
            // at construction.
            this.FeatureIndex = featureIndex;
            this.Position = position;
            // Location is stored as given; null is not rejected.
            this.Location = location;
            // Button is the only thing separating this from DataFeatureMouseRoutedEventArgs, so
            // hover handlers never see a button.
            this.Button = button;
        }
    }
}
