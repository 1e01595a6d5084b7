/*
 * Copies a bounds' southwest and northeast corners into another bounds in place, using the LatLng
 * CopyFrom extension for each corner; a null source leaves the target unchanged.
 */
using System.Linq;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.GeoData.Extensions
{
    public static class LatLngBoundsExtensions
    {
        /// <summary>
        /// Copy all values from <paramref name="other"/>
        /// </summary>
        public static void CopyFrom(this LatLngBounds latLngBounds, LatLngBounds other)
        {
            if (other == null
                ) return;

            // The target's corner objects are written into, not replaced, so each must be non-null
            // or the copy throws.
            latLngBounds.SwLatLng.CopyFrom(other.SwLatLng);
            latLngBounds.NeLatLng.CopyFrom(other.NeLatLng);
        }
    }
}
