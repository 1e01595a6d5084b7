using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.Features.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    /// <summary>
    /// A feature collection containing Cluster objects which hold no direct information themselves but hold triggers information about which cluster property methods to call affecting all affiliated Marker objects of the Cluster.
    /// With the geo coordinate of the cluster object defining the visual infowindow position.
    /// </summary>
    public sealed class ClusterableTextPinClusterCollection : IEnumerable<Cluster>
    {
        #region Elements

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableTextPinLayer layer;
        /// <summary>
        /// The ClusterableTextPinLayer assigned to the collection.
        /// </summary>
        internal ClusterableTextPinLayer Layer
        {
            get
            {
                return this.layer;
            }
            private set
            {
                this.layer = value;
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Cluster> clusters;
        /// <summary>
        /// The Cluster objects held by the collection.
        /// </summary>
        internal List<Cluster> Clusters
        {
            get
            {
                return this.clusters;
            }
            private set
            {
                this.clusters = value;
            }
        }

        #endregion

        #region Main Functions

        internal ClusterableTextPinClusterCollection(ClusterableTextPinLayer layer)
        {
            this.Layer = layer;
            // Starts empty; an index passed to the indexer or to SetDisplayModeAsync must lie
            // within the current count, or List throws ArgumentOutOfRangeException.
            this.Clusters = new List<Cluster>();

        }

        #endregion

        #region Accessing Functions

        /// <summary>
        /// Gets the Cluster item at the specified index.
        /// </summary>
        public Cluster this[int i]
        {
            get
            {
                return this.Clusters[i];

            }
        }
        #endregion

        #region Updaters

        /// <summary>
        /// Sets the display mode of a cluster asynchronously.
        /// </summary>
        public async void SetDisplayModeAsync(int clusterIndex, DisplayModeOption displayMode)
        {
            ((FeatureLayer)this.Layer).Source.EnsureReady();
            // A cluster with no marker indices is not rendered, so no size request or style change
            // is sent for it; the display mode also stays unchanged.
            if (!this.Clusters[clusterIndex].Visible) { return; }

            // Awaited before any state changes, so the stored display mode and the sent style both
            // follow the size returned here. As an async void method, an exception after this
            // point cannot be caught by the caller.
            ClusterSizeOption size = await ClusterableTextPinExtensions.RequestTextClusterSize(this, clusterIndex);

            ClusterDisplaySettings settings = this.Layer.ClusterDisplaySettings(displayMode);

            // The image path is looked up by size option and colour together, so two sizes with
            // the same colour can still give different symbol images.
            ClusterColorEntry colorEntry = new ClusterColorEntry();
            colorEntry.SizeOption = size;
            colorEntry.Color = settings.GetClusterColor(size);
            string imagePath = MarkerImageCache.GetSymbolImagePath(colorEntry);
            double scaledSize = ClusterSizeLookup.GetSizeFactor(size);

            // Recorded only after the colour, image path and size factor are all resolved, so a
            // failure in those lookups leaves the previous display mode in place.
            this.Clusters[clusterIndex].DisplayMode = displayMode;

            // The size factor is truncated toward zero and used for both width and height, so the
            // symbol is always square; a factor of 1.9 gives 1 by 1.
            ClusterableTextPinExtensions.SendTextClusterStyleChange(this, clusterIndex, imagePath, (int)scaledSize, (int)scaledSize);
        }

        internal void ApplyClusterVisibility(bool visible)
        {
            ((FeatureLayer)this.Layer).Source.EnsureReady();
            // Toggles the clusters themselves; the separate pin toggle below covers their markers,
            // and each readies the layer source before sending.
            ClusterableTextPinExtensions.SendTextClusterFlag(this, visible);
        }
        internal void ApplyPinVisibility(bool visible)
        {
            ((FeatureLayer)this.Layer).Source.EnsureReady();
            ClusterableTextPinExtensions.SendTextClusterToggle(this, visible);
        }

        #endregion

        #region Interfaces

        IEnumerator<Cluster> IEnumerable<Cluster>.GetEnumerator()
        {
            // Enumerates the live list, so adding or removing clusters during enumeration throws
            // InvalidOperationException.
            return this.Clusters.GetEnumerator();
        }


        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.Clusters.GetEnumerator();
        }

        #endregion
    }

}
