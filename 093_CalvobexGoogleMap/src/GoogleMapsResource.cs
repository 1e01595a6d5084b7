// The map's container page (Map.html, embedded): the page-script layer the map's classes call (cgm.*), on the Google
// Maps JavaScript API. Not in the repository; written from the calls the classes make.
using System.IO;

namespace Calvobex.GoogleMap
{
    internal static class GoogleMapsResource
    {
        internal static string GoogleMapsContainerHtml
        {
            get
            {
                using (var stream = typeof(GoogleMapsResource).Assembly.GetManifestResourceStream("Calvobex.GoogleMap.Map.html"))
                using (var reader = new StreamReader(stream)) return reader.ReadToEnd();
            }
        }
    }
}
