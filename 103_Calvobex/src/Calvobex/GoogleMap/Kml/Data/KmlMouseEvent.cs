/*
 * Describes a mouse event on a KML layer: the feature data, the geographic position and a GSize
 * pixel offset. All three are settable properties over debugger-hidden fields.
 */
namespace Calvobex.GoogleMap.Kml.Data
{
    using Calvobex.GoogleMap.GeoData;
    using Mapping.GoogleMap.GoogleData;
    using System.Diagnostics;

    public class KmlMouseEvent
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private KmlFeatureData featureData;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private LatLng latLng;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private GSize pixelOffset;
        public KmlFeatureData FeatureData { get => featureData; set => featureData = value; }
        public LatLng LatLng { get => latLng; set => latLng = value; }
        public GSize PixelOffset { get => pixelOffset; set => pixelOffset = value; }
    }
}
