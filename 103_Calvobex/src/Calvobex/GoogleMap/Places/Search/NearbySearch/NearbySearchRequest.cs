namespace Calvobex.GoogleMap.Places.Search.NearbySearch
{
    /// <summary>
    /// Represents the common options for all Nearby Search requests
    /// </summary>
    public abstract class NearbySearchRequest
    {
        /// <summary>
        /// Creates a new instance of <see cref="NearbySearchRequest"/>
        /// </summary>
        protected NearbySearchRequest()
        {
        }

        /// <summary>
        /// Gets or sets the keyword applied as filter
        /// </summary>
        public string Keyword
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the maximum price allowed as filter
        /// </summary>
        public System.Nullable<PriceLevelOption> MaxPriceLevel
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the minimum price allowed as filter
        /// </summary>
        public System.Nullable<PriceLevelOption> MinPriceLevel
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the name applied as filter
        /// </summary>
        public string Name
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the value that restricts searches to only those 
        /// places that are open now. "open now" is determined relative to 
        /// the local time zone of the search location
        /// </summary>
        public System.Nullable<bool> OpenNow
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the ranking method
        /// </summary>
        public System.Nullable<RankByOption> RankBy
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets a list of types applied as filter
        /// </summary>
        public System.Collections.Generic.List<PlaceTypeOption> Types
        {
            get; set;
        }
    }
}
