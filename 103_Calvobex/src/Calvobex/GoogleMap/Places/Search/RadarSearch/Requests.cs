/*
 * Defines radar search requests for two kinds of area, a bounding box or a center point with a
 * radius. Each Validate runs the base checks first, then throws NoNullAllowedException if its area
 * is missing.
 */
using System.Data;
using Calvobex.Communications.Http;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places.Search.RadarSearch
{
    public class RadarSearchBoundsRequest : RadarSearchRequest
    {
        public LatLngBounds Bounds { get; set; }
        public override void Validate()
        {
            base.Validate();
            if (Bounds == null) throw new NoNullAllowedException(Message.PlaceBoundsRequerido);
        }

    }
    public class RadarSearchLocationRadiusRequest : RadarSearchRequest
    {
        public LatLng Location { get; set; }
        public int Radius
        {
            get { return _radius; }
            set
            {
                // Out-of-range values are clamped, not rejected: -5 becomes 1 and 60000 becomes
                // 50000. If Radius is never set, the field keeps its default of 0.
                if (value < 1) _radius = 1;
                else if (value > 50000) _radius = 50000;
                else _radius = value;
            }
        }
        private int _radius;

        public RadarSearchLocationRadiusRequest() { }

        public override void Validate()
        {
            base.Validate();
            if (Location == null) throw new NoNullAllowedException(Message.PlaceBoundsRequerido);
        }
    }
}
