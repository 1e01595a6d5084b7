using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.GeoData;
using System;
using System.Drawing;

namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureLayer内のフィーチャがマウスクリックされたときのイベント
    /// </summary>
    public class FeatureMouseClickEventArgs : EventArgs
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
        /// 押されたマウスボタンの種類
        /// </summary>
        public MouseButtonOption Button { get; set; }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        /// <param name="layerId">LayerID</param>
        /// <param name="featureIndex">FeatureIndex</param>
        /// <param name="position">Mouse position at View Port</param>
        /// <param name="location">Mouse position at Geo-locaton</param>
        /// <param name="button">Pressed mouse button</param>
        public FeatureMouseClickEventArgs(string layerId, int featureIndex, PointF position, LatLng location, MouseButtonOption button)
        {
            this.LayerId = layerId;
            // The index addresses FeatureLayer.Features independent of layer visibility, and is
            // not range-checked here.
            this.FeatureIndex = featureIndex;
            // Position is viewport coordinates and Location is geographic; both are taken as given
            // from the caller.
            this.Position = position;
            this.Location = location;
            // Button records which mouse button was pressed, so handlers can tell apart, for
            // example, left and right clicks on the same feature.
            this.Button = button;
        }
    }
}
