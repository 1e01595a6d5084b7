/*
 * A map layer of foam pins that can be grouped into clusters. The constructor creates a pin
 * collection and a cluster collection owned by this layer, then sets the layer's pin and cluster
 * display settings for the Current and Highlighted modes. Most setters store the new value in a
 * field and then push it to every pin by index, from 0 to Count - 1. Cluster setters instead
 * re-apply a mode only to clusters already in that mode. Every setter dereferences Collection or
 * Clusters, so it relies on the constructor having assigned both.
 */
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// Sealed layer type whose constructor is internal, so instances come from the MapServiceBase
    /// side of the library rather than from callers.
    /// </summary>
    public sealed class ClusterableFoamPinLayer : ClusertableMarkerLayer
    {
        #region Fields
        /// <summary>
        /// These initial values are overwritten in the constructor, which turns every flag on
        /// except draggable and sets zIndex to 0.
        /// </summary>
        private bool clusterClickable = false;
        private bool clusterInspectable = false;
        private bool showDescription = false;
        private bool inspectable = false;
        private bool clickable = false;
        private bool doubleClickable = false;
        private bool visible = false;
        /// <summary>
        /// Only ever holds a non-negative value, because the ZIndex setter drops negative input.
        /// </summary>
        private int zIndex;
        private bool draggable;

        /// <summary>
        /// Hidden from debugger views and assigned only in the constructor through the private
        /// Collection setter.
        /// </summary>
        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ClusterableFoamPinCollection collection = null;

        [System.Diagnostics.DebuggerBrowsable(System.Diagnostics.DebuggerBrowsableState.Never)]
        private ClusterableFoamPinClusterCollection clusters = null;
        #endregion

        #region Properties
        public bool ClusterClickable
        {
            get
            {
                return this.clusterClickable;
            }
            set
            {
                this.clusterClickable = value;
                // Unlike the pin flags, the cluster flag goes to the cluster collection in a
                // single call rather than per index.
                Clusters.ApplyDisplaySettings(value);
                return;
            }
        }

        /// <summary>
        /// Read-only, so it keeps the true value set in the constructor.
        /// </summary>
        public bool ClusterInspectable
        {
            get
            {
                return this.clusterInspectable;
            }
        }

        /// <summary>
        /// Write-only; the value reaches only pins present at the time of the call, and on an empty
        /// collection only the field changes.
        /// </summary>
        public bool ShowDescription
        {
            set
            {
                this.showDescription = value;
                for (int i = 0; i < this.Collection.Count; i++)
                {
                	Collection.SetShowDescription(i, value);
                }
                
                return;
            }
        }

        /// <summary>
        /// Same pattern as ShowDescription, but the stored value can also be read back.
        /// </summary>
        public bool Inspectable
        {
            get
            {
                return this.inspectable;
            }
            set
            {
                this.inspectable = value;
                for (int i = 0; i < this.Collection.Count; i++)
                {
                	Collection.SetInspectable(i, value);
                }
                
                return;
            }
        }

        public bool Clickable
        {
            get
            {
                return this.clickable;
            }
            set
            {
                this.clickable = value;
                for (int i = 0; i < this.Collection.Count; i++)
                {
                	Collection.SetClickable(i, value);
                }
                
                return;
            }
        }

        public bool DoubleClickable
        {
            get
            {
                return this.doubleClickable;
            }
            set
            {
                this.doubleClickable = value;
                for (int i = 0; i < this.Collection.Count; i++)
                {
                	Collection.SetDoubleClickable(i, value);
                }
                
                return;
            }
        }

        /// <summary>
        /// Overrides the base member with a getter only, so it reports the true value set in the
        /// constructor.
        /// </summary>
        public override bool Visible
        {
            get
            {
                return this.visible;
            }
        }

        public int ZIndex
        {
            set
            {
                // A negative incoming value is ignored and the stored index stays.
                if (value < 0)
                {
                    return;
                }

                this.zIndex = value;
                // For example, ZIndex = 5 on an empty layer stores 5 but makes no collection call,
                // while ZIndex = -1 leaves the stored value untouched.
                if (Collection.Count <= 0)
                {
                    return;
                }
                // Applied to the whole collection in one call rather than pin by pin.
                Collection.SetZIndex(this.zIndex);

                return;
            }
        }

        /// <summary>
        /// Write-only; the stored flag starts false, so pins are not draggable unless this is set.
        /// </summary>
        public bool Draggable
        {
            set
            {
                this.draggable = value;
                for (int i = 0; i < this.Collection.Count; i++)
                {
                	Collection.SetDraggable(i, value);
                }
                
                return;
            }
        }

        /// <summary>
        /// Reads the layer's Current-mode settings through an as cast, so the getter yields null if
        /// the stored object is not FoamPinDisplaySettings.
        /// </summary>
        public Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings DisplaySettings
        {
            get
            {
                return this.GetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current) as Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings;
            }
            set
            {
                // Null input is ignored and the previous settings stay in place.
                if (value == null)
                {
                    return;
                }

                // The incoming object is handed to CopyDisplaySettings before the per-pin loop,
                // and each pin then gets null rather than the incoming object.
                this.CopyDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current, null);
                }
                
                return;
            }
        }

        public Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings HighlightDisplaySettings
        {
            get
            {
                return this.GetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted) as Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings;
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                this.CopyDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted, null);
                }
                
                return;
            }
        }

        /// <summary>
        /// Write-only; there is no getter for the Current cluster settings on this layer.
        /// </summary>
        public Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings ClusterDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                this.UpdateClusterSettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current, value);
                // Only this Current-mode setter syncs cluster size options; the highlighted setter
                // below does not.
                ClusterPinExtensions.SyncClusterSizeOptions(Clusters);
                for (int i = 0; i < Clusters.Count; i++)
                {
                    // Only clusters already in Current mode are refreshed; for example, with modes
                    // Current, Highlighted, Current, only indices 0 and 2 are re-set.
                    if (Clusters.GetDisplayMode(i) == Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current)
                    {
                        // The result of the async call is neither kept nor awaited, so the setter
                        // returns without waiting for it.
                        Clusters.SetDisplayModeAsync(i, Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current);
                    }
                }
                
                return;
            }
        }

        public Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings ClusterHighlightDisplaySettings
        {
            get
            {
                return this.GetClusterSettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted);
            }
            set
            {
                if (value == null)
                {
                    return;
                }

                // Mirrors the Current setter but refreshes only clusters currently in Highlighted
                // mode.
                this.UpdateClusterSettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted, value);
                for (int i = 0; i < Clusters.Count; i++)
                {
                    if (Clusters.GetDisplayMode(i) == Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted)
                    {
                        Clusters.SetDisplayModeAsync(i, Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted);
                    }
                }
                
                return;
            }
        }

        /// <summary>
        /// Hides the base member with the more specific collection type; the private setter limits
        /// assignment to this class.
        /// </summary>
        public new ClusterableFoamPinCollection Collection
        {
            get
            {
                return this.collection;
            }
            private set
            {
                this.collection = value;
            }
        }

        /// <summary>
        /// Hides the base member the same way, exposing the foam-pin cluster collection type.
        /// </summary>
        public new ClusterableFoamPinClusterCollection Clusters
        {
            get
            {
                return this.clusters;
            }
            private set
            {
                this.clusters = value;
            }
        }
        #endregion

        #region Ctor
        /// <summary>
        /// Passes FeatureLayerTypeOption.ClusterableFoamPin to the base, and styleHandler defaults
        /// to null when omitted.
        /// </summary>
        internal ClusterableFoamPinLayer(MapServiceBase calvobex, string layerName, object styleHandler = null) : base(calvobex, FeatureLayerTypeOption.ClusterableFoamPin, layerName, styleHandler)
        {
            this.clusterClickable = true;
            this.clusterInspectable = true;
            this.showDescription = true;
            this.inspectable = true;
            this.clickable = true;
            this.doubleClickable = true;
            this.visible = true;
            this.zIndex = 0;
            this.draggable = false;
            
            // Both collections are created with this layer as their owner before any setter that
            // loops over them could run.
            this.Collection = new ClusterableFoamPinCollection(this);
            this.Clusters = new ClusterableFoamPinClusterCollection(this);
            
            // Uses SetDisplaySettings directly rather than the property setter, so no per-pin loop
            // runs; the new collection is empty at this point anyway.
            this.SetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current, new Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings());
            var displaySettings = new Calvobex.GoogleMap.DisplaySettings.Markers.FoamPinDisplaySettings();
            // The highlighted pin settings differ from the defaults only in their LightBlue fill.
            displaySettings.FillColor = Calvobex.GoogleMap.DisplaySettings.CalvobexColor.LightBlue; 
            this.SetDisplaySettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted, displaySettings);
            
            // Current cluster settings keep their defaults.
            this.SetClusterSettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Current, new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings());
            
            var displaySettings2 = new Calvobex.GoogleMap.DisplaySettings.Clusters.ClusterDisplaySettings();
            // Each of the five size options, Small through Huge, is given
            // ClusterSizeLookup.DefaultColor for the highlighted mode.
            displaySettings2.SetClusterColor(ClusterSizeOption.Small, ClusterSizeLookup.DefaultColor);
            displaySettings2.SetClusterColor(ClusterSizeOption.Medium, ClusterSizeLookup.DefaultColor);
            displaySettings2.SetClusterColor(ClusterSizeOption.Large, ClusterSizeLookup.DefaultColor);
            displaySettings2.SetClusterColor(ClusterSizeOption.ExtraLarge, ClusterSizeLookup.DefaultColor);
            displaySettings2.SetClusterColor(ClusterSizeOption.Huge, ClusterSizeLookup.DefaultColor);
            this.SetClusterSettings(Calvobex.GoogleMap.DisplaySettings.DisplayModeOption.Highlighted, displaySettings2);
            
            return;
        }
        #endregion
    }
}
