/*
 * Starts address, location and place-id geocoding requests through a shared GeocodingClient, and
 * turns the status codes and JSON replies handed back to its internal callbacks into public
 * events. Each Begin method first makes sure the client's request channel is initialized and then
 * sends the request. Results arrive later, when OnGeocodingCompleted or
 * OnReverseGeocodingCompleted is called. Each callback parses the JSON into results and casts the
 * integer status to GeocoderStatusOption before raising its event.
 */
using System;
using Calvobex.GoogleMap.Geocoding.Requests;
using Calvobex.GoogleMap.Geocoding.Results;


namespace Calvobex.GoogleMap.Geocoding {
    public class GeocodingService {

        #region Fields

        private readonly GeocodingClient client;

        #endregion Fields

        #region Events

        public event EventHandler<GeocodingCompletedEventArgs> GeocodingCompleted;
        public event EventHandler<ReverseGeocodingCompletedEventArgs> ReverseGeocodingCompleted;

        #endregion Events

        #region Constructors

        /// <summary>
        /// Internal, so only code in the same assembly can create a service; the one client passed
        /// in is used for every request.
        /// </summary>
        internal GeocodingService(GeocodingClient core) {
            client = core;
        }

        #endregion Constructors

        #region Methods

        #region Private Methods

        internal void OnGeocodingCompleted(int status, string json) {
            // With no subscriber the reply is dropped before parsing, so a request nobody listens
            // for does no JSON work.
            if (GeocodingCompleted is null) 
                return;
            var e = GeocoderResultParser.ParseResults(ValueProvider.GetValue(1), json);
            GeocodingCompleted(this, new GeocodingCompletedEventArgs((GeocoderStatusOption)status, e));
        }

        internal void OnReverseGeocodingCompleted(int status, string json) {
            if (ReverseGeocodingCompleted is null)
                return;
            var e = GeocoderResultParser.ParseResults(ValueProvider.GetValue(1), json);
            ReverseGeocodingCompleted(this, new ReverseGeocodingCompletedEventArgs((GeocoderStatusOption)status, e));
        }

        #endregion Private Methods

        #region Public Methods

        public void BeginGeocoding(GeocoderAddressRequest request) {
            // The channel is checked on every call rather than once at construction, and this
            // check must come before the send.
            client.RequestChannel.EnsureInitialized();
            client.SendAddressRequest(request);
        }
        public void BeginReverseGeocoding(GeocoderLocationRequest request) {
            client.RequestChannel.EnsureInitialized();
            client.SendLocationRequest(request);
        }
        public void BeginReverseGeocoding(GeocoderPlaceIdRequest request) {
            client.RequestChannel.EnsureInitialized();
            client.SendPlaceIdRequest(request);
        }
        #endregion Public Methods

        #endregion Methods

    }
}
