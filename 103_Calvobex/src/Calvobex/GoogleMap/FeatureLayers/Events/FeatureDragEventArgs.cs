using Calvobex.GoogleMap;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureLayer内のフィーチャがドラッグされたときのイベント
    /// </summary>
    public class FeatureDragEventArgs : EventArgs
    {
        /// <summary>
        /// Featureが属するレイヤのid
        /// </summary>
        public string LayerId { get; set; }

        /// <summary>
        /// Featureのindex。FeatureLayer.Featuresに対して(レイヤ表示状態に依らず)参照可能
        /// </summary>
        public int FeatureIndex { get; set; }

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
        /// <param name="featureIndex">FeatureIndex</param>
        /// <param name="position">Mouse position at View Port</param>
        /// <param name="location">Mouse position at Geo-locaton</param>
        public FeatureDragEventArgs(string layerId, int featureIndex, PointF position, LatLng location)
        {
            // The layer id may be null, since nothing here validates it.
            this.LayerId = layerId;
            // The index refers to FeatureLayer.Features regardless of whether the layer is shown,
            // so it stays valid for lookups while hidden.
            this.FeatureIndex = featureIndex;
            // Position is viewport coordinates and Location is geographic; both are stored without
            // checking that they match.
            this.Position = position;
            this.Location = location;
        }
    }
}
