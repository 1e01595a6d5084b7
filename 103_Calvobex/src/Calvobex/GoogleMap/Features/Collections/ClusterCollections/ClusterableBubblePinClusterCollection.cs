/*
 * Holds the clusters built for one clusterable bubble pin layer and lets callers read them by
 * index and change how each is drawn. Each method that changes a marker first calls VerifyAccess
 * on the layer's source, then hands the work to ClusterBubblePinExtensions, which posts the
 * change. Setting a display mode awaits the cluster's size class, derives a color, an image path
 * and a pixel size from it, and only then records the new mode.
 */
using System.Diagnostics;
using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Clusters;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    public sealed class ClusterableBubblePinClusterCollection
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableBubblePinLayer pinLayer;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Cluster> clusters;

        internal ClusterableBubblePinLayer PinLayer { get => pinLayer; private set => pinLayer = value; }
        internal List<Cluster> Clusters { get => clusters; private set => clusters = value; }

        internal ClusterableBubblePinClusterCollection(ClusterableBubblePinLayer layer)
        {
            PinLayer = layer;
            Clusters = new List<Cluster>();
        }

        /// <summary>
        /// Reads straight from the list, so an index outside 0 to Count-1 throws
        /// ArgumentOutOfRangeException, and no access check is made here.
        /// </summary>
        public Cluster this[int i] { get { return Clusters[i]; } }
        public int Count { get { return Clusters.Count; } }

        public DisplayModeOption GetDisplayMode(int clusterIndex)
        {
            DisplayModeOption displayMode = Clusters[clusterIndex].DisplayMode;
            ((FeatureLayer)PinLayer).Source.VerifyAccess();
            return displayMode;
        }

        /// <summary>
        /// Sets the display mode for the specified cluster by index.
        /// </summary>
        /// <param name="clusterIndex"></param>
        /// <param name="displayMode"></param>
        public async void SetDisplayModeAsync(int clusterIndex, DisplayModeOption displayMode)
        {
            ((FeatureLayer)PinLayer).Source.VerifyAccess();
            // A hidden cluster is left untouched: its stored mode is not changed and no update is
            // posted.
            if (!Clusters[clusterIndex].Visible)
            {
                return;
            }

            // Because the method is async void, callers cannot await it or catch its exceptions,
            // and code that runs before this await completes still sees the old display mode.
            ClusterSizeOption sizeOption = await ClusterBubblePinExtensions.GetBubbleClusterSizeAsync(this, clusterIndex);
            ClusterDisplaySettings settings = PinLayer.GetClusterSettings(displayMode);
            ClusterColorEntry colorEntry = new ClusterColorEntry
            {
                SizeOption = sizeOption,
                Color = settings.GetClusterColor(sizeOption)
            };
            string pinUrl = MarkerImageCache.GetSymbolImagePath(colorEntry);
            // The size factor is truncated to an int and used as both width and height, so a
            // factor of 32.7 gives a 32 by 32 pin.
            double size = ClusterSizeLookup.GetSizeFactor(sizeOption);
            Clusters[clusterIndex].DisplayMode = displayMode;
            ClusterBubblePinExtensions.PostBubblePinUpdate(this, clusterIndex, pinUrl, (int)size, (int)size);
        }

        internal void RefreshClusterMarker(int clusterIndex, bool colorize)
        {
            ((FeatureLayer)PinLayer).Source.VerifyAccess();
            ClusterBubblePinExtensions.PostBubblePinOption(this, clusterIndex, colorize);
        }

        internal void RefreshAllMarkers(bool colorize)
        {
            ((FeatureLayer)PinLayer).Source.VerifyAccess();
            ClusterBubblePinExtensions.PostBubblePinFlag(this, colorize);
        }

        internal void UpdateVisibility(bool visible)
        {
            ((FeatureLayer)PinLayer).Source.VerifyAccess();
            ClusterBubblePinExtensions.PostBubblePinToggle(this, visible);
        }
    }
}
