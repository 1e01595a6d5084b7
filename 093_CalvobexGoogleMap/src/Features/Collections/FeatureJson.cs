// JSON of the features' values for the page (the page-script layer is not in the repository; written from callers).
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GoogleData;

namespace Calvobex.GoogleMap.Features.Collections
{
    internal static class Json
    {
        /// <summary>[{"lat":…,"lng":…,"weight":…}…] (weight for weighted points).</summary>
        internal static string SerializeLatLngs(List<LatLng> latLngs) =>
            new JavaScriptSerializer().Serialize(latLngs.Select(p => p is WeightedLatLng w ? (object)new { lat = w.Lat, lng = w.Lng, weight = w.Weight } : new { lat = p.Lat, lng = p.Lng }));

        /// <summary>["rgba(255, 0, 0, 1)"…].</summary>
        internal static string SerializeGradients(List<Rgba> gradients) => new JavaScriptSerializer().Serialize(gradients.Select(g => g.ToRgba()));
    }
}
