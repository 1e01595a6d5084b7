/*
 * Holds the foam pins of one ClusterableFoamPinLayer and lets callers change a single pin by its
 * list index. Every public setter calls Layer.Source.EnsureInitialized, though SetZIndex skips it
 * for a negative z-index. Each setter then either changes the FoamPin directly and calls
 * PinClusterExtensions.UpdatePinLabel, or hands the whole change to a PinClusterExtensions method
 * along with this collection and the index. The layer and the pin list are set once in the
 * constructor and shared with internal code through the Layer and FoamPins properties.
 */
namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using global::Calvobex.GoogleMap.DisplaySettings;
    using global::Calvobex.GoogleMap.DisplaySettings.Markers;
    using global::Calvobex.GoogleMap.Features.Markers;
    using System.Collections.Generic;
    using System.Diagnostics;
    using global::Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

    public sealed class ClusterableFoamPinCollection : FeatureCollectionBase
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableFoamPinLayer layer;

        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<FoamPin> foamPins;

        /// <summary>
        /// Set only by the constructor, because the setter is private, so every call below works
        /// against the same layer source.
        /// </summary>
        internal ClusterableFoamPinLayer Layer
        {
            get { return layer; }
            private set { layer = value; }
        }

        /// <summary>
        /// Internal callers receive the live list held in the field, so changes they make to it are
        /// seen by the indexer and by every setter.
        /// </summary>
        internal List<FoamPin> FoamPins
        {
            get { return foamPins; }
            private set { foamPins = value; }
        }

        internal ClusterableFoamPinCollection(ClusterableFoamPinLayer layer)
        {
            this.Layer = layer;
            this.FoamPins = new List<FoamPin>();
        }

        /// <summary>
        /// Read-only access that uses List indexing, so an index outside 0..Count-1 throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        public FoamPin this[int i]
        {
            get { return this.FoamPins[i]; }
        }

        /// <summary>
        /// The pin's settings change before EnsureInitialized runs, unlike the text setters below,
        /// and the label is refreshed last so it reflects the new settings.
        /// </summary>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode, FoamPinDisplaySettings displaySettings)
        {
            this.FoamPins[index].SetDisplaySettings(displayMode, displaySettings);
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.UpdatePinLabel(this, index);
        }

        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            this.FoamPins[index].DisplayMode = displayMode;
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.UpdatePinLabel(this, index);
        }

        public void SetDescription(int index, string description)
        {
            this.Layer.Source.EnsureInitialized();
            // Null and empty input both become "", so the pin's Description is never set to null
            // here.
            this.FoamPins[index].Description = string.IsNullOrEmpty(description) ? "" : description;
            PinClusterExtensions.UpdatePinLabel(this, index);
        }

        public void SetText(int index, string text)
        {
            this.Layer.Source.EnsureInitialized();
            this.FoamPins[index].Text = string.IsNullOrEmpty(text) ? "" : text;
            PinClusterExtensions.UpdatePinLabel(this, index);
        }

        /// <summary>
        /// Applies description, text and both display-mode settings, then refreshes the label once
        /// instead of once per field.
        /// </summary>
        public void SetOptions(int index, string description, string text, FoamPinDisplaySettings displaySettings, FoamPinDisplaySettings highlightDisplaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPin foamPin = this.FoamPins[index];
            foamPin.Description = string.IsNullOrEmpty(description) ? "" : description;
            this.FoamPins[index].Text = string.IsNullOrEmpty(text) ? "" : text;
            this.FoamPins[index].SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
            // The highlight settings go to the Highlight mode and the plain settings to Normal,
            // and the pin's current DisplayMode is not changed.
            this.FoamPins[index].SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
            PinClusterExtensions.UpdatePinLabel(this, index);
        }

        public void SetLocation(int index, double lat, double lng)
        {
            this.Layer.Source.EnsureInitialized();
            // Position changes go entirely through the extension, so no FoamPin member is set in
            // this class.
            PinClusterExtensions.SetPinPosition(this, index, lat, lng);
        }

        public void Remove(int index)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.RemovePin(this, index);
        }

        public void RemoveAll()
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.RemoveAllPins(this);
        }

        public void SetInspectable(int index, bool inspectable)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinInspectable(this, index, inspectable);
        }

        public void SetClickable(int index, bool clickable)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinClickable(this, index, clickable);
        }

        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinDoubleClickable(this, index, doubleClickable);
        }

        /// <summary>
        /// The extension call comes before EnsureInitialized, the reverse of the other delegating
        /// methods.
        /// </summary>
        internal void SetEnabled(bool enabled)
        {
            PinClusterExtensions.SetPinsEnabled(this, enabled);
            this.Layer.Source.EnsureInitialized();
        }

        public void SetVisible(int index, bool visible)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinVisible(this, index, visible);
        }

        /// <summary>
        /// A negative z-index returns at once without initializing or changing anything; for
        /// example -1 is ignored while 0 is passed on.
        /// </summary>
        public void SetZIndex(int index, int zIndex)
        {
            bool c;

            c = zIndex < 0;

            if (c)
            {
                return;
            }

            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinZIndex(this, index, zIndex);
        }

        public void SetDraggable(int index, bool draggable)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinDraggable(this, index, draggable);
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            this.Layer.Source.EnsureInitialized();
            PinClusterExtensions.SetPinShowDescription(this, index, showDescription);
        }
    }
}
