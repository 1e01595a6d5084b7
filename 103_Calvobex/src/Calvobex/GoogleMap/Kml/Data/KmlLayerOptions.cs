/*
 * Carries the display options for a KML layer, with defaults set by the parameterless constructor.
 * The copy constructor falls back to those same defaults when given null, and otherwise passes the
 * copying to KmlLayerHelpers.CopyFrom.
 */
namespace Calvobex.GoogleMap.Kml.Data
{
    using System.Diagnostics;

    public class KmlLayerOptions
    {
        /// <summary>
        /// Hidden from the debugger like the other fields; the properties below expose them.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool clickable;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool preserveViewport;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool screenOverlays;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private int zIndex;

        public KmlLayerOptions()
        {
            this.Clickable = true;
            this.PreserveViewport = false;
            this.ScreenOverlays = true;
            this.ZIndex = 0;
        }

        public KmlLayerOptions(KmlLayerOptions other)
        {
            // A null source gives the same values as the parameterless constructor: clickable,
            // screen overlays shown, viewport not preserved, z-index 0.
            if (other == null)
            {
                this.ZIndex = 0;
                this.PreserveViewport = false;
                this.Clickable = true;
                this.ScreenOverlays = true;
                return;
            }
            KmlLayerHelpers.CopyFrom(this, other);
        }

        public bool Clickable { get => clickable; set => clickable = value; }
        public bool PreserveViewport { get => preserveViewport; set => preserveViewport = value; }
        public bool ScreenOverlays { get => screenOverlays; set => screenOverlays = value; }
        public int ZIndex { get => zIndex; set => zIndex = value; }
    }
}
