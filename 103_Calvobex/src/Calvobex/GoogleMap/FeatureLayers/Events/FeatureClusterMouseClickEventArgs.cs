/*
 * Event data for a mouse click on a feature cluster. The constructor stores the layer id, the
 * cluster index, the indices of the cluster's features, and the mouse point both as a PointF and
 * as a LatLng, without any checks. All properties stay settable afterwards.
 */
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureClusterのマウスクリックイベント引数クラス
    /// </summary>
    public class FeatureClusterMouseClickEventArgs : EventArgs
    {
        // FIELD ========================================

        /// <summary>
        /// FeatureLayerのレイヤーID
        /// </summary>
        public string LayerId { get; set; }

        /// <summary>
        /// FeatureClusterのインデックス
        /// </summary>
        public int FeatureClusterIndex { get; set; }

        /// <summary>
        /// FeatureClusterに含まれるFeatureのインデックス一覧
        /// </summary>
        public List<int> FeatureIndexList { get; set; }

        /// <summary>
        /// マウス座標: 余白含むマップの左上位置を原点とした位置
        /// </summary>
        public PointF Position { get; set; }

        /// <summary>
        /// マウス座標: 地理座標
        /// </summary>
        public LatLng Location { get; set; }

        // METHOD =======================================

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public FeatureClusterMouseClickEventArgs(string layerId, int featureClusterIndex, List<int> featureIndexList, PointF position, LatLng location)
        {
            // A null or empty layer id is kept as given, because nothing here checks it.
            this.LayerId = layerId;
            this.FeatureClusterIndex = featureClusterIndex;
            // The caller's list object itself is kept, not a copy, so later changes to that list
            // show through this property.
            this.FeatureIndexList = featureIndexList;
            // Position and Location describe the same mouse point in two systems, and neither is
            // computed from the other here.
            this.Position = position;
            this.Location = location;
        }
    }
}
