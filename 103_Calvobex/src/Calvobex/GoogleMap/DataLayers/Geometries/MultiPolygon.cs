/*
 * Builds a MultiPolygon geometry from a list of polygons and turns it into nested dictionaries and
 * arrays that can be serialized as GeoJSON. The constructor replaces a null list with an empty
 * one, so Polygons is non-null after construction. ToGeoJsonRule walks the polygon, ring and point
 * levels. It writes each point as [lng, lat] and closes each ring by repeating its first point.
 * Clear empties every polygon before emptying the list itself.
 */
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
    public class MultiPolygon : Geometry
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        public List<Polygon> Polygons { get; private set; }

        public MultiPolygon(List<Polygon> polygons) : base(GeometryTypeOption.MULTIPOLYGON)
        {
            // A null argument becomes an empty list. A non-null list is stored by reference, so
            // later changes the caller makes to it show up here.
            this.Polygons = (polygons == null) ? new List<Polygon>() : polygons;
        }

        public override void Clear()
        {
            foreach (var item in this.Polygons)
            {
                item.Clear();
            }
            this.Polygons.Clear();
        }

        internal override object ToGeoJsonRule()
        {
            var result = new Dictionary<string, object>();

            result.Add("type", base.Type.ToString());

            object[] polygon = null;

            if (this.Polygons != null)
            {
                polygon = new object[this.Polygons.Count];

                for (int i = 0; i < this.Polygons.Count; i++)
                {
                    var arr = new object[this.Polygons[i].LinearRings.Count];

                    for (int j = 0; j < this.Polygons[i].LinearRings.Count; j++)
                    {
                        // The extra slot holds the closing point: a ring of 4 LatLngs gives 5
                        // positions, and the last one equals the first.
                        var ctnArr = new object[this.Polygons[i].LinearRings[j].LatLngs.Count + 1];

                        for (int k = 0; k < ctnArr.Length - 1; k++)
                        {
                            // GeoJSON puts longitude before latitude in each position.
                            ctnArr[k] = new double[] { this.Polygons[i].LinearRings[j].LatLngs[k].Lng, this.Polygons[i].LinearRings[j].LatLngs[k].Lat };
                        }

                        // This reads LatLngs[0], so each ring needs at least one point.
                        ctnArr[ctnArr.Length - 1] = new double[] { this.Polygons[i].LinearRings[j].LatLngs[0].Lng, this.Polygons[i].LinearRings[j].LatLngs[0].Lat };

                        arr[j] = ctnArr;
                    }

                    polygon[i] = arr;
                }

                result.Add("coordinates", polygon);
            }

            return result;
        }

        public override int GetHashCode()
        {
            int hashcode = 0;

            hashcode = base.GetHashCode() ^ Polygons.GetHashCode();

            return hashcode;
        }
    }
}
