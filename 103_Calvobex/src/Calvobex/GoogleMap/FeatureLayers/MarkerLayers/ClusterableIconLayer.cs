/*
 * Manages a map layer of icons that can be grouped into clusters. The layer keeps one collection
 * of icons and one collection of clusters. Most property setters first store a layer-wide flag or
 * value, then apply it to each icon by index, or to the cluster collection as a whole. The
 * display-settings setters register settings for a mode on the layer, then reset each icon or
 * cluster that uses that mode. The constructor registers cluster colours, sets default flags,
 * creates both collections and then sets icon display settings for both modes.
 */
using System;
using System.Drawing;
using System.Diagnostics;
using System.Windows.Forms;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.DisplaySettings.Clusters;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class ClusterableIconLayer : ClusertableMarkerLayer
    {
        /// <summary>
        /// These backing fields hold the last value set for the whole layer. Each setter writes its
        /// field before applying the value, so a getter returns the stored value even when there
        /// are no icons.
        /// </summary>
        private bool _isClusterClickable;
        private bool _isClusterInspectable;
        private bool _isShowDescription;
        private bool _isInspectable;
        private bool _isClickable;
        private bool _isDoubleClickable;
        private bool _isVisible;
        private int _zIndex;
        private bool _isDraggable;

        public bool ClusterClickable
        {
            get { return _isClusterClickable; }
            set
            {
                _isClusterClickable = value;

                // Clickability is applied to the whole cluster collection in one call, not cluster
                // by cluster.
                this.Clusters.SetClickable(value);
            }
        }
        public bool ClusterInspectable
        {
            get { return _isClusterInspectable; }
            set
            {
                _isClusterInspectable = value;

                this.Clusters.ApplyVisibility(value);
            }
        }

        public bool ShowDescription
        {
            get { return _isShowDescription; }
            set
            {
                _isShowDescription = value;

                // Each icon from index 0 to Count-1 gets the value. If the collection is empty the
                // loop does nothing, but the flag is still stored.
                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetShowDescription(index, value);
                }
            }
        }
        public bool Inspectable
        {
            get { return _isInspectable; }
            set
            {
                _isInspectable = value;

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetInspectable(index, value);
                }
            }
        }
        public bool Clickable
        {
            get { return _isClickable; }
            set
            {
                _isClickable = value;

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetClickable(index, value);
                }
            }
        }
        public bool DoubleClickable
        {
            // This property has only a setter. It stores the flag and applies it to each icon.
            set
            {
                _isDoubleClickable = value;

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetDoubleClickable(index, value);
                }
            }
        }

        public override Boolean Visible
        {
            get { return _isVisible; }
            set
            {
                _isVisible = value;

                // If there are no icons, the value is only stored and SetVisible is not called.
                if (this.Collection.Count == 0)
                    return;

                this.Collection.SetVisible(value);
            }
        }
        public int ZIndex
        {
            get { return _zIndex; }

            set
            {
                // A negative value is ignored completely. For example, setting -1 while ZIndex is
                // 3 leaves ZIndex at 3 and does not touch the icons.
                if (value < 0)
                {
                    return;
                }

                // On a non-negative new value, the new value is stored even when no icons
                // exist, so it is still held on the layer.
                int zindex = value;

                _zIndex = zindex;

                if (this.Collection.Count == 0)
                {
                    return;
                }

                // Every icon gets the same z-index in one call; for example, setting 5 gives all
                // icons 5.
                this.Collection.SetAllZIndex(_zIndex);
            }
        }
        public bool Draggable
        {
            get { return _isDraggable; }
            set
            {
                _isDraggable = value;

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetDraggable(index, value);
                }
            }
        }

        
        public IconDisplaySettings DisplaySettings
        {
            set
            {
                // Setting null does nothing, so the current normal-mode settings stay in place.
                if (value == null)
                {
                    return;
                }

                // The given settings go to CopyDisplaySettings for normal mode. Each icon then
                // gets SetDisplaySettings with null for that mode, not its own settings object.
                this.CopyDisplaySettings(DisplayModeOption.Normal, value);

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetDisplaySettings(index, DisplayModeOption.Normal, null);
                }
            }
        }

        public IconDisplaySettings HighlightDisplaySettings
        {
            get
            {
                // Because of the as cast, this returns null if the stored highlight settings are
                // not an IconDisplaySettings.
                return this.GetDisplaySettings(DisplayModeOption.Highlight) as IconDisplaySettings;
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                this.CopyDisplaySettings(DisplayModeOption.Highlight, value);

                for (int index = 0; index < this.Collection.Count; index++)
                {
                    this.Collection.SetDisplaySettings(index, DisplayModeOption.Highlight, null);
                }

            }
        }

        public ClusterDisplaySettings ClusterDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                // After the normal-mode cluster settings are updated, cluster size options are
                // synchronised across the cluster collection.
                this.UpdateClusterSettings(DisplayModeOption.Normal, value);

                IconClusterExtensions.SyncIconClusterSizeOptions(this.Clusters);

                for (int i = 0; i < this.Clusters.Count; i++)
                {
                    // Each cluster's current mode is read. Only clusters in normal mode are passed
                    // back to SetDisplayModeAsync with that mode; clusters in highlight mode are
                    // skipped.
                    var mode = this.Clusters.GetDisplayMode(i);

                    if (mode != DisplayModeOption.Normal)
                    {
                        continue;
                    }

                    this.Clusters.SetDisplayModeAsync(i, mode);
                }
            }
        }
        public ClusterDisplaySettings ClusterHighlightDisplaySettings
        {
            get
            {
                return this.GetClusterDisplayDefaultSettings(DisplayModeOption.Highlight);
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                // This setter runs no size-option sync. Only clusters whose current mode is
                // Highlight are passed to SetDisplayModeAsync.
                this.UpdateClusterSettings(DisplayModeOption.Highlight, value);

                for (int i = 0; i < this.Clusters.Count; i++)
                {
                    var mode = this.Clusters.GetDisplayMode(i);

                    if (mode != DisplayModeOption.Highlight)
                    {
                        continue;
                    }

                    this.Clusters.SetDisplayModeAsync(i, mode);
                }
            }
        }

        /// <summary>
        /// The private setter is used only in the constructor. Every property setter above reads
        /// Collection or Clusters.
        /// </summary>
        public ClusterableIconCollection Collection
        {
            get { return _clusterableIcons; }
            private set { _clusterableIcons = value; }
        }

        public ClusterableIconClusterCollection Clusters
        {
            get { return _clusters; }
            private set { _clusters = value; }
        }

        /// <summary>
        /// These fields are hidden from the debugger's variable view, so they appear only through
        /// Collection and Clusters.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableIconCollection _clusterableIcons;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableIconClusterCollection _clusters;

        internal ClusterableIconLayer(MapServiceBase layerArgs, String keyName, Object tag = null)
            : base(layerArgs, FeatureLayerTypeOption.ClusterableIcon, keyName, tag)
        {
            // Normal-mode cluster colours by size are: Small red, Medium blue, Large green,
            // ExLarge yellow.
            var clusterSetting = new ClusterDisplaySettings();
            {
                {
                    clusterSetting.SetClusterColor(ClusterSizeOption.Small, Color.Red);
                }
                {
                    clusterSetting.SetClusterColor(ClusterSizeOption.Medium, Color.Blue);
                }
                {
                    clusterSetting.SetClusterColor(ClusterSizeOption.Large, Color.Green);
                }
                {
                    clusterSetting.SetClusterColor(ClusterSizeOption.ExLarge, Color.Yellow);
                }
            }

            this.SetClusterSettings(DisplayModeOption.Normal, clusterSetting);
            // Highlight mode starts from a new ClusterDisplaySettings with no colours set here.
            this.SetClusterSettings(DisplayModeOption.Highlight, new ClusterDisplaySettings());
            
            // Defaults are written straight to the fields, not through the setters. Nothing is
            // sent to the collections, which are created only further down.
            _isClusterClickable     = true;
            _isClusterInspectable   = true;

            _isShowDescription      = false;

            _isInspectable = true;
            _isClickable = true;
            _isDoubleClickable = false;
            _isVisible = true;

            _zIndex = 0;
            {
                _isDraggable = false;

                // Both collections get this layer as their owner. They are created before the icon
                // display settings for either mode are set.
                this.Collection = new ClusterableIconCollection(this);
                this.Clusters = new ClusterableIconClusterCollection(this);

                this.SetDisplaySettings(DisplayModeOption.Normal, new IconDisplaySettings());
                this.SetDisplaySettings(DisplayModeOption.Highlight, new IconDisplaySettings());
            }
        }
    }
}
