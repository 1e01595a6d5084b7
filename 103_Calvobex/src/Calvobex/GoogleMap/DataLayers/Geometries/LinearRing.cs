/*
 * An ordered list of LatLng points that can be emptied in place and compared by content.
 */
using Calvobex.GoogleMap.GeoData;
using System.Collections.Generic;
using System.Linq;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
  public class LinearRing
  {
    public List<LatLng> LatLngs { get; private set; } // LatLng (Lat,Lng) list

    public LinearRing()
    {
      LatLngs = new List<LatLng>();
    }

    public LinearRing(List<LatLng> latLngs)
    {
      LatLngs = latLngs ?? new List<LatLng>();
    }

    #region Public Methods

    public void Clear()
    {
      LatLngs.Clear();
    }

    public override bool Equals(object obj)
    {
      LinearRing lr = obj as LinearRing;
      var equal = lr is null ? false : true;
      // Equal only when the other object is a LinearRing with the same points in the same order,
      // compared with each LatLng's Equals.
      return equal && this.LatLngs.SequenceEqual(lr.LatLngs);
    }

    public override int GetHashCode()
    {
      int hash = LatLngs.GetHashCode();
      return hash;
    }

    #endregion Public Methods
  }
}
