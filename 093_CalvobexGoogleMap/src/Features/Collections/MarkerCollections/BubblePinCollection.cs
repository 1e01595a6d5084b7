/*
 * Keeps an ordered list of bubble pins for one BubblePinLayer and mirrors changes onto that
 * layer's marker overlay. Each pin is addressed by the layer's Id plus its position in the list.
 * Each public method first calls the layer's _chamber.Invoke() and then does its work, mostly
 * through an internal underscore method that skips that call. The add, remove and per-flag
 * internal methods await the overlay call before touching the local list or pin, which keeps list
 * positions and overlay indexes aligned. Icon paths are rebuilt from the pin's own display
 * settings for its current mode, falling back to the layer's settings for that mode.
 */
namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using System.Threading.Tasks;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.Markers;
    using Calvobex.GoogleMap.Features.Markers;
    using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;

    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Built with internal access and starts empty; the layer given to the constructor stays fixed
    /// because the private setters are not called here.
    /// </summary>
    public sealed class BubblePinCollection
    {
        /// <summary>
        /// Owning layer: it supplies the overlay Id, the marker overlay, fallback display settings
        /// and the default flags applied on add.
        /// </summary>
        private
        BubblePinLayer _bubblepinLayer;

        /// <summary>
        /// Local copy of the pins, where position i must match marker index i in the overlay for
        /// the layer's Id, since every per-pin overlay call passes the list index.
        /// </summary>
        private
        List<BubblePin> _bubblepins;

        internal
        BubblePinCollection(BubblePinLayer bubblepinLayer)
        {
            this._bubblepinLayer = bubblepinLayer;
            this._bubblepins = new List<BubblePin>();
        }

        internal
        BubblePinLayer _layer
        {
            get => this._bubblepinLayer;
            private set => this._bubblepinLayer = value;
        }

        internal
        List<BubblePin> _items
        {
            get => this._bubblepins;
            private set => this._bubblepins = value;
        }

        /// <summary>
        /// Reads the local list only; an index outside 0..Count-1 throws
        /// ArgumentOutOfRangeException from List.
        /// </summary>
        public
        BubblePin this[int i]
        {
            get
            {
                return this._bubblepins[i];
            }
        }

        public
        Int32 Count
        {
            get
            {
                return this._bubblepins.Count;
            }
        }

        /// <summary>
        /// Adds the pin with whatever display mode and settings it already carries; _addAsync fills
        /// in missing settings from the layer.
        /// </summary>
        public
        async Task AddAsync(BubblePin pin)
        {
            // Every public method calls this before doing anything else.
            this._layer._chamber.Invoke();

            await this._addAsync(item: pin);
        }

        /// <summary>
        /// Stores both the Original and Highlight settings whatever displayMode is, so a later
        /// SetDisplayModeAsync finds them. A null for the active mode's settings makes _addAsync
        /// use the layer's settings.
        /// </summary>
        public
        async Task AddAsync(
            BubblePin pin,
            EFeatureDisplayMode displayMode,
            BubblePinDisplaySettings displaySettings,
            BubblePinDisplaySettings highlightDisplaySettings)
        {
            this._layer._chamber.Invoke();

            pin.DisplayMode = displayMode;

            pin.SetDisplaySettings(
                EFeatureDisplayMode.Original,
                displaySettings);

            pin.SetDisplaySettings(
                EFeatureDisplayMode.Highlight,
                highlightDisplaySettings);

            await this._addAsync(
                item: pin);
        }

        public
        async Task SetDisplaySettingsAsync(
            Int32 index,
            EFeatureDisplayMode displayMode,
            BubblePinDisplaySettings displaySettings)
        {
            this._layer._chamber.Invoke();

            await this._setDisplaySettingsAsync(
                index,
                displayMode,
                displaySettings);
        }

        /// <summary>
        /// Changes the pin first and then pushes a rebuilt icon. Settings stored for a mode other
        /// than the pin's current one do not change the icon until the mode is switched.
        /// </summary>
        internal
        async Task _setDisplaySettingsAsync(
            Int32 index,
            EFeatureDisplayMode displayMode,
            BubblePinDisplaySettings displaySettings)
        {
            this._bubblepins[index].SetDisplaySettings(
                displayMode,
                displaySettings);

            await this._updateAsync(
                index);
        }

        public
        async Task SetDisplayModeAsync(
            Int32 index,
            EFeatureDisplayMode displayMode)
        {
            this._layer._chamber.Invoke();

            // The mode selects which stored settings _updateAsync uses to build the icon.
            this._bubblepins[index].DisplayMode = displayMode;

            await this._updateAsync(
                index);
        }

        public
        async Task SetDescriptionAsync(
            Int32 index,
            String description)
        {
            this._layer._chamber.Invoke();

            // Null and empty descriptions are both replaced by Resource1.EmptyString, so the pin
            // never stores null here.
            this._bubblepins[index].Description = String.IsNullOrEmpty(description) == true ?
                Resource1.EmptyString :
                description;

            await this._updateAsync(
                index);
        }

        public
        async Task SetTextAsync(
            Int32 index,
            String text)
        {
            this._layer._chamber.Invoke();

            // Text is passed to GetIconPath in _updateAsync, so changing it rebuilds the icon.
            // Null and empty values are replaced in the same way as descriptions.
            this._bubblepins[index].Text = String.IsNullOrEmpty(text) == true ?
                Resource1.EmptyString :
                text;

            await this._updateAsync(
                index);
        }

        public
        async Task SetOptionsAsync(
        Int32 index,
        String description,
        String text,
        BubblePinDisplaySettings displaySettings,
        BubblePinDisplaySettings highlightDisplaySettings)
        {
            // Sets all four values and then sends a single overlay update rather than one per
            // value.
            this._layer._chamber.Invoke();

            this._bubblepins[index].Description = String.IsNullOrEmpty(description) == true ?
                Resource1.EmptyString :
                description;
            this._bubblepins[index].Text = String.IsNullOrEmpty(text) == true ?
                Resource1.EmptyString :
                text;

            this._bubblepins[index].SetDisplaySettings(
                EFeatureDisplayMode.Original,
                displaySettings);
            this._bubblepins[index].SetDisplaySettings(
                EFeatureDisplayMode.Highlight,
                highlightDisplaySettings);

            await this._updateAsync(
                index);
        }

        /// <summary>
        /// Only moves the marker; the icon and description are not resent.
        /// </summary>
        public
        async Task SetLocationAsync(
            Int32 index,
            Double lat,
            Double lng)
        {
            this._layer._chamber.Invoke();

            await this._setLocationAsync(
                index,
                lat,
                lng);
        }

        public
        async Task RemoveAsync(
            Int32 index)
        {
            this._layer._chamber.Invoke();

            await this._removeAsync(
                index);
        }

        public
        async Task RemoveAllAsync()
        {
            this._layer._chamber.Invoke();

            await this._removeAllAsync();
        }

        public
        async Task SetInspectableAsync(
            Int32 index,
            bool inspectable)
        {
            this._layer._chamber.Invoke();

            await this._setInspectableAsync(
                index,
                inspectable);
        }

        public
        async Task SetClickableAsync(
            Int32 index,
            bool clickable)
        {
            this._layer._chamber.Invoke();

            await this._setClickableAsync(
                index,
                clickable);
        }

        public
        async Task SetDoubleClickableAsync(
            Int32 index,
            bool doubleClickable)
        {
            this._layer._chamber.Invoke();

            await this._setDoubleClickableAsync(
                index,
                doubleClickable);
        }

        public
        async Task SetVisibleAsync(
            Int32 index,
            Boolean visible)
        {
            this._layer._chamber.Invoke();

            await this._setVisibleAsync(
                index,
                visible);
        }

        public
        async Task SetZIndexAsync(
            Int32 index,
            Int32 zIndex)
        {
            this._layer._chamber.Invoke();

            // Negative values are ignored without an error. For example, SetZIndexAsync(2, -1)
            // returns after the _chamber call and leaves both the overlay and the pin unchanged.
            if (zIndex < 0)
            {
                return;
            }

            await this._setZIndexAsync(index, zIndex);
        }

        public
        async Task SetDraggableAsync(
            Int32 index,
            bool draggable)
        {
            this._layer._chamber.Invoke();

            await this._setDraggableAsync(
                index,
                draggable);
        }

        public
        async Task SetShowDescriptionAsync(
            Int32 index,
            Boolean showDescription)
        {
            this._layer._chamber.Invoke();

            await this._setShowDescriptionAsync(
                index,
                showDescription);
        }

        /// <summary>
        /// No index is passed to the overlay. The pin is appended to the list only after the
        /// overlay call completes, so an exception from that call leaves the list unchanged.
        /// </summary>
        internal
        async Task _addAsync(
            BubblePin item)
        {
            BubblePinDisplaySettings displaySettings;

            displaySettings = item.GetDisplaySettings(
                item.DisplayMode);

            // For example, a pin in Highlight mode with no Highlight settings of its own uses the
            // layer's Highlight settings. The cast requires the layer to return
            // BubblePinDisplaySettings.
            if (displaySettings == null)
            {
                displaySettings = (BubblePinDisplaySettings)this._bubblepinLayer._getDisplaySettings(item.DisplayMode);
            }

            // The path is built from the chosen settings, the current image collection and the
            // pin's text, then passed through ImageCollection.GetPath before it reaches the
            // overlay.
            var iconPath = PointIconDrawingUtility.GetIconPath(
                displaySettings,
                ImageCollection.Current,
                item.Text);

            iconPath = ImageCollection.GetPath(iconPath);

            // These seven flags are copied from the layer and overwrite any values already set on
            // the pin. To change them for one pin, call the Set...Async methods after adding it.
            item.ShowDescription = this._bubblepinLayer.GetShowDescription();
            item.Inspectable = this._bubblepinLayer.GetInspectable();
            item.Clickable = this._bubblepinLayer.GetClickable();
            item.DoubleClickable = this._bubblepinLayer.GetDoubleClickable();
            item.Visible = this._bubblepinLayer.GetVisible();
            item.ZIndex = this._bubblepinLayer.GetZIndex();
            item.Draggable = this._bubblepinLayer.GetDraggable();

            await this._layer._markerOverlay.AddAsync(
                id: this._bubblepinLayer.Id,
                lat: item.Lat,
                lng: item.Lng,
                iconPath: iconPath,
                description: Terminator.NullFilter(item.Description),
                showDescription: item.ShowDescription,
                inspectable: item.Inspectable,
                clickable: item.Clickable,
                doubleClickable: item.DoubleClickable,
                visible: item.Visible,
                zIndex: item.ZIndex,
                draggable: item.Draggable);

            this._bubblepins.Add(item);
        }

        /// <summary>
        /// Removes from the overlay first and then from the list, so indexes shift in both
        /// together. For example, after removing index 1 of three pins, the former index 2 becomes
        /// index 1.
        /// </summary>
        internal
        async Task _removeAsync(
            Int32 index)
        {
            await this._layer._markerOverlay.RemoveAsync(
                id: this._bubblepinLayer.Id,
                index: index);

            this._bubblepins.RemoveAt(index);
        }

        internal
        async Task _removeAllAsync()
        {
            // Clears every marker under the layer's Id and then the local list, leaving Count at
            // 0.
            await this._layer._markerOverlay.RemoveAllAsync(
                id: this._bubblepinLayer.Id);

            this._bubblepins.Clear();
        }

        /// <summary>
        /// Resends only the icon path and description, using the same settings fallback as
        /// _addAsync. Flags and location are sent by their own setters.
        /// </summary>
        internal
        async Task _updateAsync(
            Int32 index)
        {
            var item = this._bubblepins[index];

            var displaySettings = item.GetDisplaySettings(item.DisplayMode);

            if (displaySettings == null)
            {
                displaySettings = (BubblePinDisplaySettings)this._bubblepinLayer._getDisplaySettings(item.DisplayMode);
            }

            var iconPath = PointIconDrawingUtility.GetIconPath(
                displaySettings,
                ImageCollection.Current,
                item.Text);

            iconPath = ImageCollection.GetPath(iconPath);

            await this._layer._markerOverlay.UpdateAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                iconPath: iconPath,
                description: Terminator.NullFilter(item.Description));
        }

        /// <summary>
        /// This and the following setters update the overlay first and store the value on the pin
        /// only after that call completes, so a failing overlay call leaves the pin's stored value
        /// unchanged.
        /// </summary>
        internal
        async Task _setVisibleAsync(
            Int32 index,
            Boolean visible)
        {
            await this._layer._markerOverlay.SetVisibleAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                visible: visible);

            this._bubblepins[index].Visible = visible;
        }

        internal
        async Task _setInspectableAsync(
            Int32 index,
            bool inspectable)
        {
            await this._layer._markerOverlay.SetInspectableAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                inspectable: inspectable);

            this._bubblepins[index].Inspectable = inspectable;
        }

        internal
        async Task _setClickableAsync(
            Int32 index,
            bool clickable)
        {
            await this._layer._markerOverlay.SetClickableAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                clickable: clickable);

            this._bubblepins[index].Clickable = clickable;
        }

        internal
        async Task _setDoubleClickableAsync(
            Int32 index,
            bool doubleClickable)
        {
            await this._layer._markerOverlay.SetDoubleClickableAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                doubleClickable: doubleClickable);

            this._bubblepins[index].DoubleClickable = doubleClickable;
        }

        /// <summary>
        /// No range check is done here; the guard against negative values exists only in
        /// SetZIndexAsync.
        /// </summary>
        internal
        async Task _setZIndexAsync(
            Int32 index,
            Int32 zIndex)
        {
            await this._layer._markerOverlay.SetZIndexAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                zIndex: zIndex);

            this._bubblepins[index].ZIndex = zIndex;
        }

        internal
        async Task _setDraggableAsync(
            Int32 index,
            bool draggable)
        {
            await this._layer._markerOverlay.SetDraggableAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                draggable: draggable);

            this._bubblepins[index].Draggable = draggable;
        }

        internal
        async Task _setShowDescriptionAsync(
            Int32 index,
            Boolean showDescription)
        {
            await this._layer._markerOverlay.SetShowDescriptionAsync(
                id: this._bubblepinLayer.Id,
                index: index,
                showDescription: showDescription);

            this._bubblepins[index].ShowDescription = showDescription;
        }

        internal
        async Task _setLocationAsync(
            Int32 index,
            Double lat,
            Double lng)
        {
            // Arguments are passed by position in the order layer Id, index, lat, lng.
            await this._layer._markerOverlay.SetLocationAsync(
                this._bubblepinLayer.Id,
                index,
                lat,
                lng);

            this._bubblepins[index].Lat = lat;

            this._bubblepins[index].Lng = lng;
        }
    }
}
