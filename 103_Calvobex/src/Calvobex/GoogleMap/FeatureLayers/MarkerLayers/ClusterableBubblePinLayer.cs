/*
 * Holds bubble pins and the cluster markers built from them as one layer, keeping layer-wide flags
 * and display settings and pushing each change out to the items. Most setters store the value in a
 * field, then loop over Collection (the pins) or Clusters (the cluster markers) and apply it by
 * index. Pin and cluster display settings are kept on the base layer per mode, Normal or
 * Highlight, and items are then refreshed against them. Every setter dereferences a collection, so
 * the constructor creates both collections before any setter can run.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;


namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class ClusterableBubblePinLayer : ClusertableMarkerLayer 
    {   
        /// <summary>
        /// These fields keep the last layer-wide value. Several properties have only a setter, so
        /// the field is the only record of the value.
        /// </summary>
        private bool _clusterClickable;
        private bool _clusterInspectable;
        private bool _showDescription;
        private bool _inspectable;
        private bool _clickable;        
        private bool _doubleClickable;        
        private bool _visible;
        private int _zIndex;        
        private bool _draggable;
        private ClusterableBubblePinCollection _collection;
        private ClusterableBubblePinClusterCollection _clusters;

        public bool ClusterClickable
        {
            get {
                return _clusterClickable;
            }
            set {
                _clusterClickable = value;
                // The field alone changes only what the getter returns. RefreshAllMarkers passes
                // the flag to cluster markers that already exist.
                Clusters.RefreshAllMarkers(value);
            }
        }

        /// <summary>
        /// Read-only. The constructor sets the field to true and nothing shown changes it.
        /// </summary>
        public bool ClusterInspectable
        {
            get {
                return _clusterInspectable;
            }
        }
        public bool ShowDescription
        {
            get { return _showDescription; }
            set {
                _showDescription = value;
                // Only pins already in Collection are updated. Pins added after this setter runs
                // are not touched by this loop.
                for (int i=0;i< Collection.Count; i++) {
                    Collection.SetShowDescription(i, value); 
                }
            }
        }
        /// <summary>
        /// Write-only. The value goes into _inspectable and is applied to each existing pin.
        /// </summary>
        public bool Inspectable
        {
            set { 
                _inspectable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetInspectable(i, value); 
                }
            }
        }
        public bool Clickable   
        {
            get { return _clickable; }
            set {
                _clickable = value;                                
                for (int i=0;i< Collection.Count;i++) {
                    Collection.SetClickable(i, value); 
                }
            }
        }
        public bool DoubleClickable
        {
            set {
                _doubleClickable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetDoubleClickable(i, value); 
                }
            }
        }

        public override bool Visible
        {
            get {
                return _visible;
            }
        }
        /// <summary>
        /// Write-only. Negative values are ignored and keep the old value, so setting -1 after 3
        /// leaves 3. With an empty collection the value is still stored, but SetAllZIndex is
        /// skipped.
        /// </summary>
        public int ZIndex
        {
            set {
                if(value < 0) {
                    return;
                }
                _zIndex = value;
                if(Collection.Count <= 0) {
                    return;
                }
                Collection.SetAllZIndex(_zIndex);
            }
        }

        public bool Draggable {
            get {
                return _draggable;
            }
            set {
                // Each existing pin gets the new drag flag one index at a time.
                _draggable = value;
                for(int i=0;i<Collection.Count; i++) {
                    Collection.SetDraggable(i, value);
                }
            }
        }

        public BubblePinDisplaySettings DisplaySettings {
            set {
                // Null is ignored. Otherwise the settings are copied into the layer's Normal slot,
                // and each pin's Normal settings are then set with null rather than with the given
                // value.
                if(value == null) {
                    return;
                }
                CopyDisplaySettings(DisplayModeOption.Normal, value);
                for(int i = 0; i < Collection.Count; i++) {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }
        public BubblePinDisplaySettings HighlightDisplaySettings {
            get {
                // The `as` cast gives null if the stored Highlight settings are not
                // BubblePinDisplaySettings.
                return GetDisplaySettings(DisplayModeOption.Highlight) as BubblePinDisplaySettings;
            }
            set {
                if(value == null) {
                    return;
                }
                CopyDisplaySettings(DisplayModeOption.Highlight, value);
                for(int i = 0; i < Collection.Count; i++) {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }


        public ClusterDisplaySettings ClusterDisplaySettings {
            get {
                return GetClusterDisplaySettings(DisplayModeOption.Normal);
            }
            set {
                if(value == null) {
                    return;
                }
                // Unlike the highlight setter, this one also calls PostBubbleColors on Clusters.
                // Only clusters now in Normal mode are given their own mode again, so they redraw
                // with the new settings and highlighted ones are left alone.
                UpdateClusterSettings(DisplayModeOption.Normal, value);
                ClusterBubblePinExtensions.PostBubbleColors(Clusters);
                for(int i = 0; i < Clusters.Count; i++) {
                    var mode = Clusters.GetDisplayMode(i);
                    if(mode == DisplayModeOption.Normal) {
                        Clusters.SetDisplayModeAsync(i, mode);
                    }
                }
            }
        }

        public ClusterDisplaySettings ClusterHighlightDisplaySettings {
            get {
                return GetClusterDisplaySettings(DisplayModeOption.Highlight);
            }
            set {
                if(value == null) {
                    return;
                }
                UpdateClusterSettings(DisplayModeOption.Highlight, value);
                // Only clusters now in Highlight mode are re-applied. No bubble colours are posted
                // here.
                for(int i = 0; i < Clusters.Count; i++) {
                    var mode = Clusters.GetDisplayMode(i);
                    if(mode == DisplayModeOption.Highlight) {
                        Clusters.SetDisplayModeAsync(i, mode);
                    }
                }
            }
        }

        public ClusterableBubblePinCollection Collection {
            get { return _collection; }
            // The setters are private, so both collections are set once, in the constructor, and
            // are bound to this layer.
            private set { _collection = value; }
        }
        public ClusterableBubblePinClusterCollection Clusters {
            get { return _clusters; }
            private set { _clusters = value; }
        }

        internal ClusterableBubblePinLayer(MapServiceBase map, string name, object tag = null) : base(map, FeatureLayerTypeOption.MarkerLayer, name, tag) 
        {
            // All interaction flags and visibility start true.
            _clusterClickable = true;
            _clusterInspectable = true;  
            _inspectable = true;  
            _showDescription = true;
            _clickable = true;
            _doubleClickable = true;
            _visible = true;

            // Normal clusters get default settings. Highlight gets its own instance with all five
            // size classes set to ClusterSizeLookup.DefaultColor.
            SetClusterSettings(DisplayModeOption.Normal, new ClusterDisplaySettings());

            var clusterSettings = new ClusterDisplaySettings();
            clusterSettings.SetClusterColor(ClusterSizeOption.Small, ClusterSizeLookup.DefaultColor);
            clusterSettings.SetClusterColor(ClusterSizeOption.Medium, ClusterSizeLookup.DefaultColor);            
            clusterSettings.SetClusterColor(ClusterSizeOption.Tiny, ClusterSizeLookup.DefaultColor);            
            clusterSettings.SetClusterColor(ClusterSizeOption.Large, ClusterSizeLookup.DefaultColor);
            clusterSettings.SetClusterColor(ClusterSizeOption.Huge, ClusterSizeLookup.DefaultColor);            
            SetClusterSettings(DisplayModeOption.Highlight, clusterSettings);
            
            // The collections are created after the cluster settings and before the pin display
            // settings, and each one receives this layer.
            Collection = new ClusterableBubblePinCollection(this);
            Clusters = new ClusterableBubblePinClusterCollection(this);

            SetDisplaySettings(DisplayModeOption.Normal,new BubblePinDisplaySettings());
            // Highlighted pins default to a LightBlue fill. Normal pins use a default
            // BubblePinDisplaySettings.
            SetDisplaySettings(DisplayModeOption.Highlight,new BubblePinDisplaySettings() { FillColor = CalvobexColor.LightBlue });

            // ZIndex starts at 0 and Draggable starts false, unlike the other flags, which start
            // true.
            _zIndex = 0;
            _draggable = false;
        }
    }
}
