namespace Calvobex.GoogleMap.GeoData
{
    /// <summary>
    /// 矩形区域的类
    /// </summary>
    public class LatLngBounds
    {
        /// <summary>
        /// 左下角坐标
        /// </summary>
        public LatLng SwLatLng { get; private set; }

        /// <summary>
        /// 右上角坐标
        /// </summary>
        public LatLng NeLatLng { get; private set; }

        /// <summary>
        /// 矩形区域构造函数
        /// </summary>
        /// <param name="swLat">矩形区域左下角纬度</param>
        /// <param name="swLng">矩形区域左下角经度</param>
        /// <param name="neLat">矩形区域右上角纬度</param>
        /// <param name="neLng">矩形区域右上角经度</param>
        public LatLngBounds(double swLat, double swLng, double neLat, double neLng)
        {
            SwLatLng = new LatLng(swLat, swLng);
            NeLatLng = new LatLng(neLat, neLng);
        }

        /// <summary>
        /// 拷贝构造函数
        /// </summary>
        /// <param name="latLngBounds"></param>
        public LatLngBounds(LatLngBounds latLngBounds)
        {
            SwLatLng = new LatLng(latLngBounds.SwLatLng);
            NeLatLng = new LatLng(latLngBounds.NeLatLng);
        }

        public override int GetHashCode()
        {
            int hashCode = SwLatLng.GetHashCode() ^ NeLatLng.GetHashCode();
            return hashCode;
        }
    }
}
