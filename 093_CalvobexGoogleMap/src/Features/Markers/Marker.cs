using Calvobex.GoogleMap.DisplaySettings;
using System;

namespace Calvobex.GoogleMap.Features.Markers
{
    /// <summary>
    /// Represents marker drawn on GoogleMap object
    /// </summary>
    public abstract class Marker : PortableFeature
    {
        /// <summary>
        /// Latitude. Do not change pin's position after adding it to map. It won't make any difference.
        /// </summary>
        public double Lat { get; internal set; }

        /// <summary>
        /// Longitude. Do not change pin's position after adding it to map. It won't make any difference.
        /// </summary>
        public double Lng { get; internal set; }

        /// <summary>
        /// Description which will be shown in popup infowindow.
        /// </summary>
        public string Description { get; internal set; }

        /// <summary>
        /// Determines if Description property is shown in popup infowindow.
        /// </summary>
        public bool ShowDescription { get; internal set; }

        /// <summary>The id of the application the marker belongs to (compared by Equals).</summary>
        internal int AppId { get; set; }

        protected Marker(EFeatureType type, double lat, double lng, string description) : base(type)
        {
            Lat = lat;
            Lng = lng;

            // Null is stored as an empty string so that GetHashCode and ToString can use
            // Description without a null check; a null and an empty description therefore compare
            // equal.
            Description = string.IsNullOrEmpty(description) ? "" : description;
            // ShowDescription starts true even when the description is empty, so hiding the popup
            // depends on something other than this constructor.
            ShowDescription = true;
        }

        /// <summary>
        /// Checks whether this marker is the same (value equal) as other marker
        /// </summary>
        public override bool Equals(object obj)
        {
            // Coordinates are compared with exact double equality, so positions that differ only
            // by rounding make two markers unequal.
            return obj is Marker marker && AppId == marker.AppId && Lat == marker.Lat && Lng == marker.Lng && Description == marker.Description;
        }

        /// <summary>
        /// Internally used.
        /// </summary>
        public override int GetHashCode()
        {
            // The hash combines the same fields Equals compares, which keeps equal markers hashing
            // alike; XOR lets swapped equal Lat and Lng values cancel out.
            return AppId.GetHashCode() ^ Lat.GetHashCode() ^ Lng.GetHashCode() ^ Description.GetHashCode();
        }

        /// <summary>
        /// Debug purposes only.
        /// </summary>
        public override string ToString()
        {
            return "Type: " + Type + ", AppId: " + AppId + ", Lat: " + Lat + ", Lng: " + Lng + ", Description: " + Description;
        }
    }

    /// <summary>
    /// Represents Marker with text displayed inside.
    /// </summary>
    public abstract class TextMarker : Marker
    {
        /// <summary>
        /// Text to be displayed inside the marker.
        /// </summary>
        public string Text { get; internal set; }

        /// <summary>
        /// The base constructor runs first, so Description is already normalized when Text is set.
        /// </summary>
        protected TextMarker(EFeatureType type, double lat, double lng, string description, string text) : base (type, lat, lng, description)
        {
            // Null becomes an empty string, which lets GetHashCode call Text.GetHashCode safely
            // and makes null and empty text compare equal.
            Text = string.IsNullOrEmpty(text) ? "" : text;
        }

        /// <summary>
        /// Checks whether this text marker is the same (value equal) as other text marker
        /// </summary>
        public override bool Equals(object obj)
        {
            // Only AppId and Text are compared here, so two text markers with different
            // coordinates or descriptions count as equal; the base Marker comparison is not
            // called.
            return obj is TextMarker marker && AppId == marker.AppId && Text == marker.Text;
        }

        /// <summary>
        /// Internally used.
        /// </summary>
        public override int GetHashCode()
        {
            // This hash uses only AppId and Text, matching this class's Equals; adding fields to
            // one without the other would let equal markers hash apart.
            return AppId.GetHashCode() ^ Text.GetHashCode();
        }

        /// <summary>
        /// Debug purposes only.
        /// </summary>
        public override string ToString()
        {
            return base.ToString() + ", Text: " + Text;
        }
    }
}
