/*
 * Wraps an ordered list of LatLng points as a path; Equals treats two paths as equal when their
 * points match in order, using LatLng.Equals on each pair.
 */
namespace Calvobex.GoogleMap.GeoData
{
    /// <summary>
    /// 由经纬度列表组成的路径
    /// </summary>
    public class Path
    {
        /// <summary>
        /// 描述路径的点集
        /// </summary>
        public System.Collections.Generic.List<LatLng> LatLngs { get; private set; }

        public Path()
        {
            LatLngs = new System.Collections.Generic.List<LatLng>();
        }

        public Path(System.Collections.Generic.List<LatLng> latLngs)
        {
            // The given list is kept, not copied, so the caller's later changes show in the path;
            // null becomes an empty list.
            LatLngs = latLngs ?? new System.Collections.Generic.List<LatLng>();
        }

        public void Clear()
        {
            // This empties the stored list, including a list passed to the constructor.
            LatLngs.Clear();
        }

        public override bool Equals(object obj)
        {
            Path other = obj as Path;
            return other != null && System.Linq.Enumerable.SequenceEqual(LatLngs, other.LatLngs);
        }

        /// <summary>
        /// 计算路径的hash值
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            return LatLngs.GetHashCode();
        }
    }
}
