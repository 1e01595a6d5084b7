using System;
using System.Drawing;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;
using Calvobex.GoogleMap.GeoData;
using Newtonsoft.Json.Linq;

namespace Calvobex.GoogleMap.Math
{
    /// <summary>
    /// Converts between screen pixels and geographic coordinates by asking the map script, so each
    /// result needs a round trip to the web view.
    /// </summary>
    public class MathService
    {
        /// <summary>
        /// Set once by the constructor.
        /// </summary>
        private readonly MapScriptBridge _scriptBridge;

        internal MathService(MapScriptBridge scriptBridge)
        {
            _scriptBridge = scriptBridge;
        }

        /// <summary>
        /// Converts pixel to Latitude/Longitude coordinates
        /// </summary>
        /// <param name="point">Pixel coordinates</param>
        /// <returns>Latitude/Longitude coordinates</returns>
        public async Task<LatLng> ConvertPointToLatLngAsync(Point point)
        {
            // The script host must be initialized before any bridge call, because the conversion
            // is answered by the embedded map script.
            _scriptBridge.ScriptHost.EnsureInitialized();

            return await _scriptBridge.PointToLatLngAsync(point.X, point.Y);
        }

        /// <summary>
        /// Converts Latitude/Longitude coordinates to pixel coordinates
        /// </summary>
        /// <param name="latlng">Latitude/Longitude coordinates</param>
        /// <returns>screenpixel coordinates</returns>
        public async Task<Point> ConvertLatLngToPointAsync(LatLng latlng)
        {
            _scriptBridge.ScriptHost.EnsureInitialized();

            return await _scriptBridge.LatLngToPointAsync(latlng.Lat, latlng.Lng);
        }
    }
}
