
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Specifies distance through its google id, that may be queried by
    /// <see cref="RestPlacesDataClient.QueryPlacesAsync"/> method.
    /// </summary>
    public class PlaceIdDirectionsPlace : DirectionsPlace
    {
        string _placeid;
        /// <summary>
        /// Gets or sets the place id.
        /// </summary>
        public string PlaceId
        {
            get { return _placeid; }
            set { _placeid = value; }
        }

        /// <summary>
        /// Initializes new instance of PlaceIdDirectionsPlace class.
        /// </summary>
        /// <param name="placeId">Initializes <see cref="PlaceId"/> property.</param>
        public PlaceIdDirectionsPlace(string placeId)
            : base(EDirectionsPlaceType.PlaceId)
        {
            PlaceId = placeId;
        }

        /// <summary>
        /// Only the id string is written. It is passed on without being checked here.
        /// </summary>
        internal override string ToJson(uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            // The id is passed to EncodeString as it is, and null is not handled separately here.
            return string.Format("{0}", DataClientUtilities.EncodeString(PlaceId, separator));
        }
    }
}
