using System;
using System.Linq;
using Calvobex.GoogleMap.GeoData;

namespace Calvobex.GoogleMap.Geocodings
{
    /// <summary>
    /// This class defines the geocode result geometry.
    /// </summary>
    public class GeocoderGeometry
    {
        /// <summary>
        /// Unused backing fields; the auto-properties below hold the data.
        /// </summary>
        private LatLng location;
        private Nullable<EGeocoderLocationType> locationType;
        private LatLngBounds viewport;
        private LatLngBounds bounds;

        /// <summary>
        /// Gets or sets the geocoded latitude, longitude value.
        /// </summary>
        public LatLng Location { get; set; }

        /// <summary>
        /// Gets or sets the type of location returned.
        /// </summary>
        public Nullable<EGeocoderLocationType> LocationType { get; set; }

        /// <summary>
        /// Gets or sets the viewport suggested for displaying the geocoded result.
        /// </summary>
        public LatLngBounds Viewport { get; set; }


        /// <summary>
        /// Gets or sets the bounding box which can fully contain the returned result.
        /// </summary>
        /// <remarks>
        /// Given that the returned location can be a location within the bounds, we cannot guarantee that the bounds will
        /// always contain the exact viewport. Also, note that these bounds may not match the viewport and may be significantly
        /// larger than the viewport. For example, the long streets in New York (i.e. 41st Avenue) will likely return
        /// tiny viewports because regardless of the zoom level, you`ll always see the same thing; however, the bounds will be
        /// very large to include a significant portion of Queens.
        /// </remarks>
        public LatLngBounds Bounds { get; set; }


        /// <summary>
        /// Initializes a new instance of a <c>GeocoderGeometry</c> object.
        /// </summary>
        /// <param name="location">The geocoded latitude, longitude value.</param>
        /// <param name="locationType">The type of location returned.</param>
        /// <param name="viewport">The viewport suggested for displaying the geocoded result.</param>
        /// <param name="bounds">The bounding box which can fully contain the returned result.</param>
        /// <remarks>
        /// Given that the returned location can be a location within the bounds, we cannot guarantee that the bounds will
        /// always contain the exact viewport. Also, note that these bounds may not match the viewport and may be significantly
        /// larger than the viewport. For example, the long streets in New York (i.e. 41st Avenue) will likely return
        /// tiny viewports because regardless of the zoom level, you`ll always see the same thing; however, the bounds will be
        /// very large to include a significant portion of Queens.
        /// </remarks>
        public GeocoderGeometry(LatLng location, Nullable<EGeocoderLocationType> locationType, LatLngBounds viewport, LatLngBounds bounds = null)
        {
            // Bounds defaults to null because it is optional, while the other members are taken as
            // given, including null.
            this.Location = location;
            this.LocationType = locationType;
            this.Viewport = viewport;
            this.Bounds = bounds;
        }

        /// <summary>
        /// Initializes a new instance of a <c>GeocoderGeometry</c> object.
        /// </summary>
        /// <param name="json">The <c>string</c> to load from.</param>
        /// <param name="offset">The offset to load from.</param>
        internal GeocoderGeometry(String json, UInt32 offset)
        {
            String delimiter = Calvobex.GoogleMap.Web.DataSerializer.GetMemberDelimiter(offset);
            String[] members = Calvobex.GoogleMap.Web.DataSerializer.SplitMembers(json, delimiter);

            // Members are taken by fixed position: 0 location, 2 location type, 5 viewport, 6
            // bounds. Positions 1, 3 and 4 are skipped here. Each child object is parsed two
            // offset levels deeper so that its own delimiter differs from the one used at this
            // level.
            this.Location = members[0] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? new LatLng(members[0], offset + 2) : null;
            // The cast to a nullable enum is needed so that both branches of the conditional share
            // one type. An empty member gives null rather than the enum's default value.
            this.LocationType = members[2] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? Calvobex.GoogleMap.Web.DataSerializer.ReadEnum<EGeocoderLocationType>(members[2]) : (Nullable<EGeocoderLocationType>)null;
            this.Viewport = members[5] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? new LatLngBounds(members[5], offset + 2) : null;
            // Bounds may be empty in the payload even when a viewport is present, so it can be
            // null independently of Viewport.
            this.Bounds = members[6] != Calvobex.GoogleMap.Web.DataSerializer.EmptyValue ? new LatLngBounds(members[6], offset + 2) : null;
        }
    }
}
