using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// Represents a collection of clusterable character pins on map.
    /// </summary>
    public sealed class ClusterableCharPinCollection : FeatureCollectionBase
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private ClusterableCharPinLayer _layer;
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private List<CharPin> _pins;

        internal ClusterableCharPinLayer PinLayer { get => _layer; private set => _layer = value; }
        internal List<CharPin> Pins { get => _pins; private set => _pins = value; }

        internal ClusterableCharPinCollection(ClusterableCharPinLayer layer)
        {
            this.PinLayer = layer;
            this.Pins = new List<CharPin>();
        }

        /// <summary>
        /// Retrieves <see cref="CharPin">CharPin</see> in collection at specified index.
        /// </summary>
        /// <param name="i">the index of <see cref="CharPin">CharPin</see> to retrieve.</param>
        /// <returns>An object of <see cref="CharPin">CharPin</see> at specified index.</returns>
        public CharPin this[int i]
        {
            get { return _pins[i]; }
        }

        /// <summary>
        /// Gets the number of <see cref="CharPin">CharPin</see> in collection.
        /// </summary>
        /// <returns>Total number of <see cref="CharPin">CharPin</see> in collection.</returns>
        public int Count
        {
            get { return _pins.Count; }
        }

        /// <summary>
        /// Adds a <see cref="CharPin">CharPin</see> in map.
        /// </summary>
        /// <param name="pin">Represents an object of <see cref="CharPin">CharPin</see>.</param>
        public void Add(CharPin pin)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.AddPin(this, pin);
        }

        /// <summary>
        /// Adds a <see cref="CharPin">CharPin</see> in map.
        /// </summary>
        /// <param name="pin">Represents an object of <see cref="CharPin">CharPin</see>.</param>
        /// <param name="displayMode">Specifies if the <see cref="CharPin">CharPin</see> is displayed in map.</param>
        /// <param name="displaySettings">Specifies display settings of the <see cref="CharPin">CharPin</see>.</param>
        /// <param name="highlightDisplaySettings">Specifies display settings of the <see cref="CharPin">CharPin</see> when it is hovered over the mouse.</param>
        public void Add(CharPin pin, DisplayModeOption displayMode, CharPinDisplaySettings displaySettings, CharPinDisplaySettings highlightDisplaySettings)
        {
            this.PinLayer.Source.EnsureInitialized();
            pin.DisplayMode = displayMode;
            pin.SetDisplaySettings(DisplayModeOption.Default, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.HoverOver, highlightDisplaySettings);
            ClusterablePinCollectionExtensions.AddPin(this, pin);
        }

        public void SetDisplaySettings(int index, DisplayModeOption displayMode, CharPinDisplaySettings displaySettings)
        {
            this.PinLayer.Source.EnsureInitialized();
            this.Pins[index].SetDisplaySettings(displayMode, displaySettings);
            ClusterablePinCollectionExtensions.UpdatePinDescription(this, index);
        }

        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            this.PinLayer.Source.EnsureInitialized();
            this.Pins[index].DisplayMode = displayMode;
            ClusterablePinCollectionExtensions.UpdatePinDescription(this, index);
        }

        public void SetDescription(int index, string description)
        {
            this.PinLayer.Source.EnsureInitialized();
            this.Pins[index].Description = String.IsNullOrEmpty(description) ? "" : description;
            ClusterablePinCollectionExtensions.UpdatePinDescription(this, index);
        }

        public void SetChar(int index, string charStr)
        {
            this.PinLayer.Source.EnsureInitialized();
            this.Pins[index].Char = String.IsNullOrEmpty(charStr) ? "" : charStr;
            ClusterablePinCollectionExtensions.UpdatePinDescription(this, index);
        }

        public void SetOptions(int index, string description, string charStr, CharPinDisplaySettings displaySettings, CharPinDisplaySettings highlightDisplaySettings)
        {
            this.PinLayer.Source.EnsureInitialized();
            CharPin pin = this.Pins[index];
            pin.Description = String.IsNullOrEmpty(description) ? "" : description;
            this.Pins[index].Char = String.IsNullOrEmpty(charStr) ? "" : charStr;
            this.Pins[index].SetDisplaySettings(DisplayModeOption.Default, displaySettings);
            this.Pins[index].SetDisplaySettings(DisplayModeOption.HoverOver, highlightDisplaySettings);
            ClusterablePinCollectionExtensions.UpdatePinDescription(this, index);
        }

        /// <summary>
        /// Removes a <see cref="CharPin">CharPin</see> from map which specified by its index in collection.
        /// </summary>
        /// <param name="index">The index of the <see cref="CharPin">CharPin</see> in collection.</param>
        public void Remove(int index)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.RemovePin(this, index);
        }

        /// <summary>
        /// Removes all <see cref="CharPin">CharPin</see> from map.
        /// </summary>
        public void RemoveAll()
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.ClearPins(this);
        }

        public void SetInspectable(int index, bool inspectable)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetPinInspectable(this, index, inspectable);
        }

        public void SetClickable(int index, bool clickable)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetPinClickable(this, index, clickable);
        }

        internal void SetClusterable(bool clusterable)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetAllPinsVisible(this, clusterable);
        }

        public void SetVisible(int index, bool visible)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetPinVisible(this, index, visible);
        }

        internal void SetClusterZoom(int zoom)
        {
            this.PinLayer.Source.EnsureInitialized();

            if (zoom < 0)
                return;

            ClusterablePinCollectionExtensions.ApplyClusterZoom(this, zoom);
        }

        public void SetZIndex(int index, int zIndex)
        {
            this.PinLayer.Source.EnsureInitialized();

            //Check
            if (zIndex < 0)
                return;

            //Update
            ClusterablePinCollectionExtensions.SetPinZIndex(this, index, zIndex);
        }

        public void SetDraggable(int index, bool draggable)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetPinDraggable(this, index, draggable);
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            this.PinLayer.Source.EnsureInitialized();
            ClusterablePinCollectionExtensions.SetPinShowDescription(this, index, showDescription);
        }
    }
}
