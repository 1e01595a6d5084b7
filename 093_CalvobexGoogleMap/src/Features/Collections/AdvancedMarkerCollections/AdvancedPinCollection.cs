using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;
using Calvobex.GoogleMap.Features.AdvancedMarkers;
using Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers;

namespace Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections
{
    /// <summary>
    /// Represents a collection of Advanced Pins.
    /// </summary>
    public sealed class AdvancedPinCollection
    {
        /// <summary>
        /// The owning layer supplies the page id, the WebView used for script calls, and the
        /// defaults for new pins.
        /// </summary>
        internal AdvancedPinLayer FeatureLayer { get; private set; }

        /// <summary>
        /// Local mirror of the pins on the page, kept in page order. Positions here are the indexes
        /// sent in every script call.
        /// </summary>
        internal List<AdvancedPin> Items { get; private set; }

        internal AdvancedPinCollection(AdvancedPinLayer featureLayer)
        {
            this.FeatureLayer = featureLayer;
            this.Items = new List<AdvancedPin>();
        }

        /// <summary>
        /// Gets a concrete collection item at a given zero-based index.
        /// </summary>
        /// <param name="i">Zero-based index.</param>
        public AdvancedPin this[int i] => this.Items[i];

        /// <summary>
        /// Gets the number of collection items.
        /// </summary>
        public int Count => this.Items.Count;

        /// <summary>
        /// Adds a new collection item using its default display settings.
        /// </summary>
        /// <param name="pin">AdvancedPin object.</param>
        public async Task AddAsync(AdvancedPin pin)
        {
            // Each public method checks that the layer is open before touching Items or the page.
            // The internal Async* methods mostly skip this check and rely on callers.
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncAddFeature(pin);
        }

