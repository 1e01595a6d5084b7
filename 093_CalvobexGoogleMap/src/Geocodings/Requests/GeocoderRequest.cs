using Calvobex.GoogleMap.Cultures;
using Calvobex.GoogleMap.Geocodings.Requests.Validators;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Helpers;
using Calvobex.GoogleMap.JavaScript;
using System;

namespace Calvobex.GoogleMap.Geocodings.Requests
{
    /// <summary>
    /// Base for geocoding requests; the request type is fixed at construction and the language can
    /// only be set there.
    /// </summary>
    public abstract class GeocoderRequest : WebMessage
    {
        #region Properties

        #region Type        
        private EGeocoderRequestType type;
        /// <summary>
        /// Each request kind defines its own validation and is expected to be called before
        /// sending.
        /// </summary>
        public abstract void Validate();
        public EGeocoderRequestType Type { get => type; private set { type = value; } }

        #endregion

        #region Bounds
        private LatLngBounds bounds;
        /// <summary>
        /// The viewport within which to bias geocode results more prominently (optional).
        /// </summary>

        public LatLngBounds Bounds { get => bounds; set { bounds = value; } }

        #endregion

        #region GeocoderComponentRestrictions

        private GeocoderComponentRestrictions componentRestrictions;
        /// <summary>
        /// A set of properties that restrict results to a valid area.
        /// </summary>
        public GeocoderComponentRestrictions ComponentRestrictions { get => componentRestrictions; set { componentRestrictions = value; } }

        #endregion

        #region Language
        /// <summary>The key and value that mark a request written member by member as a geocoder request.</summary>
        internal const string RequestTypeKey = "requestType";
        internal const string RequestTypeValue = "geocoder";

        internal ECultureType? PreferredCultureInResults { get; }

        /// <summary>
        /// Private setter: the language comes only from the culture given to the constructor.
        /// </summary>
        private string language;

        /// <summary>
        /// The language in which to return results.
        /// If this isn't defined, we will attempt to default to the browser language setting.
        /// </summary>
        public string Language { get => language; private set { language = value; } }

        #endregion

        #region Region

        private string region;
        /// <summary>
        /// The region code, specified as a ccTLD ("top-level domain") a two-character value.
        /// This can affect results, as it will bias results towards the specified region.
        /// If regions overlap, a more prominent result will usually be shown when the result is
        /// specific to a region, e.g. a region of "es" for the Barcelona, Spain area will yield
        /// the town of Barcelona, Venezuela higher up its list of results.
        /// </summary>
        public string Region { get => region; set { region = value; } }

        #endregion

        #endregion

        #region Ctors

        protected GeocoderRequest(EGeocoderRequestType type, ECultureType? preferredCultureInResults)
        {
            Type = type;
            Bounds = null;
            ComponentRestrictions = null;
            // A null culture leaves the language null, so it is left to the map to choose.
            PreferredCultureInResults = preferredCultureInResults;
            Language = preferredCultureInResults != null ? preferredCultureInResults.Value.ToLiteralNotation() : null;
            Region = null;
        }

        #endregion

        #region Implements methods
        /// <summary>
        /// Subclasses override this to add their own key; this base form sends only the shared
        /// options.
        /// </summary>
        internal override string GetParams(uint mapVersion)
        {
            var jsonObject = new
            {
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
