/*
 * Holds the drawing options for a KML layer as plain get/set properties with no checks on the
 * values. The parameterless constructor enables clicking and screen overlays by default, while the
 * other constructor takes every value from the caller.
 */
namespace Calvobex.GoogleMap.Kml
{
    public class KmlLayerOptions
    {
        private bool clickable;

        private bool screenOverlays;

        private bool preserveViewport;

        private int zIndex;
        public bool Clickable
        {
            get
            {
                return this.clickable;
            }

            set
            {
                this.clickable = value;
            }
        }
        public bool PreserveViewport
        {
            get
            {
                return this.preserveViewport;
            }

            set
            {
                this.preserveViewport = value;
            }
        }
        public bool ScreenOverlays
        {
            get
            {
                return this.screenOverlays;
            }

            set
            {
                this.screenOverlays = value;
            }
        }
        public int ZIndex
        {
            get
            {
                return this.zIndex;
            }

            set
            {
                this.zIndex = value;
            }
        }
        /// <summary>
        /// Parameters that influence the way the KmlLayer is drawn.  
        /// </summary>
        public KmlLayerOptions()
        {
            // Only Clickable and ScreenOverlays are set here, so PreserveViewport keeps the
            // language default false and ZIndex keeps 0.
            this.Clickable = true;
            this.ScreenOverlays = true;
        }

        /// <summary>
        /// Parameters that influence the way the KmlLayer is drawn.  
        /// </summary>
        public KmlLayerOptions(bool clickable, bool preserveViewport, bool screenOverlays, int zIndex)
        {
            // Each argument goes through its setter, which stores it unchanged, so any int,
            // including a negative ZIndex, is kept exactly as passed.
            this.Clickable = clickable;
            this.PreserveViewport = preserveViewport;
            this.ScreenOverlays = screenOverlays;
            this.ZIndex = zIndex;
        }
    }
}
