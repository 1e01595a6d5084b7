using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Clusters;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    /// <summary>
    /// Represents the cluster collection of a 字符大头针 cluster layer
    /// </summary>
    public sealed class ClusterableCharPinClusterCollection
    {
        /// <summary>
        /// Gets the 字符大头针 layer that is associated with the cluster collection
        /// </summary>
        internal ClusterableCharPinLayer PinLayer { get; private set; }
        /// <summary>
        /// Gets the clusters in the collection
        /// </summary>
        internal List<Cluster> Clusters { get; private set; }
        /// <summary>
        /// The list starts empty, so until clusters are added Count is 0 and any index throws.
        /// </summary>
        internal ClusterableCharPinClusterCollection(ClusterableCharPinLayer layer)
        {
            PinLayer = layer;
            Clusters = new List<Cluster>();
        }
        /// <summary>
        /// Gets the cluster at the specified index
        /// </summary>
        /// <param name="i">The index where the cluster is stored in the collection</param>
        /// <returns>The cluster at the specified index</returns>
        public Cluster this[int i] => Clusters[i];
        /// <summary>
        /// Gets the number of clusters in the collection
        /// </summary>
        public int Count => Clusters.Count;
        /// <summary>
        /// Gets the display mode of the cluster at the specified index
        /// </summary>
        /// <param name="clusterIndex">The index where the cluster is located in the collection</param>
        /// <returns>The display mode of the cluster at the specified index</returns>
        public DisplayModeOption GetDisplayMode(int clusterIndex)
        {
            return Clusters[clusterIndex].DisplayMode;
        }
        /// <summary>
        /// Sets the display mode of the cluster at the specified index
        /// <para>设置指定位置的聚合的显示模式</para>
        /// </summary>
        /// <param name="clusterIndex">The index where the cluster is located in the collection</param>
        /// <param name="displayMode">The display mode</param>
        public async void SetDisplayModeAsync(int clusterIndex, DisplayModeOption displayMode)
        {
            // Only a visible cluster is restyled; for a hidden one the call does nothing, and the
            // stored display mode is left as it was.
            if (Clusters[clusterIndex].Visible)
            {
                // The icon size is looked up again for each call, so a different mode reuses the
                // cluster's current size option and changes only its color.
                var clusterSize = await CharPinClusterExtensions.GetCharClusterSizeOptionAsync(this, clusterIndex);
                var clusterDisplaySettings = PinLayer.GetClusterDisplaySettings(displayMode);
                var clusterColor = new ClusterColorEntry
                {
                    SizeOption = clusterSize,
                    Color = clusterDisplaySettings.GetClusterColor(clusterSize)
                };
                var clusterText = MarkerImageCache.GetSymbolImagePath(clusterColor);
                var size = ClusterSizeLookup.GetSizeFactor(clusterSize);
                // Width and height get the same size factor, cast to int, so the icon stays square
                // and any fraction is dropped.
                CharPinClusterExtensions.NotifyCharClusterStyleUpdated(this, clusterIndex, clusterText, (int)size, (int)size);

                // The mode is stored only after the style update has been sent, so it is not set
                // if fetching the size option throws first.
                Clusters[clusterIndex].DisplayMode = displayMode;
            }
        }
        internal void SetClusterVisible(int a, bool b)
        {
            CharPinClusterExtensions.NotifyCharClusterState(this, a, b);
        }
        internal void SetAllClustersVisible(bool a)
        {
            CharPinClusterExtensions.NotifyCharClusterFlagChanged(this, a);
        }
    }    
}
