/*
 * Forwards elevation requests, either for single locations or for a sampled path, to the map's
 * JavaScript side by message name. It calls the supplied callback synchronously before each send.
 * Each request is serialized with point set id 0, and the returned task completes when sending
 * does, carrying no elevation values.
 */
using System;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Elevations
{
    public class ElevationService
    {
        private readonly Action _beforeElevationServiceAsync;
        private readonly MapJsAccess _mapJsAccess;
        internal ElevationService(Action beforeElevationServiceAsync, MapJsAccess mapJsAccess)
        {
            _beforeElevationServiceAsync = beforeElevationServiceAsync;
            _mapJsAccess = mapJsAccess;
        }

        public async Task BeginElevationServiceAsync(LocationElevationRequest request)
        {
            _beforeElevationServiceAsync();

            await _mapJsAccess.SendMessageAsync("beginElevationServiceByLocation", new object[] { request.GetMessageString(0) });
        }

        public async Task BeginElevationServiceAsync(PathElevationRequest request)
        {
            _beforeElevationServiceAsync();

            await _mapJsAccess.SendMessageAsync("beginElevationServiceByPath", new object[] { request.GetMessageString(0) });
        }
    }
}
