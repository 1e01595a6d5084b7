using System;
using System.Threading.Tasks;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;

namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>
    /// Represents a layer of heatmap features on the map.
    /// </summary>
    public sealed class HeatmapLayer : FeatureLayer
    {
        private bool _visible;

        /// <summary>
        /// Gets the collection of heatmap features for this layer.
        /// </summary>
        public HeatmapCollection Collection { get; private set; }

        internal HeatmapLayer(Action initialize, MapInstance mapInstance, string id, object tag = null) :
            base(
                    initialize,
                    mapInstance,
                    EFeatureLayerType.Heatmap,
                    id,
                    new HeatmapDisplaySettings(),
                    new HeatmapDisplaySettings { Opacity = 0.6 },
                    tag)
        {
            _visible = true;
            Collection = new HeatmapCollection(this);
        }

        /// <summary>
        /// Returns an indication whether the feature layer is visible.
        /// </summary>
        public bool GetVisible()
        {
            return _visible;
        }

        /// <summary>
        /// Sets whether the feature layer is visible.
        /// </summary>
        /// <param name="visible">True if the feature layer is visible; false if not.</param>
        public async Task SetVisibleAsync(bool visible)
        {
            // Initialize runs before the flag is stored, so an exception from it leaves the
            // visibility unchanged.
            Initialize();
            // The flag is set before the features are updated, so GetVisible reports the new value
            // even while the loop is running or if a feature update fails.
            _visible = visible;
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetVisibleAsync(i, visible);
            }
        }

        /// <summary>
        /// Returns the feature display settings.
        /// </summary>
        public HeatmapDisplaySettings GetDisplaySettings()
        {
            // The cast holds because the constructor stores HeatmapDisplaySettings in both slots
            // and the public setters accept only that type.
            return (HeatmapDisplaySettings)GetDisplaySettings(EFeatureDisplayMode.Normal);
        }

        /// <summary>
        /// Sets the feature display settings.
        /// </summary>
        /// <param name="displaySettings">The feature display settings to apply.</param>
        public async Task SetDisplaySettingsAsync(HeatmapDisplaySettings displaySettings)
        {
            Initialize();
            // A null argument is stored as it is; no check is made here.
            SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            // apply the settings to the heatmap features
            for (int i = 0; i < Collection.Count; i++)
            {
                // Each feature is updated and awaited one at a time, so a failure partway leaves
                // earlier features updated and later ones unchanged.
                await Collection.SetDisplaySettingsInternalAsync(i, EFeatureDisplayMode.Normal, null);
            }
        }

        /// <summary>
        /// Returns the display settings for features whose marker is highlighted.
        /// </summary>
        public HeatmapDisplaySettings GetHighlightDisplaySettings()
        {
            return (HeatmapDisplaySettings)GetDisplaySettings(EFeatureDisplayMode.Highlight);
        }

        /// <summary>
        /// Sets the display settings for features whose marker is highlighted.
        /// </summary>
        /// <param name="displaySettings">The display settings to apply.</param>
        public async Task SetHighlightDisplaySettingsAsync(HeatmapDisplaySettings displaySettings)
        {
            Initialize();
            SetDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            // apply the settings to the heatmap features
            for (int i = 0; i < Collection.Count; i++)
            {
                // Only the highlight mode is applied here; features drawn in the normal mode keep
                // their current appearance.
                await Collection.SetDisplaySettingsInternalAsync(i, EFeatureDisplayMode.Highlight, null);
            }
        }

    }
}
