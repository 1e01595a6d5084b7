/*
 * Keeps a local list of heatmaps in step with the heatmaps drawn by script for one heatmap layer,
 * and both are addressed by the same integer index. Each public method first calls the layer's
 * EnsureInitialized check and then hands off to an internal counterpart. That counterpart sends a
 * named script call through the layer's script bridge and changes local state only after the call
 * completes. Display settings come from the heatmap's own settings for its current mode, or from
 * the layer defaults when it has none for that mode.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Places;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed class HeatmapCollection
    {
        private HeatmapLayer layer;
        private List<Heatmap> heatmaps;

        internal HeatmapLayer Layer { get { return layer; } private set { layer = value; } }
        internal List<Heatmap> Heatmaps { get { return heatmaps; } private set { heatmaps = value; } }
        /// <summary>
        /// Indexes are positions in the local list, so an index outside 0 to Count - 1 makes the
        /// list throw.
        /// </summary>
        public Heatmap this[int i]
        {
            get
            {
                return Heatmaps[i];
            }
        }
        public int Count
        {
            get
            {
                return Heatmaps.Count;
            }
        }

        /// <summary>
        /// Starts empty; heatmaps enter only through AddInternalAsync.
        /// </summary>
        internal HeatmapCollection(HeatmapLayer heatmapLayer)
        {
            Layer = heatmapLayer;
            Heatmaps = new List<Heatmap>();
        }
        public async Task AddAsync(Heatmap heatmap)
        {
            Layer.EnsureInitialized();

            await AddInternalAsync(heatmap);
        }
        public async Task AddAsync(Heatmap heatmap, EFeatureDisplayMode displayMode, HeatmapDisplaySettings displaySettings, HeatmapDisplaySettings highlightDisplaySettings)
        {
            Layer.EnsureInitialized();

            // Both modes' settings are stored before the mode is chosen, so AddInternalAsync finds
            // settings for whichever mode is picked; a null here leads to the layer default for
            // that mode.
            heatmap.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);
            heatmap.SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);

            heatmap.DisplayMode = displayMode;

            await AddInternalAsync(heatmap);
        }

        public async Task SetDisplaySettingsAsync(int heatmapIndex, EFeatureDisplayMode displayMode, HeatmapDisplaySettings displaySettings)
        {
            Layer.EnsureInitialized();

            await SetDisplaySettingsInternalAsync(heatmapIndex, displayMode, displaySettings);
        }
        internal async Task SetDisplaySettingsInternalAsync(int index, EFeatureDisplayMode displayMode, HeatmapDisplaySettings displaySettings)
        {
            Heatmaps[index].SetDisplaySettings(displayMode, displaySettings);

            await UpdatePropertiesAsync(index);
        }
        public async Task SetDisplayModeAsync(int heatmapIndex, EFeatureDisplayMode displayMode)
        {
            Layer.EnsureInitialized();

            Heatmaps[heatmapIndex].DisplayMode = displayMode;

            await UpdatePropertiesAsync(heatmapIndex);
        }
        public async Task SetDataAsync(int heatmapIndex, List<LatLng> latLngs)
        {
            Layer.EnsureInitialized();

            await SetDataInternalAsync(heatmapIndex, latLngs);
        }
        public async Task RemoveAsync(int heatmapIndex)
        {
            Layer.EnsureInitialized();

            await RemoveInternalAsync(heatmapIndex);
        }
        public async Task RemoveAllAsync()
        {
            Layer.EnsureInitialized();

            await RemoveAllInternalAsync();
        }
        public async Task SetVisibleAsync(int heatmapIndex, bool visible)
        {
            Layer.EnsureInitialized();

            await SetVisibleInternalAsync(heatmapIndex, visible);
        }

        internal async Task AddInternalAsync(Heatmap heatmap)
        {
            // The layer default is cast to HeatmapDisplaySettings, so the layer must return that
            // type for this mode.
            var displaySettings = heatmap.GetDisplaySettings(heatmap.DisplayMode) ?? (HeatmapDisplaySettings)Layer.GetDefaultDisplaySettings(heatmap.DisplayMode);
            var latLngs = Json.SerializeLatLngs(heatmap.LatLngCollection);
            var gradients = Json.SerializeGradients(displaySettings.Gradients);

            // The new heatmap takes the layer's current visibility, replacing any Visible value
            // set by the caller.
            heatmap.Visible = Layer.GetVisible();

            await Layer.ScriptBridge.ExecuteScriptAsync("addHeatmapDataAsync", Layer.Id, latLngs, displaySettings.Radius, displaySettings.Opacity, gradients, heatmap.Visible);

            // Appended only after the script call returns, so its index equals the previous Count,
            // for example 2 when two heatmaps already exist; if the script call throws, the
            // heatmap is not added.
            Heatmaps.Add(heatmap);
        }

        internal async Task UpdatePropertiesAsync(int index)
        {
            var c = Heatmaps[index];

            var displaySettings = c.GetDisplaySettings(c.DisplayMode) ?? (HeatmapDisplaySettings)Layer.GetDefaultDisplaySettings(c.DisplayMode);
            var gradients = Json.SerializeGradients(displaySettings.Gradients);

            // Sends only radius, opacity and gradients; data points and visibility are left as
            // they are.
            await Layer.ScriptBridge.ExecuteScriptAsync("updateHeatmapPropertiesAsync", Layer.Id, index, displaySettings.Radius, displaySettings.Opacity, gradients);
        }
        internal async Task SetVisibleInternalAsync(int index, bool visible)
        {
            await Layer.ScriptBridge.ExecuteScriptAsync("setHeatmapVisibilityAsync", Layer.Id, index, visible);

            // Local visibility is updated after the script call, so a failing call leaves the old
            // value.
            Heatmaps[index].Visible = visible;
        }
        internal async Task SetDataInternalAsync(int index, List<LatLng> latLngs)
        {
            var latLngsJson = Json.SerializeLatLngs(latLngs);

            await Layer.ScriptBridge.ExecuteScriptAsync("setHeatmapDataAsync", Layer.Id, index, latLngsJson);

            // Clears the old data before the new list is assigned.
            Heatmaps[index].Clear();
            Heatmaps[index].LatLngCollection = latLngs;
        }
        internal async Task RemoveInternalAsync(int index)
        {
            await Layer.ScriptBridge.ExecuteScriptAsync("removeHeatmap", Layer.Id, index);

            Heatmaps[index].Clear();
            // RemoveAt shifts later entries down, so after removing index 1 of three, the former
            // index 2 becomes 1.
            Heatmaps.RemoveAt(index);
        }
        internal async Task RemoveAllInternalAsync()
        {
            await Layer.ScriptBridge.ExecuteScriptAsync("removeHeatmaps", Layer.Id);

            // Each heatmap is cleared before the list is emptied, which matches what
            // RemoveInternalAsync does for a single heatmap.
            foreach (var heatmap in Heatmaps)
                heatmap.Clear();

            Heatmaps.Clear();
        }
    }
}
