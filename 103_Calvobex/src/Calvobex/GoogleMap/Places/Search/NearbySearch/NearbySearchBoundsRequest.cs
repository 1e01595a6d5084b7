using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places.Search.NearbySearch
{
    /// <summary>
    /// Represents the options to create a request to Nearby Search service
    /// with a bounds coordinates
    /// </summary>
    public class NearbySearchBoundsRequest : NearbySearchRequest
    {
        /// <summary>
        /// Gets or sets the limits where the results can be searched
        /// </summary>
        public LatLngBounds Bounds
        {
            get; set;
        }

        /// <summary>
        /// Provides a set of conditions to verify the options, it guarantees that
        /// they will produce good and valid results.
        /// </summary>
        /// <exception cref="System.Data.NoNullAllowedException"></exception>
        public void Validate()
        {
            if (Bounds != null)
            {

            }
            else
            {
                throw new System.Data.NoNullAllowedException($"Required parameter cannot be null: {nameof(Bounds)}.");
            }
        }
    }
}
