/*
 * Holds a latitude and longitude as doubles with value equality: Equals compares both fields
 * exactly, GetHashCode XORs their hashes so equal points hash alike, and ToString renders the pair
 * as LatLng{lat, lng}.
 */
namespace Calvobex.GoogleMap.GeoData
{
    /// <summary>
    /// 描述经纬度的类
    /// </summary>
    public class LatLng
    {
        /// <summary>
        /// 纬度
        /// </summary>
        public double Lat { get; set; }

        /// <summary>
        /// 经度
        /// </summary>
        public double Lng { get; set; }

        public LatLng() { }

        public LatLng(double lat, double lng)
        {
            this.Lat = lat;
            this.Lng = lng;
        }

        /// <summary>
        /// 拷贝构造函数
        /// </summary>
        /// <param name="latLng"></param>
        public LatLng(LatLng latLng)
        {
            // The argument is read directly, so passing null throws a NullReferenceException.
            this.Lat = latLng.Lat;
            this.Lng = latLng.Lng;
        }

        public override bool Equals(object obj)
        {
            LatLng other = obj as LatLng;
            // Exact double == is used, so values that differ only by rounding are unequal.
            return other != null && Lat == other.Lat && Lng == other.Lng;
        }

        public override int GetHashCode()
        {
            // With XOR, swapped coordinates hash the same: (1, 2) and (2, 1) give equal hashes.
            return Lat.GetHashCode() ^ Lng.GetHashCode();
        }

        public override string ToString()
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            sb.Append("LatLng{");
            sb.Append("");
            sb.Append(Lat);
            sb.Append(", ");
            sb.Append("");
            sb.Append(Lng);
            sb.Append("}");
            return sb.ToString();
        }
    }
}
