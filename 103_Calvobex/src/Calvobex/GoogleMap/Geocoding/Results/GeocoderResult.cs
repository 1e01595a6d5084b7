/*
 * Holds one geocoding result as plain settable properties; the list properties stay null until
 * they are assigned.
 */
using System.Collections.Generic;

using Calvobex.GoogleMap.Geocoding;

namespace Calvobex.GoogleMap.Geocoding.Results {
    public class GeocoderResult {

        #region Properties

        public List<GeocoderAddressComponent> AddressComponentCollection { get; set; }
        public string FormattedAddress { get; set; }
        public GeocoderGeometry Geometry { get; set; }
        /// <summary>
        /// Nullable, so a reply that omits the flag stays distinct from false.
        /// </summary>
        public bool? PartialMatch { get; set; }
        public string PlaceId { get; set; }
        public List<string> PostcodeLocalityCollection { get; set; }
        public List<string> TypeCollection { get; set; }

        #endregion Properties
    }
}
