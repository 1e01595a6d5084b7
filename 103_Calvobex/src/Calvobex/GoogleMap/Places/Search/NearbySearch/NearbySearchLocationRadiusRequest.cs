using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places.Search.NearbySearch
{
    /// <summary>
    /// Represents the options to create a request to Nearby Search service
    /// with a latitude/longitude coordinate and a radius
    /// </summary>
    public class NearbySearchLocationRadiusRequest : NearbySearchRequest
    {
        /// <summary>
        /// Gets or sets the location to rank the results 
        /// </summary>
        public LatLng Location
        {
            get; set;
        }

        /// <summary>
        /// Gets or sets the radius, in meters, within which results are searched. 
        /// The value may not exceed 50_000 meters (31 miles). 
        /// Negative values are set to 0.
        /// </summary>
        public int Radius
        {
            get
            {
                return _Radius;
            }
            set
            {
                if (value < 0)
                {
                    _Radius = 0;
                }
                else if (value > 50_000)
                {
                    _Radius = 50_000;
                }
                else
                {
                    _Radius = value;
                }
            }
        }
        private int _Radius;

        /// <summary>
        /// Creates a new instance of <see cref="NearbySearchLocationRadiusRequest"/>
        /// </summary>
        public NearbySearchLocationRadiusRequest()
        {

        }

        /// <summary>
        /// Provides a set of conditions to verify the options, it guarantees that
        /// they will produce good and valid results.
        /// </summary>
        /// <exception cref="System.Data.NoNullAllowedException"></exception>
        public void Validate()
        {
            if (Location != null)
            {

            }
            else
            {
                throw new System.Data.NoNullAllowedException($"Required parameter cannot be null: {nameof(Location)}.");
            }
        }
    }
}
