// Rest of the partial class GeometryService (not in the repository; written from its callers).
namespace Calvobex.GoogleMap.Geometries
{
    public sealed partial class GeometryService
    {
        /// <summary>The earth's radius in metres that the map's geometry library uses by default.</summary>
        public const double DefaultRadiusOfSphere = 6378137;
    }
}
