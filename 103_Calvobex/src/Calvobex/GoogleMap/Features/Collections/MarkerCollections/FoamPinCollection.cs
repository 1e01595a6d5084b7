using System.Collections.Generic;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// Represents a collection of <see cref="FoamPin"/> objects
    /// </summary>
    public sealed class FoamPinCollection : FeatureCollectionBase
    {
        #region =============================================================== Fields ===============================================================

        private FoamPinLayer _featureLayer;
        private List<FoamPin> _items;

        #endregion
        #region =============================================================== Properties ===============================================================

        internal FoamPinLayer Layer
        {
            get { return this._featureLayer; }
            private set { this._featureLayer = value; }
        }

        internal List<FoamPin> Markers
        {
            get { return this._items; }
            private set { this._items = value; }
        }

        #endregion
        #region =============================================================== CTors ===============================================================

        internal FoamPinCollection(FoamPinLayer layer)
        {
            this.Layer = layer;
            this.Markers = new List<FoamPin>();
        }

        #endregion
        #region =============================================================== Methods ===============================================================

        /// <summary>
        /// Gets the item at the specified index
        /// </summary>
        /// <value>
        /// FoamPin
        /// </value>
        /// <param name="i">The index</param>
        public FoamPin this[int i]
        {
            get
            {
                return this.Markers[i];
            }
        }

        /// <summary>
        /// Gets the number of items in this collection
        /// </summary>
        /// <value>
        /// int32
        /// </value>
        public int Count
        {
            get
            {
                return this.Markers.Count;
            }
        }

        /// <summary>
        /// Adds a new item to this collection
        /// </summary>
        /// <param name="pin">The new Pin to add</param>
        public void Add(FoamPin pin)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.AddPin(this, pin);
        }

        /// <summary>
        /// Sets the options of the specified pin item
        /// </summary>
        /// <param name="index">The index of the item</param>
        /// <param name="displayMode">The display mode / state for the item</param>
        /// <param name="displaySettings">The display settings for the item</param>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode, FoamPinDisplaySettings displaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            this.Markers[index].SetDisplaySettings(displayMode, displaySettings);
            FoamPinExtensions.SendPinInfo(this, index);
        }

        /// <summary>
        /// Sets the display mode of the specified pin
        /// </summary>
        /// <param name="index">The index of the pin</param>
        /// <param name="displayMode">The display mode / state of the item</param>
        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            this.Layer.Source.EnsureInitialized();
            this.Markers[index].DisplayMode = displayMode;

            FoamPinExtensions.SendPinInfo(this, index);
        }

        /// <summary>
        /// Sets the description of the specified pin
        /// </summary>
        /// <param name="index">The index of the pin</param>
        /// <param name="description">The description</param>
        public void SetDescription(int index, string description)
        {
            this.Layer.Source.EnsureInitialized();
            this.Markers[index].Description = string.IsNullOrEmpty(description) ? "" : description;

            FoamPinExtensions.SendPinInfo(this, index);
        }

        /// <summary>
        /// Sets the text of the specified pin
        /// </summary>
        /// <param name="index">The index of the pin</param>
        /// <param name="text">The text</param>
        public void SetText(int index, string text)
        {
            this.Layer.Source.EnsureInitialized();
            this.Markers[index].Text = string.IsNullOrEmpty(text) ? "" : text;

            FoamPinExtensions.SendPinInfo(this, index);
        }

        /// <summary>
        /// Sets all options of the specified pin
        /// </summary>
        /// <param name="index">The index of the pin in <see cref="FoamPinCollection"/></param>
        /// <param name="description">The description of the pin</param>
        /// <param name="text">The text of the pin</param>
        /// <param name="displaySettings">The display settings of the pin</param>
        /// <param name="highlightDisplaySettings">The display settings of the pin in highlighted mode</param>
        public void SetOptions(int index, string description, string text, FoamPinDisplaySettings displaySettings, FoamPinDisplaySettings highlightDisplaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            this.Markers[index].Description = string.IsNullOrEmpty(description) ? "" : description;
            this.Markers[index].Text = string.IsNullOrEmpty(text) ? "" : text;
            this.Markers[index].SetDisplaySettings(DisplayModeOption.Visible, displaySettings);
            this.Markers[index].SetDisplaySettings(DisplayModeOption.Inspectable, highlightDisplaySettings);

            FoamPinExtensions.SendPinInfo(this, index);
        }

        /// <summary>
        /// Removes the item at the specified index from this collection
        /// </summary>
        /// <param name="index">The item to remove</param>
        public void Remove(int index)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.RemovePin(this, index);
        }

        /// <summary>
        /// Removes all items
        /// </summary>
        public void RemoveAll()
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.ClearPins(this);
        }

        /// <summary>
        /// Sets the specified foam pin is inspectable
        /// </summary>
        /// <param name="index">The index of the foam pin</param>
        /// <param name="inspectable">If set to <c>true</c> inspectable</param>
        public void SetInspectable(int index, bool inspectable)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.SetPinInspectable(this, index, inspectable);
        }

        /// <summary>
        /// Sets the foam pin clickable or not clickable
        /// </summary>
        /// <param name="index">Index.</param>
        /// <param name="clickable">If set to <c>true</c> clickable.</param>
        public void SetClickable(int index, bool clickable)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.SetPinClickable(this, index, clickable);
        }

        /// <summary>
        /// Sets the foam pin double clickable or not double clickable
        /// </summary>
        /// <param name="index">Index.</param>
        /// <param name="doubleClickable">If set to <c>true</c> double clickable.</param>
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.SetPinDoubleClickable(this, index, doubleClickable);
        }

        /// <summary>
        /// Sets the visible state of the foam pin
        /// </summary>
        /// <param name="index">The foam pin objects index</param>
        /// <param name="visible">The visible state boolean</param>
        public void SetVisible(int index, bool visible)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.SetPinVisible(this, index, visible);
        }

        /// <summary>
        /// Sets the Z-Index (drawing order) of the specified foam pin
        /// </summary>
        /// <param name="index">The foam pins items index</param>
        /// <param name="zIndex">The Z-Index value. Must be positive</param>
        public void SetZIndex(int index, int zIndex)
        {
            this.Layer.Source.EnsureInitialized();
            if (zIndex < 0) return;

            FoamPinExtensions.SetPinZIndex(this, index, zIndex);
        }

        /// <summary>
        /// Sets the visible state of the foam pins description
        /// </summary>
        /// <param name="index">The foam pins items index</param>
        /// <param name="showDescription">The visible state boolean</param>
        public void SetShowDescription(int index, bool showDescription)
        {
            this.Layer.Source.EnsureInitialized();
            FoamPinExtensions.SetPinShowDescription(this, index, showDescription);
        }

        #endregion
    }
}
