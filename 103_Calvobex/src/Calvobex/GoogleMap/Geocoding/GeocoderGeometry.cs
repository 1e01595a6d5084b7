/*
 * Groups bounds and viewport rectangles, a point location and a nullable location type; each one
 * stays null until assigned.
 */
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Geocoding
{
    public class GeocoderGeometry
    {
        public LatLngBounds Bounds { get; set; }

        public LatLng Location { get; set; }

        public GeocoderLocationOption? LocationType { get; set; }

        public LatLngBounds Viewport { get; set; }
    }
}
