/*
 * Runs a clusterable text-pin marker layer: it keeps layer-wide flags and display settings and
 * pushes each change to its pin collection or cluster collection. Most setters store the value in
 * a backing field, then apply it to every pin by index, to the whole collection at once, or
 * through Clusters. Settings setters copy new settings into the layer's per-mode slot, then
 * refresh the pins, or only the clusters currently shown in that mode. The constructor creates
 * both collections and registers default Normal and Highlight settings.
 */
using System;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class ClusterableTextPinLayer : ClusertableMarkerLayer
    {
        #region fields

        /// <summary>
        /// Backing fields keep the last value set at layer level; the constructor gives their
        /// defaults.
        /// </summary>
        private bool fShowDescription;
        
        private bool fClusterClickable;

        private bool fClusterInspectable;

        private bool fInspectable;

        private bool fClickable;

        private bool fDoubleClickable;

        private bool fDraggable;

        private bool fVisible;

        private int fZIndex;

        #endregion

        #region properties

        public bool ShowDescription
        {
            get => fShowDescription;
            // The field is stored before the loop, and each existing pin is updated one index at a
            // time; with an empty collection only the field changes.
            set
            {
                fShowDescription = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetShowDescription(i, value);
                }
            }
        }

        public bool ClusterClickable
        {
            // Write-only: the flag is kept in the field and the value is handed to Clusters.
            set
            {
                fClusterClickable = value;
                Clusters.ApplyClusterVisibility(value);
            }
        }

        public bool ClusterInspectable
        {
            // Write-only, like ClusterClickable, forwarding the value to a different Clusters
            // method.
            set
            {
                fClusterInspectable = value;
                Clusters.ApplyPinVisibility(value);
            }
        }

        public bool Inspectable
        {
            get => fInspectable;
            set
            {
                fInspectable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }

        /// <summary>
        /// Write-only; the pin loops in this and the next two setters work like the one in
        /// ShowDescription.
        /// </summary>
        public bool Draggable
        {
            set
            {
                fDraggable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }

        public bool Clickable
        {
            set
            {
                fClickable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }

        public bool DoubleClickable
        {
            set
            {
                fDoubleClickable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }

        public override bool Visible
        {
            get => fVisible;
            // The collection is called only when it holds pins, but the field is updated either
            // way, so the getter always returns the last value set.
            set
            {
                if (Collection.Count > 0)
                {
                    Collection.SetVisible(value);
                }

                fVisible = value;
            }
        }

        public int ZIndex
        {
            // A negative value is dropped without changing the field; for example 5 on an empty
            // layer is only stored, while -1 leaves the old value in place.
            set
            {
                if (value < 0)
                {
                    return;
                }

                fZIndex = value;
                if (Collection.Count <= 0)
                {
                    return;
                }

                Collection.ZIndex(fZIndex);
            }
        }

        public TextPinDisplaySettings DisplaySettings
        {
            // Cast with as, so this returns null if the Normal slot holds settings of another
            // type.
            get => GetDisplaySettings(DisplayModeOption.Normal) as TextPinDisplaySettings;
            set
            {
                // Null is ignored and the old settings stay.
                if (value == null)
                {
                    return;
                }

                // The new settings are copied into the layer's Normal slot, then each pin is
                // passed null for Normal mode.
                CopyDisplaySettings(DisplayModeOption.Normal, value);
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }

        public TextPinDisplaySettings HighlightDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }

                // Same steps as DisplaySettings, for the Highlight slot.
                CopyDisplaySettings(DisplayModeOption.Highlight, value);
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }

        public ClusterDisplaySettings ClusterDisplaySettings
        {
            get => GetClusterDisplaySettings(DisplayModeOption.Normal);
            set
            {
                if (value == null)
                {
                    return;
                }

                // After the Normal cluster settings are updated, the cluster color table is sent;
                // only clusters now in Normal mode are set to their own mode again, so Highlight
                // clusters keep their look.
                UpdateClusterSettings(DisplayModeOption.Normal, value);
                ClusterableTextPinExtensions.SendTextClusterColorTable(Clusters);

                for (var i = 0; i < Clusters.Count; i++)
                {
                    if (Clusters.GetDisplayMode(i) == DisplayModeOption.Normal)
                    {
                        Clusters.SetDisplayModeAsync(i, Clusters.GetDisplayMode(i));
                    }
                }
            }
        }

        public ClusterDisplaySettings ClusterHighlightDisplaySettings
        {
            get => GetClusterDisplaySettings(DisplayModeOption.Highlight);
            set
            {
                if (value == null)
                {
                    return;
                }

                // Unlike the Normal setter, no color table is sent here; only clusters now in
                // Highlight mode are set to their mode again.
                UpdateClusterSettings(DisplayModeOption.Highlight, value);
                for (var i = 0; i < Clusters.Count; i++)
                {
                    if (Clusters.GetDisplayMode(i) == DisplayModeOption.Highlight)
                    {
                        Clusters.SetDisplayModeAsync(i, Clusters.GetDisplayMode(i));
                    }
                }
            }
        }

        public ClusterableTextPinCollection Collection { get; private set; }

        public ClusterableTextPinClusterCollection Clusters { get; private set; }

        #endregion

        #region constructor

        internal ClusterableTextPinLayer(MapServiceBase map, string id, object tag = null) : base(map,
            FeatureLayerTypeOption.ClusterableTextPinLayer, id, tag)
        {
            // Every one of the five cluster sizes gets the same default color; this object becomes
            // the Highlight cluster settings below.
            var displaySettings = new ClusterDisplaySettings();
            displaySettings.SetClusterColor(ClusterSizeOption.VerySmall, ClusterSizeLookup.DefaultColor);
            displaySettings.SetClusterColor(ClusterSizeOption.Small, ClusterSizeLookup.DefaultColor);
            displaySettings.SetClusterColor(ClusterSizeOption.Medium, ClusterSizeLookup.DefaultColor);
            displaySettings.SetClusterColor(ClusterSizeOption.Large, ClusterSizeLookup.DefaultColor);
            displaySettings.SetClusterColor(ClusterSizeOption.VeryLarge, ClusterSizeLookup.DefaultColor);

            // Starts visible, at z-index 0, not draggable, with every other pin and cluster flag
            // turned on.
            fVisible = true;
            fZIndex = 0;

            fShowDescription = true;
            fInspectable = true;
            fClickable = true;
            fDoubleClickable = true;
            fDraggable = false;

            fClusterClickable = true;
            fClusterInspectable = true;

            Collection = new ClusterableTextPinCollection(this);
            // Highlight pins fill light blue; Normal pins use plain default settings.
            SetDisplaySettings(DisplayModeOption.Highlight, new TextPinDisplaySettings
            {
                FillColor = CalvobexColor.LightBlue
            });

            SetDisplaySettings(DisplayModeOption.Normal, new TextPinDisplaySettings());

            // Normal cluster settings are a plain default object, not the colored one built above.
            Clusters = new ClusterableTextPinClusterCollection(this);
            SetClusterSettings(DisplayModeOption.Highlight, displaySettings);
            SetClusterSettings(DisplayModeOption.Normal, new ClusterDisplaySettings());
        }

        #endregion
    }
}
