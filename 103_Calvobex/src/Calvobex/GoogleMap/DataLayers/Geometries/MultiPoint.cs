/*
 * Groups Point geometries as one MultiPoint geometry. Clear clears each point before emptying the
 * list, and a null list passed to the constructor becomes an empty one.
 */
using System.Collections.Generic;

namespace Calvobex.GoogleMap.DataLayers.Geometries
{
  public class MultiPoint : Geometry
  {
    public List<Point> Points { get; private set; }
    public MultiPoint(List<Point> points) : base(GeometryTypeOption.MultiPoint)
    {
      this.Points = points ?? new List<Point>();
    }

    #region Public Methods

    public override void Clear()
    {
      foreach (var point in Points)
      {
        point.Clear();
      }
      Points.Clear();
    }
    public override int GetHashCode()
    {
      int hash = base.GetHashCode() ^ Points.GetHashCode();
      return hash;
    }

    #endregion Public Methods
  }
}
