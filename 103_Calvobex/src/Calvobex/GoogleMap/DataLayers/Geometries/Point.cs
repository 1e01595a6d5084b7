/*
 * Holds one latitude/longitude position as a geometry with nothing to release on Clear. Equals
 * needs the base comparison to pass and both coordinates to match.
 */
using System.Diagnostics;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
    public class Point : Geometry
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public double Lat { get; private set; }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public double Lng { get; private set; }

        public Point(double lat, double lng) : base(GeometryTypeOption.POINT)
        {
            this.Lat = lat;
            this.Lng = lng;
        }

        public override void Clear()
        {
        }

        public override bool Equals(object obj)
        {
            var point = obj as Point;

            // Coordinates are compared with exact double equality, so values that differ only by
            // rounding are unequal.
            if (!base.Equals(obj) || point == null || this.Lat != point.Lat || this.Lng != point.Lng)
            {
                return false;
            }

            return true;
        }
    }
}
