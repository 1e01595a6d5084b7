/*
 * Keeps the clusters of one clusterable icon layer in a list and turns display-mode and visibility
 * requests for them into calls to IconClusterExtensions. SetDisplayMode reads the layer's display
 * settings for the requested mode, picks a color and image for the cluster's size, records the
 * mode on the cluster and sends the icon. The layer is fixed at construction and the list starts
 * empty.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Clusters;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.CompilerServices;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    public sealed class ClusterableIconClusterCollection
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableIconLayer _layer;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Cluster> _clusterList;

        internal ClusterableIconLayer Layer
        {
            get => _layer;
            private set => _layer = value;
        }

        internal List<Cluster> Clusters
        {
            get => _clusterList;
            private set => _clusterList = value;
        }

        internal ClusterableIconClusterCollection(ClusterableIconLayer layer)
        {
            Layer = layer;
            Clusters = new List<Cluster>();
        }

        /// <summary>
        /// Indexes the list directly, so an index outside 0 to Count-1 throws.
        /// </summary>
        public Cluster this[int i] => Clusters[i];

        public int Count => Clusters.Count;

        /// <summary>
        /// Runs as async void, so callers return before the size lookup completes, and the
        /// cluster's DisplayMode is stored only after that await, just before the icon is sent. A
        /// cluster that is not visible is skipped entirely and keeps its old mode.
        /// </summary>
        internal async void SetDisplayMode(
            int clusterIndex,
            DisplayModeOption displayMode
            )
        {
            if (!Clusters[clusterIndex].Visible)
                return;
            var clusterSize =
                await IconClusterExtensions.GetIconSizeOptionAsync(this, clusterIndex);
            var displaySettings =
                Layer.GetClusterDisplaySettings(displayMode);
            var clusterColor = new ClusterColorEntry
            {
                SizeOption = clusterSize,
                Color = displaySettings.GetClusterColor(clusterSize)
            };
            var clusterImagePath = MarkerImageCache.GetSymbolImagePath(clusterColor);
            // The size factor is cast to int for both width and height, so the icon is square and
            // any fraction is dropped.
            var clusterIconSize =
                ClusterSizeLookup.GetSizeFactor(clusterSize);
            Clusters[clusterIndex].DisplayMode = displayMode;
            IconClusterExtensions.SendIconClusterDisplay(
                this, clusterIndex,
                clusterImagePath, (int)clusterIconSize, (int)clusterIconSize);
        }

        internal void SetClusterVisible(
            int clusterIndex,
            bool visible
            )
        {
            // Only forwards the flag, and nothing in this collection changes.
            IconClusterExtensions.SendIconClusterFlag(this, clusterIndex, visible);
        }

        internal void ApplyVisibility(
            bool visible
            )
        {
            IconClusterExtensions.SendIconClusterEnabled(this, visible);
        }

        public DisplayModeOption GetDisplayMode(int clusterIndex)
            => Clusters[clusterIndex].DisplayMode;
    }
}
