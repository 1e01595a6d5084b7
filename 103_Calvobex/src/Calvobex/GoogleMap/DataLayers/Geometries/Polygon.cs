/*
 * Represents a polygon as a list of linear rings and converts it to a GeoJSON Polygon dictionary
 * holding a type and coordinates. ToGeoJsonRule builds one array per ring and writes each point as
 * [lng, lat]. It appends the ring's first point again at the end to close it. Clear empties each
 * ring and then the list.
 */
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
    public class Polygon : Geometry
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public List<LinearRing> LinearRings { get; private set; }

        public Polygon(List<LinearRing> linearRings) : base(GeometryTypeOption.POLYGON)
        {
            // The list is stored as given, without a null check, so Clear and ToGeoJsonRule need a
            // non-null list.
            this.LinearRings = linearRings;
        }

        public override void Clear()
        {
            foreach (var item in this.LinearRings)
            {
                item.Clear();
            }

            this.LinearRings.Clear();
        }

        internal override object ToGeoJsonRule()
        {
            var result = new Dictionary<string, object>();

            result.Add("type", base.Type.ToString());

            object[] polygon = new object[this.LinearRings.Count];

            for (int j = 0; j < this.LinearRings.Count; j++)
            {
                // One slot more than the point count: 3 LatLngs become 4 positions.
                var ctnArr = new object[this.LinearRings[j].LatLngs.Count + 1];

                for (int i = 0; i < this.LinearRings[j].LatLngs.Count; i++)
                {
                    ctnArr[i] = new double[] { this.LinearRings[j].LatLngs[i].Lng, this.LinearRings[j].LatLngs[i].Lat };
                }

                // This reads LatLngs[0], so each ring needs at least one point.
                ctnArr[ctnArr.Length - 1] = new double[] { this.LinearRings[j].LatLngs[0].Lng, this.LinearRings[j].LatLngs[0].Lat };

                polygon[j] = ctnArr;
            }

            result.Add("coordinates", polygon);

            return result;
        }

        public override int GetHashCode()
        {
            int hashcode = 0;

            hashcode = base.GetHashCode() ^ LinearRings.GetHashCode();

            return hashcode;
        }
    }
}
