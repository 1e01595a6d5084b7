/*
 * A text search centred on a LatLng with a radius; the query and culture go to TextSearchRequest.
 * Both Validate and ToScriptObject are overridden, and each hands its work to ojgsz.clpts.
 */
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    public class TextSearchFromLocationRadiusRequest : TextSearchRequest
    {
        private LatLng location;

        private double radius;

        public LatLng Location
        {
            get => (LatLng)ojgsz.clpts(5572581, null, this, null);
            set => ojgsz.clpts(5572571, null, this, new object[] { value });
        }

        public double Radius
        {
            get => (double)ojgsz.clpts(5571823, null, this, null);
            set => ojgsz.clpts(5585021, null, this, new object[] { value });
        }

        /// <summary>
        /// Location and radius are stored here without any check.
        /// </summary>
        public TextSearchFromLocationRadiusRequest(
          LatLng loation,
          double radius,
          string query,
          ECultureType? preferredCultureInResults = null)
          : base(query, preferredCultureInResults)
        {
            this.Location = loation;
            this.Radius = radius;
        }

        /// <summary>
        /// Replaces the inherited Validate; this body does not call base.Validate itself.
        /// </summary>
        public override void Validate()
        {
            ojgsz.clpts(5579942, null, this, null);
        }

        internal override string ToScriptObject(uint level) =>
          (string)ojgsz.clpts(5585221, null, this, new object[] { level });
    }
}
