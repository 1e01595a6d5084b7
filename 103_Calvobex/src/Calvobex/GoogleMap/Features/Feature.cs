using System.Diagnostics;
namespace Calvobex.GoogleMap.Features
{
    using DisplaySettings;
    public abstract class Feature
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private FeatureTypeOption featureType;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool visible;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private DisplayModeOption displayMode;

        private readonly DisplaySettings[] modeDisplaySettings;


        public FeatureTypeOption FeatureType
        {
            get { return featureType; }
            private set { featureType = value; }
        }

        public bool Visible
        {
            get { return visible; }
            internal set { visible = value; }
        }

        public DisplayModeOption DisplayMode
        {
            get { return displayMode; }
            internal set { displayMode = value; }
        }


        protected Feature(FeatureTypeOption featureType)
        {
            DisplayMode = DisplayModeOption.Inactive;
            Visible = true;
            modeDisplaySettings = new DisplaySettings[2];
            FeatureType = featureType;
        }


        /// <summary>
        /// Get the current default display settings
        /// </summary>
        /// <returns>The display settings</returns>
        internal DisplaySettings GetActiveDisplaySettings()
        {
            return modeDisplaySettings[(int)DisplayMode];
        }

        /// <summary>
        /// Get the display settings for a specific default display mode.
        /// </summary>
        /// <param name="displayMode">The mode whose settings are to be returned</param>
        /// <returns>The display settings</returns>
        internal DisplaySettings GetDisplaySettingsFor(DisplayModeOption displayMode)
        {
            return modeDisplaySettings[(int)displayMode];
        }

        /// <summary>
        /// Set the display settings for a specific default display mode.
        /// </summary>
        /// <param name="displayMode">The mode whose settings are to be set</param>
        /// <param name="displaySettings">The display settings</param>
        internal void SetDisplaySettings(DisplayModeOption displayMode, DisplaySettings displaySettings)
        {
            modeDisplaySettings[(int)displayMode] = displaySettings;
        }

        public override int GetHashCode()
        {
            return FeatureType.GetHashCode()
                 ^ Visible.GetHashCode()
                 ^ DisplayMode.GetHashCode()
                 ^ modeDisplaySettings.GetHashCode();
        }
    }
}
