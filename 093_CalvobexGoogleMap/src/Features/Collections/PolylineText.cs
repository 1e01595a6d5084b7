// What the polyline collection sends the page about a line (the page-script layer is not in the repository;
// written from the callers).
using System.Globalization;
using System.Linq;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Features.Collections
{
    /// <summary>The plain (solid) line; other line styles are drawn dashed.</summary>
    internal static class GMapLine
    {
        internal const ELineStyleType Type = ELineStyleType.Geodesic;
    }

    internal static class PathText
    {
        /// <summary>The path's points as "lat,lng;lat,lng…" with '.' decimals.</summary>
        internal static string ConvertToString(this Path path) =>
            string.Join(";", path.LatLngs.Select(p => p.Lat.ToString(CultureInfo.InvariantCulture) + "," + p.Lng.ToString(CultureInfo.InvariantCulture)));
    }
}
