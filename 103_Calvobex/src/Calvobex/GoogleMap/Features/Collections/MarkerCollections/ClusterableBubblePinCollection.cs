using System.Collections.Generic;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System.Diagnostics.CodeAnalysis;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>Represents a collection of items of type BubblePin.</summary>
    public sealed class ClusterableBubblePinCollection : FeatureCollectionBase
    {
        #region Internal Properties

        internal ClusterableBubblePinLayer Layer
        {
            get; private set;
        }

        [SuppressMessage("Microsoft.Naming", "CA1721:PropertyNamesShouldNotMatchGetMethods")]
        internal List<BubblePin> Pins
        {
            get; private set;
        }

        #endregion Internal Properties

        #region Constructors

        internal ClusterableBubblePinCollection(ClusterableBubblePinLayer layer)
        {
            this.Pins = new List<BubblePin>();
            this.Layer = layer;
        }

        #endregion Constructors

        #region Public Indexers

        /// <summary>Gets the item at the specified index.</summary>
        /// <value>The Pin.</value>
        /// <param name="i"> The index.</param>
        public BubblePin this[int i]
        {
            get
            {
                return this.Pins[i];
            }
        }

        #endregion Public Indexers

        #region Public Properties

        /// <summary>Gets the number of items in the list.</summary>
        /// <value>The number of items in the list.</value>
        public int Count
        {
            get
            {
                return this.Pins.Count;
            }
        }

        #endregion Public Properties

        #region Public Methods

        /// <summary>Adds a pin.</summary>
        /// <param name="pin">The pin that is to be added.</param>
        public void Add(BubblePin pin)
        {
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.AddBubblePin(this, pin);
        }

        /// <summary>Adds a pin.</summary>
        /// <param name="pin">The pin that is to be added.</param>
        /// <param name="displayMode">The display mode for this pin.</param>
        /// <param name="displaySettings">The display settings for this pin.</param>
        /// <param name="highlightDisplaySettings">The display settings to use when this pin is highlighted.</param>
        public void Add(BubblePin pin, DisplayModeOption displayMode, BubblePinDisplaySettings displaySettings, BubblePinDisplaySettings highlightDisplaySettings)
        {
            pin.SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.Highlighted, highlightDisplaySettings);
            pin.DisplayMode = displayMode;
            this.Add(pin);
        }

        /// <summary>Sets the display settings of the item at the specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="displayMode">The display mode of the item to set.</param>
        /// <param name="displaySettings">The display settings the item to set.</param>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode, BubblePinDisplaySettings displaySettings)
        {
            this.Pins[index].SetDisplaySettings(displayMode, displaySettings);
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.RefreshBubblePin(this, index);
        }

        /// <summary>Sets the display mode of the item at the specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="displayMode">The display mode of the item to set.</param>
        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            this.Pins[index].DisplayMode = displayMode;
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.RefreshBubblePin(this, index);
        }

        /// <summary>Sets the description of the item at the specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="description">The text of the description.</param>
        public void SetDescription(int index, string description)
        {
            this.Layer.Source.EnsureInitialized();
            this.Pins[index].Description = string.IsNullOrEmpty(description) ? string.Empty : description;
            ClusterableBubblePinCollectionExtensions.RefreshBubblePin(this, index);
        }

        /// <summary>Sets the text of the item at the specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="text">The text.</param>
        public void SetText(int index, string text)
        {
            this.Layer.Source.EnsureInitialized();
            this.Pins[index].Text = string.IsNullOrEmpty(text) ? string.Empty : text;
            ClusterableBubblePinCollectionExtensions.RefreshBubblePin(this, index);
        }

        /// <summary>Sets the text, description, display settings and highlight display settings of the object at the specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="description">The text of the description.</param>
        /// <param name="text">The text.</param>
        /// <param name="displaySettings">The display settings.</param>
        /// <param name="highlightDisplaySettings">The highlight display settings.</param>
        public void SetOptions(int index, string description, string text, BubblePinDisplaySettings displaySettings, BubblePinDisplaySettings highlightDisplaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            var pin = this.Pins[index];
            pin.Description = string.IsNullOrEmpty(description) ? string.Empty : description;
            this.Pins[index].Text = string.IsNullOrEmpty(text) ? string.Empty : text;
            pin.SetDisplaySettings(DisplayModeOption.Normal, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.Highlighted, highlightDisplaySettings);
            ClusterableBubblePinCollectionExtensions.RefreshBubblePin(this, index);
        }

        /// <summary>Sets the location of the item at the specified index.</summary>
        /// <param name="index">The zero-based index of the Pin to locate in the data collection.</param>
        /// <param name="lat">The latitude.</param>
        /// <param name="lng">The longitude.</param>
        public void SetLocation(int index, double lat, double lng)
        {
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.SetPosition(this, index, lat, lng);
        }

        /// <summary>Removes all pins.</summary>
        public void RemoveAll()
        {
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.ClearBubblePins(this);
        }

        /// <summary>Sets whether the item at the specified index is inspectable.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="inspectable">The inspectable state of the Pin to set.</param>
        public void SetInspectable(int index, bool inspectable)
        {
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.SetInspectable(this, index, inspectable);
        }

        internal void SetAllZIndex(int zIndex)
        {
            this.Layer.Source.EnsureInitialized();
            if (zIndex < 0)
            {
                return;
            }
            ClusterableBubblePinCollectionExtensions.SetAllZIndex(this, zIndex);
        }

        /// <summary>Sets the z-index of the item at a specified index.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="zIndex">The z-index.</param>
        public void SetZIndex(int index, int zIndex)
        {
            this.Layer.Source.EnsureInitialized();
            if (zIndex < 0)
            {
                return;
            }
            ClusterableBubblePinCollectionExtensions.SetZIndex(this, index, zIndex);
        }

        /// <summary>Sets whether the item at the specified index is draggable.</summary>
        /// <param name="index">The zero-based index of the item to locate in the data collection.</param>
        /// <param name="draggable"> A value indicating whether this object is draggable.</param>
        public void SetDraggable(int index, bool draggable)
        {
            this.Layer.Source.EnsureInitialized();
            ClusterableBubblePinCollectionExtensions.SetDraggable(this, index, draggable);
        }

        #endregion Public Methods
    }
}
