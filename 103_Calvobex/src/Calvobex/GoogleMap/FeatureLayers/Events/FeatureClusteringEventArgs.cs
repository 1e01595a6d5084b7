/*
 * Event data for feature clustering that carries only the id of the layer raising it.
 */
using System;

namespace Calvobex.GoogleMap.FeatureLayers.Events
{
    /// <summary>
    /// FeatureLayerが保持しているFeatureのクラスタリング処理時に送出されるイベントの引数
    /// </summary>
    public class FeatureClusteringEventArgs : EventArgs
    {
        /// <summary>
        /// 送出元のFeatureLayerのLayerId
        /// </summary>
        public string LayerId { get; set; }

        /// <summary>
        /// コンストラクタ
        /// </summary>
        public FeatureClusteringEventArgs(string layerId)
        {
            // The id is stored as given, even if it is null.
            this.LayerId = layerId;
        }
    }
}
