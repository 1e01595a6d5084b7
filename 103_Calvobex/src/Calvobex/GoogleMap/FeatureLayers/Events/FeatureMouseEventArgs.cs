using Calvobex.GoogleMap;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureLayer内のフィーチャがマウスオーバーされたときのイベント
    /// </summary>
    public class FeatureMouseEventArgs : EventArgs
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
        public FeatureMouseEventArgs(string layerId, int featureIndex, PointF position, LatLng location)
        {
            // A null layer id is stored unchanged.
            this.LayerId = layerId;
            // The index addresses FeatureLayer.Features whatever the layer's display state, and it
            // is not bounds-checked.
            this.FeatureIndex = featureIndex;
            // Position is viewport coordinates and Location is geographic; both are stored as
            // passed, without conversion.
            this.Position = position;
            this.Location = location;
        }
    }
}
