/*
 * Manages a map layer of icon pins that can be grouped into clusters, holding one pin collection
 * and one cluster collection and turning each layer-wide setting into calls on them. Each property
 * setter first stores the value in a backing field and then pushes it out, either by looping over
 * every pin index or through a single call on the pin or cluster collection. Display settings are
 * kept per display mode by the base layer; a setter copies or updates that stored entry and then
 * asks the items to reapply it. The constructor must create both collections and seed the Normal
 * and Highlight settings before any setter runs, since the setters dereference Collection and
 * Clusters.
 */
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class ClusterableIconPinLayer : ClusertableMarkerLayer
    {
        /// <summary>
        /// Each backing field keeps the last value set, so a getter returns that value without
        /// querying the collections.
        /// </summary>
        private bool clusterClickable;

        public bool ClusterClickable
        {
            get => clusterClickable;
            set
            {
                clusterClickable = value;

                // The cluster flag reaches Clusters through one collection-wide call rather than a
                // per-cluster loop.
                Clusters.SetClustersVisible(value);
            }
        }

        private bool clusterInspectable;

        public bool ClusterInspectable
        {
            get => clusterInspectable;
            set
            {
                clusterInspectable = value;

                Clusters.SetClustersHighlighted(value);
            }
        }

        private bool showDescription;

        public bool ShowDescription
        {
            get => showDescription;
            set
            {
                showDescription = value;

                // Only pins present at this moment receive the value: with 5 pins the loop calls
                // indexes 0 through 4, and with no pins only the field changes.
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetShowDescription(i, value);
                }
            }
        }

        private bool inspectable;

        public bool Inspectable
        {
            get => inspectable;
            set
            {
                inspectable = value;

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }

        private bool clickable;

        public bool Clickable
        {
            set
            {
                clickable = value;

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }

        private bool doubleClickable;

        public bool DoubleClickable
        {
            get => doubleClickable;
            set
            {
                doubleClickable = value;

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }

        private bool visible;

        public override bool Visible
        {
            set
            {
                visible = value;

                // With an empty collection the flag is only stored, and no enable call is made.
                if (Collection.Count > 0)
                {
                    Collection.SetEnabled(value);
                }
            }
        }

        private int zIndex;

        public int ZIndex
        {
            get => zIndex;
            set
            {
                // A negative value is dropped and the stored index is left as it was, so setting
                // -1 after 3 keeps 3; setting 3 while there are no pins stores 3 but sends
                // nothing.
                if (value < 0)
                {
                    return;
                }

                zIndex = value;

                if (Collection.Count <= 0)
                {
                    return;
                }

                Collection.SetPosition(zIndex);
            }
        }

        private bool draggable;

        public bool Draggable
        {
            get => draggable;
            set
            {
                draggable = value;

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)] private ClusterableIconPinCollection collection;

        public ClusterableIconPinCollection Collection
        {
            get => collection;
            private set => collection = value;
        }

        public IconPinDisplaySettings DisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                // The given object is copied into the Normal entry held by the base layer, then
                // every pin is told to reapply Normal mode with null as its per-pin settings
                // argument.
                CopyDisplaySettings(DisplayModeOption.Normal, value);

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }

        public IconPinDisplaySettings HighlightDisplaySettings
        {
            // Returns the stored Highlight entry cast with as, which yields null if that entry is
            // not an IconPinDisplaySettings.
            get => GetDisplaySettings(DisplayModeOption.Highlight) as IconPinDisplaySettings;
            set
            {
                if (value == null)
                {
                    return;
                }

                CopyDisplaySettings(DisplayModeOption.Highlight, value);

                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableIconPinClusterCollection clusters;

        public ClusterableIconPinClusterCollection Clusters
        {
            get => clusters;
            private set => clusters = value;
        }

        public ClusterDisplaySettings ClusterDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                // The stored Normal cluster settings are updated and sent before the loop, and
                // afterwards only clusters currently in Normal mode are set again; with cluster 0
                // Normal and cluster 1 Highlight, only cluster 0 is refreshed.
                UpdateClusterSettings(DisplayModeOption.Normal, value);

                ClusterableIconPinExtensions.SendIconClusterSettings(Clusters);

                for (int i = 0; i < Clusters.Count; i++)
                {
                    DisplayModeOption displayMode = Clusters.GetDisplayMode(i);

                    if (displayMode == DisplayModeOption.Normal)
                    {
                        Clusters.SetDisplayModeAsync(i, displayMode);
                    }
                }
            }
        }

        public ClusterDisplaySettings ClusterHighlightDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                UpdateClusterSettings(DisplayModeOption.Highlight, value);

                for (int i = 0; i < Clusters.Count; i++)
                {
                    DisplayModeOption displayMode = Clusters.GetDisplayMode(i);

                    // As with the Normal setter, only clusters whose current mode is Highlight get
                    // their mode set again.
                    if (displayMode == DisplayModeOption.Highlight)
                    {
                        Clusters.SetDisplayModeAsync(i, displayMode);
                    }
                }
            }
        }

        /// <summary>
        /// The order matters: Collection is created first, then the pin settings for both modes and
        /// the Normal cluster settings, then Clusters, and last the Highlight cluster settings.
        /// </summary>
        internal ClusterableIconPinLayer(MapServiceBase mapService, string layerKey, object data = null) : base(mapService, FeatureLayerTypeOption.ClusterableIconPin, layerKey, data)
        {
            Collection = new ClusterableIconPinCollection(this);

            SetDisplaySettings(DisplayModeOption.Normal, new IconPinDisplaySettings());

            // The Highlight pin settings start from the defaults, with only the fill color changed
            // to light blue.
            SetDisplaySettings(DisplayModeOption.Highlight, new IconPinDisplaySettings
            {
                FillColor = CalvobexColor.LightBlue
            });

            SetClusterSettings(DisplayModeOption.Normal, new ClusterDisplaySettings());

            Clusters = new ClusterableIconPinClusterCollection(this);

            ClusterDisplaySettings clusterHighlightDisplaySettings = new ClusterDisplaySettings();
            // All five size options get the same DefaultColor, so highlighted clusters share one
            // color whatever their size.
            clusterHighlightDisplaySettings.SetClusterColor(ClusterSizeOption.Size1, ClusterSizeLookup.DefaultColor);
            clusterHighlightDisplaySettings.SetClusterColor(ClusterSizeOption.Size2, ClusterSizeLookup.DefaultColor);
            clusterHighlightDisplaySettings.SetClusterColor(ClusterSizeOption.Size3, ClusterSizeLookup.DefaultColor);
            clusterHighlightDisplaySettings.SetClusterColor(ClusterSizeOption.Size4, ClusterSizeLookup.DefaultColor);
            clusterHighlightDisplaySettings.SetClusterColor(ClusterSizeOption.Size5, ClusterSizeLookup.DefaultColor);

            SetClusterSettings(DisplayModeOption.Highlight, clusterHighlightDisplaySettings);
            // The fields are assigned directly, bypassing the setters, so no per-pin or
            // per-cluster calls run during construction; the layer starts visible, clickable and
            // inspectable, at z-index 0 and not draggable.
            clusterClickable = true;
            clusterInspectable = true;
            showDescription = true;
            inspectable = true;
            clickable = true;
            doubleClickable = true;
            visible = true;
            zIndex = 0;
            draggable = false;
        }
    }
}
