using Calvobex.GoogleMap.DataAndServices.GoogleMarkerClusterer;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.GoogleMapObjectIdentity;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// A marker layer that supports clusters
    /// </summary>
    public abstract class ClusertableMarkerLayer : FeatureLayer
    {
        #region Fields

        // cluster
        internal ClusterDisplaySettings[] ClusterSettings { get; private set; }
        private int _maxClusteringZoom;
        /// <summary>
        /// Clustering will only be applied to map with zoom level smaller than this value. Set this value to zero to disable clusters. This value must be between 0 and 21. Default value is 10.
        /// </summary>
        public int MaxClusteringZoom
        {
            set
            {
                // Out-of-range values are dropped without an error, so the previous value stays;
                // for example, setting 25 leaves the zoom at 10 on a new layer.
                if (value >= 0 && value <= 21)
                    this._maxClusteringZoom = value;
            }
        }
        #endregion // Fields

        #region .ctor        
        internal ClusertableMarkerLayer(MapServiceBase identityProvider, FeatureLayerTypeOption featureLayerTypeOption, string layerJsName, object googleMapHostHolder = null)
            : base(identityProvider, featureLayerTypeOption, layerJsName, googleMapHostHolder)
        {
            // cluster
            this._maxClusteringZoom = 10;
            // One slot per display mode, indexed by the enum's integer value; slots stay null
            // until SetClusterSettings fills them.
            this.ClusterSettings = new ClusterDisplaySettings[3];
        }
        #endregion .ctor
        
        // Cluster
        internal void SetClusterSettings(DisplayModeOption displayMode, ClusterDisplaySettings cluster) 
        {
            // Replaces the stored instance, whereas UpdateClusterSettings copies into the existing
            // one.
            this.ClusterSettings[(int)displayMode] = cluster;
        }

        /// <summary>
        /// Requires a prior SetClusterSettings for this mode; otherwise the slot is null and
        /// CopyFrom fails.
        /// </summary>
        internal void UpdateClusterSettings(DisplayModeOption displayMode, ClusterDisplaySettings cluster) 
        {
            this.ClusterSettings[(int)displayMode].CopyFrom(cluster);
        }
    }
}
