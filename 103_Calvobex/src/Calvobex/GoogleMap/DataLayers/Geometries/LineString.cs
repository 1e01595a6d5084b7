/*
 * Wraps a Path as a GeoJSON LineString geometry. The constructor substitutes an empty Path for
 * null, and Clear empties that path in place. GetGeojson builds a dictionary holding the type name
 * and one coordinate pair for each of the path's LatLngs.
 */
using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
  public class LineString : Geometry
  {
    public Path Path { get; private set; }   // A LineString with geographical coordinates

    public LineString(Path path) : base(GeometryTypeOption.LineString)
    {
      this.Path = path ?? new Path();
    }

    #region Public Methods

    public override void Clear()
    {
      Path.Clear();
    }
    #endregion Public Methods

    #region Internal Methods

    internal override object GetGeojson()
    {
      Dictionary<string, object> geojson = new Dictionary<string, object>();
      geojson.Add("type", this.Type.ToString());

      double[][] coordinates = new double[Path.LatLngs.Count][];
      for (int r = 0; r < coordinates.Length; r++)
      {
        // GeoJSON positions put longitude first, so a point with Lat 10 and Lng 20 becomes [20,
        // 10].
        coordinates[r] = new double[] { (double)(Path.LatLngs[r].Lng), (double)(Path.LatLngs[r].Lat) };
      }

      geojson.Add("coordinates", coordinates);
      return geojson;
    }
    #endregion Internal Methods

    public override int GetHashCode()
    {
      return base.GetHashCode() ^ Path.GetHashCode();
    }
  }
}
