using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.JavaScript;
using System;
using System.Reflection;

namespace Calvobex.GoogleMap.Features
{
    /// <summary>
    /// Feature     (Class)
    /// </summary>
    public abstract class Feature
    {
        #region Feature Properties

        #region Type

        private EFeatureType type;
        /// <summary>
        /// Gets a type
        /// </summary>
        /// <value>The type.</value>
        public EFeatureType Type { get => type; private set { type = value; } }

        #endregion

        #region Visible
        private bool visible;
        /// <summary>
        /// Gets the visible.
        /// </summary>
        /// <value>The visible.</value>
        public bool Visible { get => visible; internal set => visible = value; }

        #endregion

        #region DisplayMode
        private EFeatureDisplayMode displayMode;
        /// <summary>
        /// Gets or sets the display mode for this feature.
        /// </summary>
        /// <value>The display mode for this feature.</value>
        public EFeatureDisplayMode DisplayMode { get => displayMode; internal set { displayMode = value; } }
        #endregion

        #region DisplaySettings

        /// <summary>
        /// The display settings.
        /// </summary>
        private readonly FeatureDisplaySettings[] displaySettings;

        #endregion

        #endregion

        #region Ctors

        /// <summary>
        /// Feature
        /// </summary>
        /// <param name="type">type</param>
        protected Feature(EFeatureType type)
        {
            Type = type;
            // Three slots indexed by the display mode value; slot 0 is the default and the
            // fallback for empty slots.
            displaySettings = new FeatureDisplaySettings[3];
            DisplayMode = EFeatureDisplayMode.Default;
            Visible = true;
        }

        #endregion

        #region Implements methods

        /// <summary>
        /// The slot for the current display mode is used when set, otherwise the default settings are used.
        /// </summary>
        internal FeatureDisplaySettings GetActiveDisplaySettings()
            => GetDisplaySettingsOrDefault(DisplayMode);
        /// <summary>
        /// An empty slot for the requested mode falls back to slot 0, which may itself be null.
        /// </summary>
        internal FeatureDisplaySettings GetDisplaySettingsOrDefault(EFeatureDisplayMode displayMode)
            => !(displaySettings[(int)displayMode] is null) ? displaySettings[(int)displayMode] : displaySettings[0];
        /// <summary>
        /// Passing null clears the mode's settings so reads fall back to the default slot.
        /// </summary>
        internal FeatureDisplaySettings GetFeatureDisplaySettings(EFeatureDisplayMode displayMode)
            => displaySettings[(int)displayMode];
        internal void SetDisplaySettings(EFeatureDisplayMode displayMode, FeatureDisplaySettings settings)
            => displaySettings[(int)displayMode] = settings;

        /// <summary>
        /// Matches when obj is an instance of the type that declares the resolved Equals method and
        /// both ToString texts agree; a null obj fails the instance check first.
        /// </summary>
        public override bool Equals(object obj)
        => GetType().GetMethod(MethodBase.GetCurrentMethod().Name).
           DeclaringType.IsInstanceOfType(obj) && obj.ToString().Equals(ToString());

        /// <summary>
        /// Hash follows ToString, so changing a property used in ToString changes the hash of an
        /// instance already stored in a hash set.
        /// </summary>
        public override int GetHashCode() => ToString().GetHashCode();

        public override string ToString() => this.StringConstructor(false, nameof(Type));

        #endregion
    }
}
