using Calvobex.GoogleMap;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Collections.Generic;
using System.Drawing;




namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureLayer内のフィーチャクラスタがマウスオーバーされたときのイベント
    /// </summary>
    public class FeatureClusterMouseEventArgs : EventArgs
    {
        /// <summary>
        /// クラスタが属するフィーチャレイヤID
        /// </summary>
        public string LayerId { get; set; }
        /// <summary>
        /// このクラスタのフィーチャクラスタindex
        /// </summary>
        public int FeatureClusterIndex { get; set; }
        /// <summary>
        /// このクラスタが含むフィーチャのフィーチャindex
        /// </summary>
        public List<int> FeatureIndexList { get; set; }
        /// <summary>
        /// マウスの位置 (ビューポイント)
        /// </summary>
        public PointF Position { get; set; }
        /// <summary>
        /// マウスの地理的位置
        /// </summary>
        public LatLng Location { get; set; }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="layerId">LayerID</param>
        /// <param name="featureClusterIndex">FeatureClusterIndex</param>
        /// <param name="featureIndexList">FeatureIndexList</param>
        /// <param name="position">Mouse position at View Port</param>
        /// <param name="location">Mouse position at Geo-locaton</param>
        public FeatureClusterMouseEventArgs(string layerId, int featureClusterIndex, List<int> featureIndexList, PointF position, LatLng location)
        {
            // No argument is checked, so a null layer id, null list or null location is stored as
            // given and handlers must allow for it.
            this.LayerId = layerId;
            this.FeatureClusterIndex = featureClusterIndex;
            // The list reference is stored, not copied, so later changes by the caller or a
            // handler are seen through this property.
            this.FeatureIndexList = featureIndexList;
            // Position is in viewport coordinates while Location is geographic; the two are passed
            // separately and nothing here keeps them consistent.
            this.Position = position;
            this.Location = location;
        }
    }
}
