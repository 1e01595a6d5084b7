namespace Calvobex.GoogleMap.Places
{
    using System.Threading.Tasks;

    /// <summary>
    /// Forwards each place request to a named script function on the map page. Every method keeps
    /// the same order: readiness check, then validation, then the script call.
    /// </summary>
    public class PlacesService
    {
        readonly Executing ensureReady;
        readonly Waiting scriptInvoker;

        /// <summary>
        /// Only this assembly can create the service. Neither argument is checked for null, so a
        /// null one only fails on the first lookup.
        /// </summary>
        internal PlacesService(Executing Executing, Waiting Waiting) 
        {
            ensureReady = Executing;
            scriptInvoker = Waiting;
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(FindPlaceFromPhoneNumberRequest request)
        {
            // Runs first so that an unready control stops the call before the request is validated
            // or serialized. If it throws, nothing is sent to the page.
            ensureReady();
            // Validation comes before Serialize so a request that fails it never reaches the page.
            request.Validate();

            // The page function always receives two arguments: the request serialized with 0, and
            // null. Keep the array at this length and order when changing any call here.
            await scriptInvoker.InvokeAsync("FindPlace", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(FindPlaceFromQueryRequest request)
        {
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("FindPlace", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(PlaceSearchFromLocationRadiusRequest request)
        {
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("SearchPlace", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(PlaceSearchFromBoundsRequest request)
        {
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("SearchPlace", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(TextSearchFromLocationRadiusRequest request)
        {
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("PlacesSearch", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to the places service
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginPlacesServiceAsync(TextSearchFromBoundsRequest request)
        {
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("PlacesSearch", new object[] { request.Serialize(0), null });
        }

        /// <summary>
        /// Asynchronous call to get details of a place <see href="https://developers.google.com/places/web-service/details"/>
        /// </summary>
        /// <param name="request">Request</param>
        /// <returns>Task</returns>
        public async Task BeginGetPlaceDetailsAsync(PlaceDetailsRequest request)
        {
            // Details follow the same order as the searches: ready, valid, then sent.
            ensureReady();
            request.Validate();

            await scriptInvoker.InvokeAsync("InfoPlace", new object[] { request.Serialize(0), null });
        }
    }
}
