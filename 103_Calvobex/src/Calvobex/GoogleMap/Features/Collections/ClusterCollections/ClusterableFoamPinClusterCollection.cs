/*
 * Holds the clusters of a clusterable foam pin layer and pushes cluster flag, visibility and
 * display changes through ClusterPinExtensions. After each change it makes the same call on the
 * layer's Source. The display-mode path first reads the cluster's size option asynchronously, then
 * builds the color, symbol image path and size it sends.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Clusters;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    public sealed class ClusterableFoamPinClusterCollection
    {
        internal ClusterableFoamPinLayer PinLayer { get; private set; }
        internal List<Cluster> Clusters { get; private set; }

        internal ClusterableFoamPinClusterCollection(ClusterableFoamPinLayer foamPinLayer)
        {
            this.PinLayer = foamPinLayer;
            // Clusters starts empty, so the indexer throws ArgumentOutOfRangeException until
            // clusters are added.
            this.Clusters = new List<Cluster>();
        }

        public Cluster this[int i]
        {
            get
            {
                return this.Clusters[i];
            }
        }
 
        internal void ApplyDisplaySettings(int i, bool value)
        {
            ClusterPinExtensions.SendClusterFlag(this, i, value);
           ((FeatureLayer)this.PinLayer).Source.__n623637d92e95be33ac4839d6();
        }

        internal void ApplyDisplaySettings(bool value)
        {
            ClusterPinExtensions.SendClusterVisibility(this, value);
            ((FeatureLayer)this.PinLayer).Source.__n623637d92e95be33ac4839d6();
        }

        /// <summary>
        /// Only a visible cluster gets the new mode; for a hidden one DisplayMode stays unchanged
        /// and only the Source call runs.
        /// </summary>
        internal async void UpdateDisplayMode(int i, DisplayModeOption newMode)
        {
            if (this.Clusters[i].Visible == true)
            {
                // The size option is awaited before DisplayMode is set, so the mode changes only
                // after this lookup completes.
                var twoPartnSizePair = await ClusterPinExtensions.GetClusterSizeOptionAsync(this, i);
                this.Clusters[i].DisplayMode = newMode;
                var clusterSetting = this.PinLayer.SetClusterSettings(newMode);
                var clusterFoamPinColor = new ClusterColorEntry() { SizeOption = twoPartnSizePair, Color = clusterSetting.GetClusterColor(twoPartnSizePair) };
                var labelString = MarkerImageCache.GetSymbolImagePath(clusterFoamPinColor);
                var fontsize = ClusterSizeLookup.GetSizeFactor(twoPartnSizePair);
                // The size factor, truncated to int, is passed as both size arguments.
                ClusterPinExtensions.SendClusterDisplay(this, i, labelString, (int)fontsize, (int)fontsize);
            }
            else
            {
                ((FeatureLayer)this.PinLayer).Source.__n623637d92e95be33ac4839d6();
            }
        }
    }
}
