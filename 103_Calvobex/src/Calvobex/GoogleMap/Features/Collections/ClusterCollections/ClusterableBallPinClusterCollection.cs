/*
 * Holds the clusters of a clusterable ball-pin layer and lets callers read or change each
 * cluster's display mode by index. Changing a mode gets the cluster's size from
 * ClusterBallPinExtensions, takes the colour for that size from the layer's settings for the new
 * mode, resolves a cached image path and posts the new pin image and size. The list itself is
 * always accessed by index without bounds checks.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Drawing;

using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.Features.Clusters;

namespace Calvobex.GoogleMap.Features.Collections.ClusterCollections
{
    public sealed class ClusterableBallPinClusterCollection
    {
        #region プロパティの定義
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableBallPinLayer ballPinLayer = null;
        internal ClusterableBallPinLayer BallPinLayer
        {
            get { return this.ballPinLayer; }
            private set { this.ballPinLayer = value; }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<Cluster> clusters = null;
        internal List<Cluster> Clusters
        {
            get { return this.clusters; }
            private set { this.clusters = value; }
        }
        #endregion

        /// <summary>
        /// Starts with an empty list, so any index used before clusters are added throws.
        /// </summary>
        internal ClusterableBallPinClusterCollection(ClusterableBallPinLayer list)
        {
            this.Clusters = new List<Cluster>();
            this.BallPinLayer = list;
        }

        /// <summary>
        /// インデックスを指定して Cluster クラスのインスタンスを取得します。
        /// </summary>
        /// <param name="i">取得する Cluster クラスのインスタンスのインデックス</param>
        /// <returns>Cluster クラスのインスタンス</returns>
        #region [インデクサ]
        public Cluster this[int i]
        {
            get { return this.Clusters[i]; }
        }
        #endregion

        /// <summary>
        /// クラスター化範囲を指定して、クラスターの表示状態を取得します。
        /// </summary>
        /// <param name="clusterIndex">クラスター化範囲のインデックス</param>
        public DisplayModeOption GetDisplayMode(int clusterIndex)
        {
            return this.Clusters[clusterIndex].DisplayMode;
        }

        /// <summary>
        /// クラスター化範囲と表示状態を指定して、クラスター化範囲内のポイントピン表示状態を設定します。
        /// </summary>
        /// <param name="clusterIndex">クラスター化範囲のインデックス</param>
        /// <param name="displayMode">表示状態</param>
        public async void SetDisplayModeAsync(int clusterIndex, DisplayModeOption displayMode)
        {
            var displayed = this.Clusters[clusterIndex].Visible;

            // A hidden cluster is skipped entirely, so its stored DisplayMode keeps the old value.
            if (displayed == true)
            {
                // The method returns to its caller at this await, because it is async void and
                // cannot be awaited.
                ClusterSizeOption clusterSize = await ClusterBallPinExtensions.GetClusterSizeAsync(this, clusterIndex);
                ClusterDisplaySettings settings = this.BallPinLayer.GetClusterSettings(displayMode);
                ClusterColorEntry entry = new ClusterColorEntry();
                entry.SizeOption = clusterSize;
                // The colour comes from the settings for the requested mode, not the current one.
                entry.Color = settings.GetClusterColor(clusterSize);
                string imagePath = MarkerImageCache.GetSymbolImagePath(entry);
                double size = ClusterSizeLookup.GetSizeFactor(clusterSize);
                // The size factor is truncated to int for both width and height, so 2.7 gives 2 by
                // 2.
                ClusterBallPinExtensions.PostBallPinUpdate(this, clusterIndex, imagePath, (int)size, (int)size);
                // The mode is stored only after the update has been posted.
                this.Clusters[clusterIndex].DisplayMode = displayMode;
            }
        }

        /// <summary>
        /// クラスター化範囲と設定値を指定して、クラスター化範囲内のポイントピンのオプションを設定します。
        /// </summary>
        /// <param name="clusterIndex">クラスター化範囲のインデックス</param>
        /// <param name="colored">設定値</param>
        internal void RefreshCluster(int clusterIndex, bool colored)
        {
            // Unlike SetDisplayModeAsync, this does not check whether the cluster is visible.
            ClusterBallPinExtensions.PostBallPinOption(this, clusterIndex, colored);
        }
    }
}
