using static Calvobex.HelperFunctionsData.InternalHelperFunctions;

namespace Calvobex.GoogleMap.Kml
{
    /// <summary>
    /// Details of a mouse event on a KML layer; any member may be null when the serialized form
    /// marks it absent.
    /// </summary>
    public class KmlMouseEvent
    {
        private KmlFeatureData featureData;

        private GeoData.LatLng latLng;

        private GoogleData.GSize pixelOffset;
        public KmlFeatureData FeatureData
        {
            get
            {
                return this.featureData;
            }

            set
            {
                this.featureData = value;
            }
        }
        public GeoData.LatLng LatLng
        {
            get
            {
                return this.latLng;
            }

            set
            {
                this.latLng = value;
            }
        }
        public GoogleData.GSize PixelOffset
        {
            get
            {
                return this.pixelOffset;
            }

            set
            {
                this.pixelOffset = value;
            }
        }
        /// <summary>
        /// Information about a mouse event in a KML layer.
        /// </summary>
        /// <param name="featureData">Optional if there are no features.</param>
        /// <param name="latLng">The position clicked or hovered upon.</param>
        /// <param name="pixelOffset">Contains the x and y position on the screen (pixels) of the mouse event.</param>
        public KmlMouseEvent(KmlFeatureData featureData, GeoData.LatLng latLng, GoogleData.GSize pixelOffset)
        {
            this.FeatureData = featureData;
            this.LatLng = latLng;
            this.PixelOffset = pixelOffset;
        }
        /// <summary>
        /// Rebuilds the event from a serialized string split on the separator for the given depth.
        /// </summary>
        internal KmlMouseEvent(string data, uint depth)
        {
            var separator = GetSeparator(depth);
            var fields = SplitFields(data, separator);
            // Feature data is nested one level deeper, so it is parsed with a larger depth to
            // split on a separator of its own.
            this.FeatureData = (fields[IndexTable.Get(0)] == NullValue) ? null : new KmlFeatureData(fields[IndexTable.Get(0)], depth + (uint)IndexTable.Get(2));
            // The position and pixel offset are parsed by their own types from the raw field; the
            // null marker leaves them null rather than building an empty value.
            this.LatLng = (fields[IndexTable.Get(2)] == NullValue) ? null : new GeoData.LatLng(fields[IndexTable.Get(2)]);
            this.PixelOffset = (fields[IndexTable.Get(5)] == NullValue) ? null : new GoogleData.GSize(fields[IndexTable.Get(5)]);
        }
    }
}
