/*
 * Overwrites latitude, weight and longitude of a WeightedLatLng in place from another one; a null
 * source leaves the target unchanged.
 */
namespace Calvobex.GoogleMap.GeoData.Extensions
{
    public static class WeightedLatLngExtensions
    {
        public static void CopyFrom(this WeightedLatLng weightedLatLng, WeightedLatLng other)
        {
            if (other == null)
            {
                return;
            }

            weightedLatLng.Lat = other.Lat;
            weightedLatLng.Weight = other.Weight;
            weightedLatLng.Lng = other.Lng;
        }
    }
}
