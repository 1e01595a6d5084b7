/*
 * Describes a place search around a point within a radius and renders both as query parameters.
 * Validation defers entirely to the base request.
 */
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.GeoData;
using System.Globalization;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    /// <summary>
    /// Represents a Place search from location and radius request
    /// </summary>
    public class PlaceSearchFromLocationRadiusRequest : PlaceSearchRequest
    {    
        private LatLng _location;
        private double _radius;
    
        public LatLng Location
        {
            get { return this._location; }
            set
            {       
                this._location = value;
            }
        }

        public double Radius
        {
            get { return this._radius; }
            set
            {    
                this._radius = value;
            }
        }

        #region CTOR
        public PlaceSearchFromLocationRadiusRequest(LatLng location, double radius, string type, ECultureType? preferredCultureInResults = null) :
            base(type, preferredCultureInResults)
        {
            Location = location;
            Radius = radius;
        }
        #endregion

        public override void Validate()
        {
            // Runs the base checks; no checks on Location or Radius are added here.
            base.Validate();

        }

        internal override string GetNearbyQueryParameters(uint level)
        {
            // Replaces the base fragment, so type, keyword and the other base filters are not
            // written for this request; Location must be non-null or this throws
            // NullReferenceException.
            return "&location=" + this.Location.ToString(level) +
                   "&radius=" + this.Radius.ToString(new NumberFormatInfo { NumberDecimalSeparator = "." });
        }
    }
}
