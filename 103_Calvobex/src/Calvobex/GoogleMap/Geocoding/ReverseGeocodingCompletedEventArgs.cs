/*
 * Carries the status and parsed result list of a reverse geocoding request to subscribers; both
 * are set by the constructor and remain settable.
 */
using System;
using System.Collections.Generic;

using Calvobex.GoogleMap.Geocoding;
using Calvobex.GoogleMap.Geocoding.Results;


namespace Calvobex.GoogleMap.Geocoding {
    public class ReverseGeocodingCompletedEventArgs : EventArgs {

        #region Constructors

        public ReverseGeocodingCompletedEventArgs(GeocoderStatusOption status, List<GeocoderResult> resultCollection) {
            ResultCollection = resultCollection;
            Status = status;
        }

        #endregion Constructors

        #region Properties

        public GeocoderStatusOption Status { get; set; }
        /// <summary>
        /// Holds the same list that was passed in, so changes made by one subscriber are seen by
        /// later ones.
        /// </summary>
        public List<GeocoderResult> ResultCollection { get; set; }
        #endregion Properties

    }
}
