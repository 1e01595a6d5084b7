using Calvobex.GoogleMap.JavaScript;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Represents an intermediate location through which the route is calculated. The
    /// first departure point and the last destination point are represented by <see cref="DirectionsPlace"/>
    /// and not by <see cref="DirectionsWaypoint"/>.
    /// </summary>
    public class DirectionsWaypoint : WebMessage
    {
        private DirectionsPlace _location;
        private bool _stopover;
        /// <summary>
        /// Gets or sets the location. See <see cref="DirectionsPlace"/>.
        /// </summary>
        public DirectionsPlace Location
        {
            get { return _location; }
            set { _location = value; }
        }
        /// <summary>
        /// Gets or sets a value indicating that this waypoint counts as a stop.
        /// </summary>
        public bool Stopover
        {
            get { return _stopover; }
            set { _stopover = value; }
        }
        /// <summary>
        /// Initializes a new instance of DirectionsWaypoint class.
        /// </summary>
        /// <param name="location">Initializes <see cref="Location"/>.</param>
        /// <param name="stopover">Initializes <see cref="Stopover"/>.</param>
        public DirectionsWaypoint(DirectionsPlace location, bool stopover)
        {
            Location = location;
            Stopover = stopover;
        }

        /// <summary>
        /// Writes the location and then the stopover flag, with this level's delimiter between
        /// them. The location is encoded with level + 2 so that its delimiters stay separate.
        /// </summary>
        internal override string ToJson(uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            // A null Location is written as the literal text "null" so that the stopover flag
            // stays in the second position.
            string location = Location != null ? Location.ToJson(level + 2) : "null";
            return string.Format("{0}{1}{2}", location, separator, Stopover ? "true" : "false");
        }
    }
}
