using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Geometry
{
    /// <summary>
    /// Thin wrapper: every method checks the bridge and then forwards to the client, so each result
    /// comes from the map's script engine and not from .NET code.
    /// </summary>
    public class GeometryService
    {
        private readonly MapScriptClient _client;

        /// <summary>
        /// Internal, so instances are created only inside this assembly, sharing the client passed
        /// in.
        /// </summary>
        internal GeometryService(MapScriptClient client)
        {
            _client = client;
        }

        #region Public methods

        /// <summary>
        /// Get the area of a flat path
        /// </summary>
        public async Task<double> ComputeAreaAsync(Path path)
        {
            // Runs before every forwarded call so no script request goes out on an uninitialized
            // bridge. Because the method is async, a failure here surfaces through the returned
            // task and the client is never called.
            _client.ActiveBridge.EnsureInitialized();
            return await _client.MeasurePathAsync(path);
        }

        /// <summary>
        /// Get the distance between to point in meters according to SI
        /// </summary>
        public async Task<double> ComputeDistanceAsync(LatLng from, LatLng to)
        {
            _client.ActiveBridge.EnsureInitialized();
            return await _client.ComputeDistanceAsync(from, to);
        }
        /// <summary>
        /// Get the heading from one point to another
        /// </summary>
        public async Task<double> ComputeHeadingAsync(LatLng from, LatLng to)
        {
            _client.ActiveBridge.EnsureInitialized();
            return await _client.ComputeHeadingAsync(from, to);
        }

        /// <summary>
        /// Get the distance of a flat path
        /// </summary>
        public async Task<double> ComputeLengthAsync(Path path)
        {
            _client.ActiveBridge.EnsureInitialized();
            return await _client.PathDurationAsync(path);
        }

        /// <summary>
        /// Get a location over or under a from point by distance and with a certain heading
        /// </summary>
        public async Task<LatLng> ComputeOffsetAsync(LatLng from, double distance, double heading)
        {
            _client.ActiveBridge.EnsureInitialized();
            return await _client.ComputeOffsetAsync(from, distance, heading);
        }

        /// <summary>
        /// Get the from location calculated from an offest (distance and heading)
        /// </summary>
        public async Task<LatLng> ComputeOffsetOriginAsync(LatLng to, double distance, double heading)
        {
            _client.ActiveBridge.EnsureInitialized();
            // This is the inverse of ComputeOffsetAsync: given the end point, distance and
            // heading, it yields the starting point.
            return await _client.OffsetPointAsync(to, distance, heading);
        }

        /// <summary>
        /// Get the area of a flat path in meter but without abs()
        /// </summary>
        public async Task<double> ComputeSignedArea(Path path)
        {
            _client.ActiveBridge.EnsureInitialized();
            // Unlike ComputeAreaAsync, the sign is kept, so the result can be negative depending
            // on the direction the path runs.
            return await _client.PathCostAsync(path);
        }

        /// <summary>
        /// Check if a point lies inside of a polygon
        /// </summary>
        public async Task<bool> ContainsLocationAsync(LatLng point, Polygon polygon)
        {
            _client.ActiveBridge.EnsureInitialized();
            return await _client.ContainsLocationAsync(point, polygon);
        }

        /// <summary>
        /// Check if a point lies on a polylines edge
        /// </summary>
        public async Task<bool> IsLocationOnEdgeAsync(LatLng point, Polyline polyline, double tolerance = 1E-09)
        {
            // The 1E-09 default is passed through unchanged, so only callers that supply a larger
            // value get a looser match.
            _client.ActiveBridge.EnsureInitialized();
            return await _client.IsNearPolylineAsync(point, polyline, tolerance);
        }

        /// <summary>
        /// Check if a point lies on a polygon edge
        /// </summary>
        public async Task<bool> IsLocationOnEdgeAsync(LatLng point, Polygon polygon, double tolerance = 1E-09)
        {
            // This uses the same default tolerance as the polyline overload, but the polygon edge
            // check goes through a separate client method.
            _client.ActiveBridge.EnsureInitialized();
            return await _client.IsInPolygonAsync(point, polygon, tolerance);
        }

        #endregion Public methods
    }
}
