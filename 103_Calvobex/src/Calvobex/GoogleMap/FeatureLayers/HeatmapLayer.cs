/*
 * Heatmap version of FeatureLayer that owns a HeatmapCollection bound to itself. The constructor
 * stores default Normal and Highlight settings before it creates the collection. After that,
 * setting Visible or either settings property walks every collection index, passing on the
 * visibility flag or a null per-item setting for the matching mode.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;

using System;
using System.Diagnostics;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public sealed class HeatmapLayer : FeatureLayer
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private HeatmapCollection collection;

        private Boolean visible;

        public HeatmapCollection Collection
        {
            get => collection;
            private set => collection = value;
        }
        public override Boolean Visible
        {
            get => visible;
            // Stores the flag, then passes it to each item; with an empty collection only the flag
            // changes.
            set
            {
                visible = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetVisible(i, value);
                }
            }
        }
        public HeatmapDisplaySettings DisplaySettings
        {
            // Write-only: a null value is ignored. Otherwise the values are copied into the
            // layer's stored Normal settings before the per-item loop runs.
            set
            {
                if (value == null)
                {
                    return;
                }
                base.CopyDisplaySettings(DisplayModeOption.Normal, value);
                for (Int32 i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }
        public HeatmapDisplaySettings HighlightDisplaySettings
        {
            // Same steps as DisplaySettings, but for Highlight mode.
            set
            {
                if (value == null)
                {
                    return;
                }
                base.CopyDisplaySettings(DisplayModeOption.Highlight, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }
        internal HeatmapLayer(MapServiceBase mapProvider, String id, Object tag = null) : base(mapProvider, FeatureLayerTypeOption.Heatmap, id, tag)
        {
            // Sets the field and not Visible, because the Visible setter loops over Collection,
            // which is still null at this point.
            visible = true;
            base.SetDisplaySettings(DisplayModeOption.Normal, new HeatmapDisplaySettings());
            // The Highlight default differs from the Normal default only in its Opacity of 0.2.
            base.SetDisplaySettings(DisplayModeOption.Highlight, new HeatmapDisplaySettings() { Opacity = 0.2 });
            // Created last, after both modes have stored settings, since the CopyDisplaySettings
            // calls in the setters need those slots filled.
            Collection = new HeatmapCollection(this);
        }
    }
}
