/*
 * Geocoding request keyed by a place id string. The id is checked for null or empty in the setter,
 * which the constructor goes through, and again by Validate; GetParams writes it to JSON alongside
 * the inherited optional fields.
 */
using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Geocodings.Requests.Validators;

namespace Calvobex.GoogleMap.Geocodings.Requests
{
    public class GeocoderPlaceIdRequest : GeocoderRequest
    {
        #region Properties
        private string placeId;

        /// <summary>
        /// Place Id
        /// </summary>
        public string PlaceId
        {
            get { return placeId; }
            set
            {
                // Runs before the assignment, so when the guard throws, placeId keeps its previous
                // value.
                Guard.NullOrEmpty(value, nameof(PlaceId));
                placeId = value;
            }
        }

        #endregion

        #region Ctors
        /// <summary>
        /// Setting through PlaceId means an empty or null id fails at construction, before Validate
        /// is ever called.
        /// </summary>
        public GeocoderPlaceIdRequest(string placeId, ECultureType? preferredCultureInResults = null) : base(EGeocoderRequestType.PlaceId, preferredCultureInResults)
        {
            PlaceId = placeId;
        }

        #endregion

        #region Implements methods
        public override void Validate() => Guard.NullOrEmpty(placeId, nameof(PlaceId));

        internal override string GetParams(uint mapVersion)
        {
            var jsonObject = new
            {
                placeId = PlaceId,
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
