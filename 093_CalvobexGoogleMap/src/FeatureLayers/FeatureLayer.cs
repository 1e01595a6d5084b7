using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Exceptions;

namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>
    /// Represents a layer of a type of features on the map. Feature layers can have different display settings.
    /// </summary>
    public abstract partial class FeatureLayer
    {
        /// <summary>
        /// Gets the type of the feature layer.
        /// </summary>
        public EFeatureLayerType Type { get; private set; }

        /// <summary>
        /// Gets an identification string of the feature layer.
        /// </summary>
        public string Id { get; private set; }

        /// <summary>
        /// Gets or sets the name of the feature layer.
        /// </summary>
        public string DisplayName { get; set; }

        /// <summary>
        /// Gets or sets an additional object for the feature layer.
        /// </summary>
        public object Tag { get; set; }

        /// <summary>
        /// Called at the start of each public mutating method on derived layers, before any state
        /// changes.
        /// </summary>
        internal Action Initialize { get; private set; }

        internal MapInstance MapInstance { get; private set; }

        internal FeatureDisplaySettings[] DisplaySettings { get; private set; }

        internal FeatureLayer(
            Action initialize,
            MapInstance mapInstance,
            EFeatureLayerType type,
            string id,
            FeatureDisplaySettings displaySettings,
            FeatureDisplaySettings highlightDisplaySettings,
            object tag = null)
        {
            Initialize = initialize;
            MapInstance = mapInstance;
            // The display name starts out equal to the id until a caller sets it.
            DisplayName = id;
            Id = id;
            Type = type;
            Tag = tag;
            // Index 0 holds the normal settings and index 1 the highlight settings, because
            // GetDisplaySettings and SetDisplaySettings index this array by the numeric value of
            // EFeatureDisplayMode.
            DisplaySettings = new[] { displaySettings, highlightDisplaySettings };
        }

        /// <summary>
        /// Returns the feature display settings.
        /// </summary>
        /// <param name="displayMode">The display mode of the display settings.</param>
        internal FeatureDisplaySettings GetDisplaySettings(EFeatureDisplayMode displayMode)
        {
            // A display mode whose numeric value falls outside the two slots throws
            // IndexOutOfRangeException.
            return DisplaySettings[(int)displayMode];
        }

        /// <summary>
        /// Sets the feature display settings.
        /// </summary>
        /// <param name="displayMode">The display mode of the display settings.</param>
        /// <param name="displaySettings">The display settings to apply.</param>
        internal void SetDisplaySettings(EFeatureDisplayMode displayMode, FeatureDisplaySettings displaySettings)
        {
            // Only the stored reference is replaced; nothing is pushed to the map here, so callers
            // must apply the change to each feature themselves.
            DisplaySettings[(int)displayMode] = displaySettings;
        }

    }
}
