/*
 * Describes a place search limited to a rectangular area and turns that area into a query
 * fragment.
 */
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Represents a Place search from locations bounds request
    /// </summary>
    public class PlaceSearchFromBoundsRequest : PlaceSearchRequest
    {    
        private LatLngBounds _bounds;
        
        public LatLngBounds Bounds
        {
            get { return this._bounds; }
            set
            {
           
                this._bounds = value;
            }
        }


        #region CTOR       
        public PlaceSearchFromBoundsRequest(LatLngBounds bounds, string type, ECultureType? preferredCultureInResults = null) :
            base(type, preferredCultureInResults)
        {
            Bounds = bounds;
        }
        #endregion
        internal override string GetNearbyQueryParameters(uint level)
        {
            // Replaces the base fragment rather than extending it, so only the bounds pair is
            // written, built from whatever Bounds produces for level; Bounds must be non-null or
            // this throws NullReferenceException.
            return "&bounds=" + this.Bounds.ToString(level);
        }
    }
}
