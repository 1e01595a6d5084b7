/*
 * Geocoding request keyed by a coordinate. Validate defers to the coordinate's own check, and
 * GetParams serializes the location with the inherited bounds, restrictions, language and region
 * into one JSON string.
 */
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Geocodings.Requests.Validators;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Geocodings.Requests
{
    public class GeocoderLocationRequest : GeocoderRequest
    {
        #region Properties

        private LatLng location;
        /// <summary>
        /// The location property
        /// </summary>
        public LatLng Location { get => location; set { location = value; } }

        #endregion

        #region Ctors

        public GeocoderLocationRequest(LatLng location, ECultureType? preferredCultureInResults = null) : base(EGeocoderRequestType.Location, preferredCultureInResults)
        {
            Location = location;
        }

        #endregion

        #region Implements methods
        public override void Validate() => location.Validate();

        internal override string GetParams(uint mapVersion)
        {
            // Unset bounds and restrictions become null through the null-conditional calls, while
            // Location.ToString() has no such guard and throws on a null location.
            var jsonObject = new
            {
                location = Location.ToString(),
                bounds = Bounds?.ToBoundsLiteralNotation(),
                componentRestrictions = ComponentRestrictions?.ToComponentRestrictionsLiteralNotation(),
                language = Language,
                region = Region
            };

            return JsonConstructor(jsonObject);
        }

        #endregion
    }
}
