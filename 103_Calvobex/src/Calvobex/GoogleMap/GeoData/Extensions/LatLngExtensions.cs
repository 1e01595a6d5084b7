/*
 * Serializes single points and nested point paths to JSON through JsonHelper, and copies
 * coordinates between points and point lists. Single-point copying writes Lat and Lng into an
 * existing object. List copying clears the target and refills it, in source order, with the result
 * of the single-point CopyTo for each source element.
 */
using System.Collections.Generic;
using System.Linq;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.GeoData.Extensions
{
    public static partial class LatLngExtensions
    {
        internal static string SerializeLatLng(this LatLng latLng)
        {
            return JsonHelper.SerializeJson<LatLng>(latLng);
        }

        internal static string SerializeLatLngPaths(this List<List<LatLng>> latLngsCollection)
        {
            return JsonHelper.SerializeJson<List<List<LatLng>>>(latLngsCollection);
        }

        /// <summary>
        /// Copy all values from <paramref name="other"/>
        /// </summary>
        public static void CopyFrom(this LatLng latLng, LatLng other)
        {
            if (other == null
                 ) return;

            latLng.Lat = other.Lat;
            latLng.Lng = other.Lng;

        }

        /// <summary>
        /// Copy all values from <paramref name="other"/>
        /// </summary>
        public static void CopyFrom(this List<LatLng> latLngs, List<LatLng> other)
        {
            if (other == null
                ) return;
            // Clearing comes after the null check, so a null source leaves the target list intact
            // instead of emptying it.
            latLngs.Clear();

            for (int i = 0; i < other.Count; ++i)
            {
                latLngs.Add(CopyTo(other[i]));

            }
        }

        /// <summary>
        /// Copy values to a new list
        /// </summary>
        public static List<LatLng> CopyTo(this List<LatLng> latLngs)
        {
            // An empty source yields an empty, non-null list; a null receiver throws at Count.
            var result = new List<LatLng>();

            for (int i = 0; i < latLngs.Count; ++i)
            {
                result.Add(CopyTo(latLngs[i]));
            }
            return result;
        }

    }
}
