/*
 * Starts Places searches and place-details lookups by handing each request to a shared
 * PlacesClient, and reports outcomes through two events. Each Begin overload first calls the
 * client's Transport.EnsureReady and then the Send method matching the request type. The internal
 * Raise methods are invoked from outside this class: they build event arguments from a tag and
 * value (plus an error flag for searches) and fire the matching completed event.
 */
using Calvobex.GoogleMap.Places.Results;
using Calvobex.GoogleMap.Places.Search;
using Calvobex.GoogleMap.Places.Search.NearbySearch;
using Calvobex.GoogleMap.Places.Search.PhoneNumberSearch;
using Calvobex.GoogleMap.Places.Search.QuerySearch;
using Calvobex.GoogleMap.Places.Search.TextSearch;
using System;

namespace Calvobex.GoogleMap.Places
{
    public class PlacesService
    {
        /// <summary>
        /// Fired only by RaisePlaceSearchFailed; the Begin methods send requests but never raise
        /// this event themselves.
        /// </summary>
        public event EventHandler<PlaceSearchServiceCompletedEventArgs> PlaceSearchServiceCompleted;

        public event EventHandler<PlaceDetailsServiceCompletedEventArgs> PlaceDetailsServiceCompleted;

        /// <summary>
        /// Set once at construction and used by every Begin overload for both the readiness check
        /// and the send.
        /// </summary>
        private readonly PlacesClient _placesClient;

        internal PlacesService(PlacesClient placesClient)
        {
            _placesClient = placesClient;
        }

        internal void RaisePlaceSearchFailed(int tag, string value, bool hasError)
        {
            // Returning early when no handler is attached skips building event arguments and
            // avoids invoking a null delegate, which would throw.
            if (PlaceSearchServiceCompleted == null) return;

            PlaceSearchServiceCompleted(this, PlaceEventArgsFactory.CreateSearchEventArgs(tag, value, hasError));
        }

        internal void RaisePlaceDetailsFailed(int tag, string value)
        {
            if (PlaceDetailsServiceCompleted == null) return;

            PlaceDetailsServiceCompleted(this, PlaceEventArgsFactory.CreateDetailsEventArgs(tag, value));
        }

        public void BeginPlacesSearchService(QuerySearchRequest request)
        {
            // Readiness is checked before sending, and the same two-step order repeats in each
            // overload below.
            _placesClient.Transport.EnsureReady();
            _placesClient.SendQuerySearch(request);
        }

        public void BeginPlacesSearchService(PhoneNumberSearchRequest request)
        {
            _placesClient.Transport.EnsureReady();
            _placesClient.SendPhoneNumberSearch(request);
        }

        public void BeginPlacesSearchService(NearbySearchBoundsRequest request)
        {
            _placesClient.Transport.EnsureReady();
            _placesClient.SendNearbySearchBounds(request);
        }

        public void BeginPlacesSearchService(NearbySearchLocationRadiusRequest request)
        {
            _placesClient.Transport.EnsureReady();
            _placesClient.SendNearbySearchLocationRadius(request);
        }

        public void BeginPlacesSearchService(TextSearchLocationRadiusRequest request)
        {
            _placesClient.Transport.EnsureReady();
            _placesClient.SendTextSearchLocationRadius(request);
        }

        public void BeginPlaceDetailsService(PlaceDetailsRequest request)
        {
            _placesClient.Transport.EnsureReady();
            _placesClient.SendPlaceDetails(request);
        }
    }
}
