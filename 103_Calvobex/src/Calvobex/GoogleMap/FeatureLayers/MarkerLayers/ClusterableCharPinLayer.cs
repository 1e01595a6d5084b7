/*
 * Keeps one layer of character pins that can be grouped into clusters, with its flags, its default
 * and highlighted pin styles and its cluster styles. Each flag setter stores the new value on the
 * layer and then pushes it to every pin in Collection by index, so pins added later depend on the
 * collection to pick up the layer state. Setting a style copies it into the layer's per-mode
 * settings and then calls the collection once per pin for that mode. The constructor sets every
 * field and both styles before it creates Collection and Clusters, because the setters read
 * Collection and would fail while it is still null.
 */
using System;
using System.Diagnostics;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers {
    /// <summary>
    /// Defaults for the fields below are set in the constructor. For example, pins start clickable
    /// and not draggable.
    /// </summary>
    public sealed class ClusterableCharPinLayer : ClusertableMarkerLayer {
        private bool active;
        private bool clusterInspectable;
        private bool showDescription;
        private bool inspectable;
        private bool clickable;
        private bool doubleClickable;
        private bool visible;
        private int zIndex;
        private bool draggable;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableCharPinCollection collection;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableCharPinClusterCollection clusters;

        public bool ClusterInspectable {
            get => clusterInspectable;
        }
        /// <summary>
        /// An empty collection makes each of these per-pin loops run zero times, so only the stored
        /// field changes.
        /// </summary>
        public bool ShowDescription {
            get => showDescription;
            set {
                showDescription = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetShowDescription(i, value);
                }
            }
        }
        public bool Inspectable {
            get => inspectable;
            set {
                inspectable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetInspectable(i, value);
                }
            }
        }
        public bool Clickable {
            get => clickable;
            set {
                clickable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetClickable(i, value);
                }
            }
        }
        /// <summary>
        /// Write-only: the value is stored and pushed to each pin, but no getter exposes it.
        /// </summary>
        public bool DoubleClickable {
            set {
                doubleClickable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }
        public override bool Visible {
            get => visible;
        }
        public int ZIndex {
            get => zIndex;
            set {
                // Negative values are dropped without error and the old z-index is kept. For
                // example, -1 leaves 0 in place.
                if (value < 0) {
                    return;
                }
                zIndex = value;
                // With no pins, the value is only stored and the collection is not called.
                if (Collection.Count <= 0) {
                    return;
                }
                Collection.SetClusterZoom(zIndex);
            }
        }
        public bool Draggable {
            get => draggable;
            set {
                draggable = value;
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetDraggable(i, value);
                }
            }
        }
        public Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings DisplaySettings {
            // The "as" cast gives null if the stored Default settings are not
            // CharPinDisplaySettings.
            get => GetDisplaySettings(DisplayModeOption.Default) as Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings;
            set {
                if (value == null) {
                    return;
                }
                // A null value is ignored. Otherwise the settings are copied into the layer, and
                // each pin then gets null for the Default mode through SetDisplaySettings.
                CopyDisplaySettings(DisplayModeOption.Default, value);
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Default, null);
                }
            }
        }
        public Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings HighlightDisplaySettings {
            get => GetDisplaySettings(DisplayModeOption.Highlighted) as Calvobex.GoogleMap.DisplaySettings.Markers.CharPinDisplaySettings;
            set {
                if (value == null) {
                    return;
                }
                // This mirrors the Default setter, but for the Highlighted mode.
                CopyDisplaySettings(DisplayModeOption.Highlighted, value);
                for (int i = 0; i < Collection.Count; i++) {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
                }
            }
        }
        public ClusterDisplaySettings ClusterDisplaySettings {
            get => GetClusterDisplaySettings(DisplayModeOption.Default);
            set {
                if (value == null) {
                    return;
                }
                // After the layer's Default cluster settings change, the size option names are
                // pushed to Clusters. Only clusters currently in Default mode get that mode set
                // again, so highlighted clusters keep their look.
                UpdateClusterSettings(DisplayModeOption.Default, value);
                CharPinClusterExtensions.PushCharClusterSizeOptionNames(Clusters);
                for (int i = 0; i < Clusters.Count; i++) {
                    bool isDefault = Clusters.GetDisplayMode(i) == DisplayModeOption.Default;
                    if (!isDefault) {
                        continue;
                    }
                    Clusters.SetDisplayModeAsync(i, DisplayModeOption.Default);
                }
            }
        }
        /// <summary>
        /// Write-only. Unlike the Default setter, it does not push size option names. It reapplies
        /// the mode only to clusters now in Highlighted mode.
        /// </summary>
        public ClusterDisplaySettings ClusterHighlightDisplaySettings {
            set {
                if (value == null) {
                    return;
                }
                UpdateClusterSettings(DisplayModeOption.Highlighted, value);
                for (int i = 0; i < Clusters.Count; i++) {
                    DisplayModeOption mode = Clusters.GetDisplayMode(i);
                    bool isHighlighted = mode == DisplayModeOption.Highlighted;
                    if (!isHighlighted) {
                        continue;
                    }
                    // The returned task is not awaited, so the loop goes on to the next cluster at
                    // once.
                    Clusters.SetDisplayModeAsync(i, DisplayModeOption.Highlighted);
                }
            }
        }
        public ClusterableCharPinCollection Collection {
            get => collection;
            private set => collection = value;
        }
        public ClusterableCharPinClusterCollection Clusters {
            get => clusters;
            private set => clusters = value;
        }
        internal ClusterableCharPinLayer(
            MapServiceBase mapService,
            string id,
            object userData = null) : base(
                mapService,
                FeatureLayerTypeOption.Marker,
                id,
                userData) {
            {
                // The fields are assigned directly rather than through the properties, because the
                // setters dereference Collection, which stays null until the end of this block.
                active = true;
                clusterInspectable = true;
                showDescription = true;
                inspectable = true;
                clickable = true;
                doubleClickable = true;
                visible = true;
                zIndex = 0;
                draggable = false;
                SetDisplaySettings(DisplayModeOption.Default, new CharPinDisplaySettings());
                // The highlighted pin style differs from the default only in a light blue fill.
                SetDisplaySettings(DisplayModeOption.Highlighted, new CharPinDisplaySettings() { FillColor = Calvobex.GoogleMap.DisplaySettings.CalvobexColor.LightBlue });
                SetClusterSettings(DisplayModeOption.Default, new ClusterDisplaySettings());
                ClusterDisplaySettings highlighted = new ClusterDisplaySettings();
                // All five cluster sizes, from small to huge, get the same DefaultColor2 in
                // highlighted mode, so a highlighted cluster's colour does not show its size.
                highlighted.SetClusterColor(ClusterSizeOption.SmallSize, ClusterSizeLookup.DefaultColor2);
                highlighted.SetClusterColor(ClusterSizeOption.MediumSize, ClusterSizeLookup.DefaultColor2);
                highlighted.SetClusterColor(ClusterSizeOption.LargeSize, ClusterSizeLookup.DefaultColor2);
                highlighted.SetClusterColor(ClusterSizeOption.ExtraLargeSize, ClusterSizeLookup.DefaultColor2);
                highlighted.SetClusterColor(ClusterSizeOption.HugeSize, ClusterSizeLookup.DefaultColor2);
                SetClusterSettings(DisplayModeOption.Highlighted, highlighted);
                // Both collections receive this layer and are created last, after every flag and
                // style above is in place.
                Collection = new ClusterableCharPinCollection(this);
                Clusters = new ClusterableCharPinClusterCollection(this);
            }
        }
    }
}
