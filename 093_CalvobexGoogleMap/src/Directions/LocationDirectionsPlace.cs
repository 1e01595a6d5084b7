using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Specifies distance through its location property.
    /// </summary>
    public class LocationDirectionsPlace : DirectionsPlace
    {
        private LatLng _location;
        /// <summary>
        /// Gets or sets the location.
        /// </summary>
        public LatLng Location
        {
            get { return _location; }
            set { _location = value; }
        }

        /// <summary>
        /// Initializes new instance of LocationDirectionsPlace class.
        /// </summary>
        /// <param name="location">Initializes <see cref="Location"/> property.</param>
        public LocationDirectionsPlace(LatLng location)
            : base(EDirectionsPlaceType.Location)
        {
            Location = location;
        }

        /// <summary>
        /// Only the LatLng is written. The place type is carried by the base class and is not part
        /// of this text.
        /// </summary>
        internal override string ToJson(uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            // The place is sent as a single coordinate pair using this level's delimiter.
            return string.Format("{0}", DataClientUtilities.EncodeLatLng(Location, separator));
        }
    }
}
