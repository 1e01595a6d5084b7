/*
 * Base class for map feature layers. The constructor stores the owning map service, the layer kind
 * and the id, and uses the id as the first display name. It also makes one display-settings slot
 * for each DisplayModeOption value. Subclasses fill these slots with SetDisplaySettings, later
 * updates go into them through CopyDisplaySettings, and GetDisplaySettings reads them back.
 */
using Calvobex.GoogleMap.DisplaySettings;

using System;
using System.ComponentModel;
using System.Diagnostics;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public abstract class FeatureLayer
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FeatureLayerTypeOption featureLayerType;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string id;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string displayName;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private Object tag;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private MapServiceBase source;

        /// <summary>
        /// Holds one entry per display mode, indexed by the mode's integer value; each entry stays
        /// null until a subclass stores one.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DisplaySettings.DisplaySettings[] modeSettings;

        public FeatureLayerTypeOption FeatureLayerType
        {
            get => featureLayerType;
            private set => featureLayerType = value;
        }
        public string Id
        {
            get => id;
            private set => id = value;
        }
        public string DisplayName
        {
            get => displayName;
            set => displayName = value;
        }
        public Object Tag
        {
            get => tag;
            set => tag = value;
        }
        internal MapServiceBase Source
        {
            get => source;
            private set => source = value;
        }
        internal DisplaySettings.DisplaySettings[] ModeSettings
        {
            get => modeSettings;
            private set => modeSettings = value;
        }
        public abstract Boolean Visible { get; set; }
        /// <summary>
        /// DisplayName starts equal to id and, unlike Id, can change later. The array length is the
        /// enum's value count, so the (int) casts below index it correctly only while the values
        /// run from 0 to count-1.
        /// </summary>
        internal FeatureLayer(MapServiceBase mapProvider, FeatureLayerTypeOption featureLayerType, String id, Object tag = null)
        {
            Source = mapProvider;
            FeatureLayerType = featureLayerType;
            Id = id;
            DisplayName = id;
            ModeSettings = new DisplaySettings.DisplaySettings[Enum.GetValues(typeof(DisplayModeOption)).Length];
            Tag = tag;
        }
        /// <summary>
        /// Returns null for a mode that has no stored settings.
        /// </summary>
        internal DisplaySettings.DisplaySettings GetDisplaySettings(DisplayModeOption displayMode)
        {
            return ModeSettings[(int)displayMode];
        }
        internal void SetDisplaySettings(DisplayModeOption displayMode, DisplaySettings.DisplaySettings displaySettings)
        {
            ModeSettings[(int)displayMode] = displaySettings;
        }
        /// <summary>
        /// Copies into the object already stored for the mode instead of replacing it, so
        /// SetDisplaySettings must fill that slot first; a null slot throws NullReferenceException
        /// here.
        /// </summary>
        internal void CopyDisplaySettings(DisplayModeOption displayMode, DisplaySettings.DisplaySettings displaySettings)
        {
            ModeSettings[(int)displayMode].CopyFrom(displaySettings);
        }
    }
}
