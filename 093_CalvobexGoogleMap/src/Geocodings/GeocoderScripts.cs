// The page's geocoding call (the page script is not in the repository; the container page Map.html defines it).
namespace Calvobex.GoogleMap.Geocodings
{
    internal static class Resources
    {
        /// <summary>Starts geocoding the request; the page answers with the message "GeocodingCompleted".</summary>
        internal const string Geocoder_BeginRequestAsync = "cgm.geocode({0});";
    }
}
