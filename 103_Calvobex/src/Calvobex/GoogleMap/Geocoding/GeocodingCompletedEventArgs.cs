/*
 * Event arguments that carry a geocoding status and its result list. The constructor sets both
 * from its arguments, and the list is stored as passed, so it can be null. The public setters let
 * a handler replace either one.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Geocoding.Results;

namespace Calvobex.GoogleMap.Geocoding
{
    public class GeocodingCompletedEventArgs : EventArgs
    {
        public GeocoderStatusOption Status { get; set; }

        public List<GeocoderResult> ResultCollection { get; set; }

        public GeocodingCompletedEventArgs(GeocoderStatusOption status, List<GeocoderResult> resultCollection)
            : base()
        {
            Status = status;
            ResultCollection = resultCollection;
        }
    }
}
