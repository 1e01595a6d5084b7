
namespace Calvobex.GoogleMap.Directions
{
    /// <summary>
    /// Specifies distance through a human-readable text.
    /// For example, "Times Square, New York, NY." or "1600 Amphitheatre Parkway, Mountain View, CA"
    /// </summary>
    public class QueryDirectionsPlace : DirectionsPlace
    {
        private string _query;
        /// <summary>
        /// Gets or sets the description of the place.
        /// </summary>
        public string Query
        {
            get { return _query; }
            set { _query = value; }
        }

        /// <summary>
        /// Initializes new instance of QueryDirectionsPlace class.
        /// </summary>
        /// <param name="query">Initializes <see cref="Query"/> property.</param>
        public QueryDirectionsPlace(string query)
            : base(EDirectionsPlaceType.Query)
        {
            Query = query;
        }

        /// <summary>
        /// Sends the free text as given. Working out which place it means is left to the directions
        /// service.
        /// </summary>
        internal override string ToJson(uint level)
        {
            string separator = DecodingUtilities.GetNextContext(level);
            // Encodes the text as a string field using this level's delimiter.
            return string.Format("{0}", DataClientUtilities.EncodeString(Query, separator));
        }
    }
}
