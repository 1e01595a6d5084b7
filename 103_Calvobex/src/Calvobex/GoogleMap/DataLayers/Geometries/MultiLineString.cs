/*
 * Groups several LineString objects as one GeoJSON MultiLineString geometry. GetGeojson walks each
 * line's path and nests its points into an array of position arrays, one array per line. Clear
 * empties every line's path before dropping the lines from the list. A null list given to the
 * constructor becomes an empty one.
 */
using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
  public class MultiLineString : Geometry
  {
    public List<LineString> LineStrings { get; private set; }  //[LineString],// An Array of GeoJSON LineString geometry objects.

    public MultiLineString(List<LineString> lineStrings) : base(GeometryTypeOption.MultiLineString)
    {
      this.LineStrings = lineStrings ?? new List<LineString>();
    }

    #region Internal Methods

    internal override object GetGeojson()
    {
      Dictionary<string, object> geojson = new Dictionary<string, object>();
      geojson.Add("type", this.Type.ToString());

      object[] coordinates = new object[LineStrings.Count];
      for (int l = 0; l < coordinates.Length; l++)
      {
        double[][] path = new double[LineStrings[l].Path.LatLngs.Count][];
        for (int ll = 0; ll < path.Length; ll++)
        {
          // Longitude comes before latitude, as GeoJSON requires, so a line with (Lat,Lng) points
          // (1,2) and (3,4) yields [[2,1],[4,3]].
          path[ll] = new double[]
          {
            (double)LineStrings[l].Path.LatLngs[ll].Lng,
            (double)LineStrings[l].Path.LatLngs[ll].Lat
          };
        }
        coordinates[l] = path;
      }

      geojson.Add("coordinates", coordinates);
      return geojson;
    }

    #endregion Internal Methods

    #region Public Methods

    public override void Clear()
    {
      foreach (var lineString in LineStrings)
      {
        lineString.Clear();
      }
      LineStrings.Clear();
    }

    public override int GetHashCode()
    {
      int hash = base.GetHashCode() ^ LineStrings.GetHashCode();
      return hash;
    }

    #endregion Public Methods
  }
}
