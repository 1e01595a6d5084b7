/*
 * Holds a place's location and viewport. It is built either from values or by parsing one
 * delimited member string, in which slot 0 is the location and slot 2 the viewport. Each slot is
 * passed to the parser of its own type, LatLng or LatLngBounds.
 */
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Places
{
    public class PlaceGeometry
    {
        private LatLng _location;
        private LatLngBounds _viewport;

        public LatLng Location
        {
            get { return _location; }
            set { _location = value; }
        }

        public LatLngBounds Viewport
        {
            get { return _viewport; }
            set { _viewport = value; }
        }

        public PlaceGeometry(LatLng location, LatLngBounds viewport)
        {
            Location = location;
            Viewport = viewport;
        }

        /// <summary>
        /// Reads slots 0 and 2 of the decoded response, using the key derived from level. Slots
        /// equal to ReplyConvert.Empty become null.
        /// </summary>
        internal PlaceGeometry(string source, uint level)
        {
            string key = ReplyConvert.GetMemberDelimiter(level);
            // SplitMembers must yield at least three parts. A shorter array makes the read of slot
            // 2 throw IndexOutOfRangeException.
            string[] parts = ReplyConvert.SplitMembers(source, key);

            Location = (parts[0] == ReplyConvert.Empty) ? null : new LatLng(parts[0]);

            Viewport = (parts[2] == ReplyConvert.Empty) ? null : new LatLngBounds(parts[2]);
        }
    }
}
