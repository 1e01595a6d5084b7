/*
 * Carries the outcome of a geocoding request as WPF routed event data: the kind of request, its
 * final status and its result list. The constructor sets all three, and the setters can replace
 * them later without checks. The parameterless base constructor leaves RoutedEvent unset, so
 * whoever raises this must assign it first.
 */
using System.Collections.Generic;
using System.Windows;
using Calvobex.GoogleMap.Geocodings;
using Calvobex.GoogleMap.Geocodings.Requests;
using Calvobex.GoogleMap.Geocodings.Results;


namespace Calvobex.GoogleMap.Events
{
    public class GeocodingCompletedRoutedEventArgs : RoutedEventArgs
    {
        private EGeocoderRequestType requestType;
        private EGeocoderStatus status;
        private List<GeocoderResult> results;

        public EGeocoderRequestType RequestType
        {
            get { return requestType; }
            set { requestType = value; }
        }

        public EGeocoderStatus Status
        {
            get { return status; }
            set { status = value; }
        }

        public List<GeocoderResult> Results
        {
            get { return results; }
            set { results = value; }
        }

        /// <summary>
        /// Results defaults to null, so handlers cannot count on getting a list.
        /// </summary>
        public GeocodingCompletedRoutedEventArgs(EGeocoderRequestType requestType, EGeocoderStatus status, List<GeocoderResult> results = null)
        {
            RequestType = requestType;
            Status = status;
            Results = results;
        }
    }
}