        /// <summary>
        /// Adds a new collection item using customized display settings.
        /// </summary>
        /// <param name="pin">AdvancedPin object.</param>
        /// <param name="displayMode">Visualization type.</param>
        /// <param name="displaySettings">AdvancedPinDisplaySettings object.</param>
        /// <param name="highlightDisplaySettings">Optional AdvancedPinDisplaySettings object.</param>
        public async Task AddAsync(
            AdvancedPin pin, EFeatureDisplayMode displayMode, AdvancedPinDisplaySettings displaySettings,
            AdvancedPinDisplaySettings highlightDisplaySettings)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            pin.DisplayMode = displayMode;
            // Both modes are stored before adding. A null argument leaves that mode to the layer
            // default through the fallback in AsyncAddFeature.
            pin.SetDisplaySettings(EFeatureDisplayMode.Default, displaySettings);
            pin.SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);
            await this.AsyncAddFeature(pin);
        }

        /// <summary>
        /// Sets the display settings of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="displayMode">Visualization type.</param>
        /// <param name="displaySettings">AdvancedPinDisplaySettings object.</param>
        public async Task SetDisplaySettingsAsync(int index, EFeatureDisplayMode displayMode, AdvancedPinDisplaySettings displaySettings)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetDisplaySettings(index, displayMode, displaySettings);
        }

        internal async Task AsyncSetDisplaySettings(int index, EFeatureDisplayMode displayMode, AdvancedPinDisplaySettings displaySettings)
        {
            // This also runs the open check, so calls through SetDisplaySettingsAsync check twice.
            this.FeatureLayer.EnsureOpened.Invoke();
            // Settings for a mode other than the pin's current DisplayMode are stored but still
            // trigger a resend. That resend shows the current mode, so the look does not change
            // yet.
            this.Items[index].SetDisplaySettings(displayMode, displaySettings);
            await this.AsyncApplyDisplaySettings(index);
        }

        /// <summary>
        /// Sets the display mode of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="displayMode">Visualization type.</param>
        public async Task SetDisplayModeAsync(int index, EFeatureDisplayMode displayMode)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            // The mode is stored before the apply call because AsyncApplyDisplaySettings reads
            // DisplayMode to choose which settings to send.
            this.Items[index].DisplayMode = displayMode;
            await this.AsyncApplyDisplaySettings(index);
        }

        /// <summary>
        /// Sets the description of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="description">Description.</param>
        public async Task SetDescriptionAsync(int index, string description)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetDescription(index, description);
        }

        /// <summary>
        /// Sets the location of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="lat">Latitude.</param>
        /// <param name="lng">Longitude.</param>
        public async Task SetLocationAsync(int index, double lat, double lng)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetLocation(index, lat, lng);
        }

        /// <summary>
        /// Sets the altitude of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="altitude">Altitude.</param>
        public async Task SetAltitudeAsync(int index, double altitude)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetAltitude(index, altitude);
        }

        /// <summary>
        /// Sets the collision behavior of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="collisionBehavior">Collision behavior.</param>
        public async Task SetCollisionBehaviorAsync(int index, ECollisionBehavior collisionBehavior)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetCollisionBehavior(index, collisionBehavior);
        }

        /// <summary>
        /// Removes a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        public async Task RemoveAsync(int index)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncRemove(index);
        }

        /// <summary>
        /// Removes all collection items.
        /// </summary>
        public async Task RemoveAllAsync()
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncRemoveAll();
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index is inspectable (highlighted) when hovered.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="inspectable">Inspectable.</param>
        public async Task SetInspectableAsync(int index, bool inspectable)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetInspectable(index, inspectable);
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index is clickable ('click' event).
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="clickable">Clickable.</param>
        public async Task SetClickableAsync(int index, bool clickable)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetClickable(index, clickable);
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index is double clickable ('dblclick' event).
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="doubleClickable">Double clickable.</param>
        public async Task SetDoubleClickableAsync(int index, bool doubleClickable)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetDoubleClickable(index, doubleClickable);
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index is visible.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="visible">Visible.</param>
        public async Task SetVisibleAsync(int index, bool visible)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetVisible(index, visible);
        }

        /// <summary>
        /// Sets the Z-Index of a collection item at a given zero-based index.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="zIndex">Z index.</param>
        public async Task SetZIndexAsync(int index, int zIndex)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            // A negative Z index is ignored without error or page call, so the pin keeps its
            // previous value. Zero is accepted.
            if (zIndex < 0)
            {
                return;
            }

            await this.AsyncSetZIndex(index, zIndex);
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index is draggable.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="draggable">Draggable.</param>
        public async Task SetDraggableAsync(int index, bool draggable)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetDraggable(index, draggable);
        }

        /// <summary>
        /// Sets whether a collection item at a given zero-based index shows its description.
        /// </summary>
        /// <param name="index">Zero-based index.</param>
        /// <param name="showDescription">Show description.</param>
        public async Task SetShowDescriptionAsync(int index, bool showDescription)
        {
            this.FeatureLayer.EnsureOpened.Invoke();
            await this.AsyncSetShowDescription(index, showDescription);
        }

        internal async Task AsyncAddFeature(AdvancedPin feature)
        {
            // Validate DisplaySettings.
            var displaySettings = feature.GetDisplaySettings(feature.DisplayMode);
            // A pin with no settings for its current mode falls back to the layer default for that
            // mode. The fallback is used only for this call and is not stored on the pin.
            if (displaySettings == null)
            {
                displaySettings = (AdvancedPinDisplaySettings)this.FeatureLayer.GetDefaultDisplaySettings(feature.DisplayMode);
            }

            var cssColor = displaySettings.FillColor;
            string fillColorString = cssColor.ToCssColorString();

            cssColor = displaySettings.GlyphColor;
            string glyphColorString = cssColor.ToCssColorString();

            cssColor = displaySettings.BorderColor;
            string borderColorString = cssColor.ToCssColorString();

            // Inspectable, Clickable, DoubleClickable, Visible, ZIndex, Draggable and
            // ShowDescription are always overwritten with the layer's current values, so any
            // values set on the pin before adding are discarded.
            feature.Inspectable = this.FeatureLayer.GetInspectable();
            feature.Clickable = this.FeatureLayer.GetClickable();
            feature.DoubleClickable = this.FeatureLayer.GetDoubleClickable();
            feature.Visible = this.FeatureLayer.GetVisible();
            feature.ZIndex = this.FeatureLayer.GetZIndex();
            feature.Draggable = this.FeatureLayer.GetDraggable();
            feature.ShowDescription = this.FeatureLayer.GetShowDescription();

            // The page call comes before Items.Add, so if the script call throws the pin is not
            // stored and the local list stays in step with the page. The new pin's page index is
            // the current Count, which is the index later Set*Async calls use.
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').addAdvancedMarker({1}, {2}, {3}, {4}, " +
                "'{5}', '{6}', {7}, '{8}', " +
                "{9}, {10}, {11}, " +
                "{12}, {13}, {14}, " +
                "{15}, {16}, {17})",
                this.FeatureLayer.Id, feature.Lat, feature.Lng, feature.Altitude, (int)feature.CollisionBehavior,
                fillColorString, glyphColorString, displaySettings.ShowGlyph, borderColorString,
                displaySettings.Scale, feature.Description.WrappedToJsHtmlScript(), feature.ShowDescription,
                feature.Inspectable, feature.Clickable, feature.DoubleClickable,
                feature.Visible, feature.ZIndex, feature.Draggable);

            // Items must hold pins in the same order as the page layer, since every other method
            // addresses a pin by its position in this list.
            this.Items.Add(feature);
        }

        internal async Task AsyncSetDescription(int index, string description)
        {
            var pin = this.Items[index];
            // A null or empty description is replaced by the pin's default text rather than sent
            // as empty. The stored and sent description is therefore never empty.
            pin.Description = !string.IsNullOrEmpty(description) ? description : AdvancedPin.DefaultFormatDescription();

            // The description is passed through WrappedToJsHtmlScript before it is put into the
            // script. Raw text could break the generated JavaScript call.
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setText({1}, {2})",
                this.FeatureLayer.Id, index, pin.Description.WrappedToJsHtmlScript());
        }

        /// <summary>
        /// Sends only the look (colors, glyph, border, scale) for the pin's current DisplayMode.
        /// Settings stored for another mode take effect only after SetDisplayModeAsync switches to
        /// it.
        /// </summary>
        internal async Task AsyncApplyDisplaySettings(int index)
        {
            var pin = this.Items[index];

            // Validate DisplaySettings.
            var displaySettings = pin.GetDisplaySettings(pin.DisplayMode);
            // Same fallback as when adding: a missing per-mode setting uses the layer default for
            // the pin's current display mode.
            if (displaySettings == null)
            {
                displaySettings = (AdvancedPinDisplaySettings)this.FeatureLayer.GetDefaultDisplaySettings(pin.DisplayMode);
            }

            var cssColor = displaySettings.FillColor;
            string fillColorString = cssColor.ToCssColorString();

            cssColor = displaySettings.GlyphColor;
            string glyphColorString = cssColor.ToCssColorString();

            cssColor = displaySettings.BorderColor;
            string borderColorString = cssColor.ToCssColorString();

            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setData({1}, '{2}', " +
                "'{3}', {4}, '{5}', {6})",
                this.FeatureLayer.Id, index, fillColorString,
                glyphColorString, displaySettings.ShowGlyph, borderColorString, displaySettings.Scale);
        }

        internal async Task AsyncSetInspectable(int index, bool inspectable)
        {
            // In each setter the page call comes first and the local field is updated only after
            // it completes, so a failed call leaves the stored value unchanged. An out-of-range
            // index still reaches the page before Items throws.
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setInspectable({1}, {2})", this.FeatureLayer.Id, index, inspectable);
            this.Items[index].Inspectable = inspectable;
        }

        internal async Task AsyncSetClickable(int index, bool clickable)
        {
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setClickable({1}, {2})", this.FeatureLayer.Id, index, clickable);
            this.Items[index].Clickable = clickable;
        }

        internal async Task AsyncSetDoubleClickable(int index, bool doubleClickable)
        {
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setDoubleClickable({1}, {2})", this.FeatureLayer.Id, index, doubleClickable);
            this.Items[index].DoubleClickable = doubleClickable;
        }

        internal async Task AsyncSetVisible(int index, bool visible)
        {
            await this.FeatureLayer.Webview.ExecuteAsync("CalvobexMap.layers.getById('{0}').setVisible({1}, {2})", this.FeatureLayer.Id, index, visible);
            this.Items[index].Visible = visible;
        }

        internal async Task AsyncSetZIndex(int index, int zIndex)
        {
            await this.FeatureLayer.Webview.ExecuteAsync("CalvobexMap.layers.getById('{0}').setZIndex({1}, {2})", this.FeatureLayer.Id, index, zIndex);
            this.Items[index].ZIndex = zIndex;
        }

        internal async Task AsyncSetDraggable(int index, bool draggable)
        {
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setDraggable({1}, {2})", this.FeatureLayer.Id, index, draggable);
            this.Items[index].Draggable = draggable;
        }

        internal async Task AsyncSetShowDescription(int index, bool showDescription)
        {
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setShowText({1}, {2})", this.FeatureLayer.Id, index, showDescription);
            this.Items[index].ShowDescription = showDescription;
        }

        internal async Task AsyncSetLocation(int index, double lat, double lng)
        {
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setLocation({1}, {2}, {3})", this.FeatureLayer.Id, index, lat, lng);
            this.Items[index].Lat = lat;
            this.Items[index].Lng = lng;
        }

        internal async Task AsyncSetAltitude(int index, double altitude)
        {
            await this.FeatureLayer.Webview.ExecuteAsync("CalvobexMap.layers.getById('{0}').setAltitude({1}, {2})", this.FeatureLayer.Id, index, altitude);
            this.Items[index].Altitude = altitude;
        }

        internal async Task AsyncSetCollisionBehavior(int index, ECollisionBehavior collisionBehavior)
        {
            // The enum is sent as its integer value, matching the cast used when adding.
            await this.FeatureLayer.Webview.ExecuteAsync(
                "CalvobexMap.layers.getById('{0}').setCollisionBehavior({1}, {2})", this.FeatureLayer.Id, index, (int)collisionBehavior);
            this.Items[index].CollisionBehavior = collisionBehavior;
        }

        internal async Task AsyncRemove(int index)
        {
            // The page is updated first. If the script call fails, the pin stays in Items and no
            // index shifts.
            await this.FeatureLayer.Webview.ExecuteAsync("CalvobexMap.layers.getById('{0}').removeAdvancedMarker({1})", this.FeatureLayer.Id, index);
            // RemoveAt shifts every later pin down by one. Indexes held by callers for pins after
            // this one then point to the next pin, both here and on the page if it shifts the same
            // way.
            this.Items.RemoveAt(index);
        }

        internal async Task AsyncRemoveAll()
        {
            // The page is cleared before the list, so a failed call keeps all local pins. On an
            // empty collection the call is still sent.
            await this.FeatureLayer.Webview.ExecuteAsync("CalvobexMap.layers.getById('{0}').removeAllAdvancedMarkers()", this.FeatureLayer.Id);
            this.Items.Clear();
        }
    }
}
