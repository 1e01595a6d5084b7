/*
 * A text search limited to a LatLngBounds. The query and preferred result culture go to
 * TextSearchRequest, and the bounds go through the Bounds property. Validate is not overridden
 * here, so the base check applies.
 */
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Cultures;

namespace Calvobex.GoogleMap.Places
{
    public class TextSearchFromBoundsRequest : TextSearchRequest
    {
        private LatLngBounds bounds;

        public LatLngBounds Bounds
        {
            get => (LatLngBounds)ojgsz.clpts(5570724, null, this, null);
            set => ojgsz.clpts(5570712, null, this, new object[] { value });
        }

        public TextSearchFromBoundsRequest(
          LatLngBounds bounds,
          string query,
          ECultureType? preferredCultureInResults = null)
          : base(query, preferredCultureInResults)
        {
            this.Bounds = bounds;
        }

        /// <summary>
        /// Serialization at the given nesting level goes to ojgsz.clpts, with the level boxed in a
        /// one-element array.
        /// </summary>
        internal override string ToScriptObject(uint level) =>
          (string)ojgsz.clpts(5570680, null, this, new object[] { level });
    }
}
