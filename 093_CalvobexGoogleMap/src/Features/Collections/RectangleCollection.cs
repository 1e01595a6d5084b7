/*
 * Keeps an ordered local list of rectangles in step with one map rectangle layer by sending each
 * change to that layer's helper, addressed by the layer Id and the rectangle's list index. Each
 * public method first calls the layer's OnEditMethodInvokingEvent and then an internal method that
 * does the work. The internal methods call the helper first and then update the local Rectangle,
 * so a helper call that throws leaves local state unchanged. Colours are resolved from the
 * rectangle's settings for its current display mode, falling back to the layer's defaults when
 * none are set.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;

namespace Calvobex.GoogleMap.Features.Collections
{
    public sealed class RectangleCollection
    {
        /// <summary>
        /// Owning layer. It supplies the Id and helper used in every helper call, the default
        /// display settings, the layer-wide flags copied onto new rectangles, and the edit event
        /// raised by the public methods.
        /// </summary>
        internal RectangleLayer _rectangleLayer
        {
            get;
            private set;
        }

        /// <summary>
        /// List positions are the indexes passed to the helper, so a rectangle's index is its
        /// position here. A removal shifts later rectangles down by one.
        /// </summary>
        internal List<Rectangle> _rectangles
        {
            get;
            private set;
        }

        internal RectangleCollection(RectangleLayer rectangleLayer)
        {
            _rectangleLayer = rectangleLayer;
            _rectangles = new List<Rectangle>();
        }

        /// <summary>
        /// Reads the local list only, with no helper call. An index outside 0 to Count-1 makes
        /// List&lt;T&gt; throw ArgumentOutOfRangeException.
        /// </summary>
        public Rectangle this[int i] => _rectangles[i];

        public int Count => _rectangles.Count;

        public async Task AddAsync(Rectangle rectangle)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await AddRectangleAsync(rectangle);
        }

        /// <summary>
        /// Both settings objects are stored on the rectangle before it is added. AddRectangleAsync
        /// then uses only the one matching displayMode. For example, Highlight sends
        /// highlightDisplaySettings, and a null entry falls back to the layer default.
        /// </summary>
        public async Task AddAsync(Rectangle rectangle, EFeatureDisplayMode displayMode, RectangleDisplaySettings displaySettings, RectangleDisplaySettings highlightDisplaySettings)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            rectangle.DisplayMode = displayMode;
            rectangle.SetDisplaySettingsInternal(EFeatureDisplayMode.Overview, displaySettings);
            rectangle.SetDisplaySettingsInternal(EFeatureDisplayMode.Highlight, highlightDisplaySettings);

            await AddRectangleAsync(rectangle);
        }

        public async Task SetDisplaySettingsAsync(int rectangleIndex, EFeatureDisplayMode displayMode, RectangleDisplaySettings displaySettings)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleDisplaySettingsInternalAsync(rectangleIndex, displayMode, displaySettings);
        }

        /// <summary>
        /// The mode is changed locally before the style call. If the helper call throws, the local
        /// mode keeps the new value.
        /// </summary>
        public async Task SetDisplayModeAsync(int rectangleIndex, EFeatureDisplayMode displayMode)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            _rectangles[rectangleIndex].DisplayMode = displayMode;
            await SetRectangleStyleAsync(rectangleIndex);
        }

        public async Task SetBoundsAsync(int rectangleIndex, LatLngBounds bounds)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleBoundsAsync(rectangleIndex, bounds);
        }

        public async Task RemoveAsync(int rectangleIndex)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await RemoveRectangleAsync(rectangleIndex);
        }

        public async Task RemoveAllAsync()
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await RemoveRectangleAllAsync();
        }

        public async Task SetInspectableAsync(int rectangleIndex, bool inspectable)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleInspectableAsync(rectangleIndex, inspectable);
        }

        public async Task SetClickableAsync(int rectangleIndex, bool clickable)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleClickableAsync(rectangleIndex, clickable);
        }

        public async Task SetDoubleClickableAsync(int rectangleIndex, bool doubleClickable)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleDoubleClickableAsync(rectangleIndex, doubleClickable);
        }

        public async Task SetVisibleAsync(int rectangleIndex, bool visible)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleVisibleAsync(rectangleIndex, visible);
        }

        public async Task SetZIndexAsync(int rectangleIndex, int zIndex)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            // A negative z-index is ignored silently after the edit event has already been raised.
            // For example, -1 sends nothing and leaves the stored ZIndex as it was.
            if (zIndex < 0)
            {
                return;
            }
            await SetRectangleZIndexAsync(rectangleIndex, zIndex);
        }

        public async Task SetDraggableAsync(int rectangleIndex, bool draggable)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleDraggableAsync(rectangleIndex, draggable);
        }

        public async Task SetEditableAsync(int rectangleIndex, bool editable)
        {
            _rectangleLayer.OnEditMethodInvokingEvent();
            await SetRectangleEditableAsync(rectangleIndex, editable);
        }

        /// <summary>
        /// The layer's current flags overwrite any flag values already set on the rectangle before
        /// they are sent.
        /// </summary>
        internal async Task AddRectangleAsync(Rectangle rectangle)
        {
            // Falls back to the layer default for this mode when the rectangle has no settings
            // stored for it.
            RectangleDisplaySettings displaySettings = rectangle.GetDisplaySettings(rectangle.DisplayMode);
            if (displaySettings == null)
            {
                displaySettings = (RectangleDisplaySettings)_rectangleLayer.GetDefaultDisplaySettings(rectangle.DisplayMode);
            }
            rectangle.Inspectable = _rectangleLayer.GetInspectable();
            rectangle.Clickable = _rectangleLayer.GetClickable();
            rectangle.DoubleClickable = _rectangleLayer.GetDoubleClickable();
            rectangle.Visible = _rectangleLayer.GetVisible();
            rectangle.ZIndex = _rectangleLayer.GetZIndex();
            rectangle.Draggable = _rectangleLayer.GetDraggable();
            rectangle.Editable = _rectangleLayer.GetEditable();
            // Colours are sent as CSS colour strings, and opacity and weight are sent as stored.
            // The rectangle's index on the helper side is the list Count before this call.
            var result = await _rectangleLayer._rectangleLayerHelper.AddRectangleAsync(_rectangleLayer.Id, rectangle.Bounds, displaySettings.StrokeColor.ToCssColorString(), displaySettings.StrokeOpacity, displaySettings.StrokeWeight, displaySettings.FillColor.ToCssColorString(), displaySettings.FillOpacity, rectangle.Inspectable, rectangle.Clickable, rectangle.DoubleClickable, rectangle.Visible, rectangle.ZIndex, rectangle.Draggable, rectangle.Editable);
            // The rectangle is appended only after the helper call completes. If the helper
            // throws, the list is unchanged.
            _rectangles.Add(rectangle);
        }

        /// <summary>
        /// The helper is called before the local removal. Afterwards the indexes of later
        /// rectangles drop by one: removing index 1 of three moves the old index 2 to index 1.
        /// </summary>
        internal async Task RemoveRectangleAsync(int rectangleIndex)
        {
            await _rectangleLayer._rectangleLayerHelper.RemoveRectangleAsync(_rectangleLayer.Id, rectangleIndex);
            _rectangles.RemoveAt(rectangleIndex);
        }

        /// <summary>
        /// Clears the whole layer through the helper, then empties the list. Indexes start again
        /// from 0 for the next add.
        /// </summary>
        internal async Task RemoveRectangleAllAsync()
        {
            await _rectangleLayer._rectangleLayerHelper.RemoveRectangleAllAsync(_rectangleLayer.Id);
            _rectangles.Clear();
        }

        /// <summary>
        /// Settings are stored for the given mode even when it is not the rectangle's current mode.
        /// Storing Highlight settings while in Overview mode re-sends the unchanged Overview style.
        /// </summary>
        internal async Task SetRectangleDisplaySettingsInternalAsync(int rectangleIndex, EFeatureDisplayMode displayMode, RectangleDisplaySettings displaySettings)
        {
            _rectangles[rectangleIndex].SetDisplaySettingsInternal(displayMode, displaySettings);
            await SetRectangleStyleAsync(rectangleIndex);
        }

        /// <summary>
        /// Sends only stroke and fill values. Bounds and flags are not resent.
        /// </summary>
        internal async Task SetRectangleStyleAsync(int rectangleIndex)
        {
            // The stored settings for the current display mode are looked up here.
            RectangleDisplaySettings displaySettings = _rectangles[rectangleIndex].GetDisplaySettings(_rectangles[rectangleIndex].DisplayMode);
            if (displaySettings == null)
            {
                displaySettings = (RectangleDisplaySettings)_rectangleLayer.GetDefaultDisplaySettings(_rectangles[rectangleIndex].DisplayMode);
            }
            await _rectangleLayer._rectangleLayerHelper.SetRectangleStyleAsync(_rectangleLayer.Id, rectangleIndex, displaySettings.StrokeColor.ToCssColorString(), displaySettings.StrokeOpacity, displaySettings.StrokeWeight, displaySettings.FillColor.ToCssColorString(), displaySettings.FillOpacity);
        }

        /// <summary>
        /// The same order holds for this setter and the ones below it: helper first, then the local
        /// field. If the helper throws, the local value stays old.
        /// </summary>
        internal async Task SetRectangleBoundsAsync(int rectangleIndex, LatLngBounds bounds)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleBoundsAsync(_rectangleLayer.Id, rectangleIndex, bounds);
            _rectangles[rectangleIndex].Bounds = bounds;
        }

        internal async Task SetRectangleInspectableAsync(int rectangleIndex, bool inspectable)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleInspectableAsync(_rectangleLayer.Id, rectangleIndex, inspectable);
            _rectangles[rectangleIndex].Inspectable = inspectable;
        }

        internal async Task SetRectangleClickableAsync(int rectangleIndex, bool clickable)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleClickableAsync(_rectangleLayer.Id, rectangleIndex, clickable);
            _rectangles[rectangleIndex].Clickable = clickable;
        }

        internal async Task SetRectangleDoubleClickableAsync(int rectangleIndex, bool doubleClickable)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleDoubleClickableAsync(_rectangleLayer.Id, rectangleIndex, doubleClickable);
            _rectangles[rectangleIndex].DoubleClickable = doubleClickable;
        }

        internal async Task SetRectangleVisibleAsync(int rectangleIndex, bool visible)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleVisibleAsync(_rectangleLayer.Id, rectangleIndex, visible);
            _rectangles[rectangleIndex].Visible = visible;
        }

        /// <summary>
        /// Performs no range check; the non-negative check is only in SetZIndexAsync.
        /// </summary>
        internal async Task SetRectangleZIndexAsync(int rectangleIndex, int zIndex)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleZIndexAsync(_rectangleLayer.Id, rectangleIndex, zIndex);
            _rectangles[rectangleIndex].ZIndex = zIndex;
        }

        internal async Task SetRectangleDraggableAsync(int rectangleIndex, bool draggable)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleDraggableAsync(_rectangleLayer.Id, rectangleIndex, draggable);
            _rectangles[rectangleIndex].Draggable = draggable;
        }

        internal async Task SetRectangleEditableAsync(int rectangleIndex, bool editable)
        {
            await _rectangleLayer._rectangleLayerHelper.SetRectangleEditableAsync(_rectangleLayer.Id, rectangleIndex, editable);
            _rectangles[rectangleIndex].Editable = editable;
        }
    }
}
