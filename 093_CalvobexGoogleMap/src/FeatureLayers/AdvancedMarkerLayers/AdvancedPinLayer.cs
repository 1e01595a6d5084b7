using System;
using System.Threading.Tasks;
using Calvobex.GoogleMap.Data;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers
{
    /// <summary>
    /// Handles advanced pin layers on the map.
    /// </summary>
    public sealed class AdvancedPinLayer : FeatureLayer
    {
        #region fields

        /// <summary>
        /// These fields hold the value the layer last applied to all pins. A single pin may still
        /// differ if it was changed on its own since then.
        /// </summary>
        private bool _showDescription = true;
        private bool _inspectable;
        private bool _clickable = true;
        private bool _doubleClickable;
        private bool _visible = true;
        private int _zIndex;
        private bool _draggable;

        #endregion

        #region properties

        /// <summary>
        /// Collection of features in that layer.
        /// The feature will be updated with collection change.
        /// </summary>
        public AdvancedPinCollection Collection { get; private set; }

        #endregion

        #region constructor

        /// <summary>
        /// Layer-wide options start from the field defaults: description shown, clickable and
        /// visible on, inspectable, double click, dragging off, z-index 0. Normal and highlight
        /// appearance start as fresh settings, with highlight differing only by a light blue fill.
        /// </summary>
        internal AdvancedPinLayer(Action mapControl, MapInstance layerData,
            string layerName,
            object genericSettings = null)
            : base(mapControl, layerData, EFeatureLayerType.AdvancedPinLayer, layerName,
                displaySettings: new AdvancedPinDisplaySettings(),
                highlightDisplaySettings: new AdvancedPinDisplaySettings()
                { FillColor = CalvobexColor.LightBlue }, genericSettings)
        {
            // The collection is built with this layer as its owner, after the base constructor has
            // stored the display settings, so the collection can rely on them from the start.
            Collection = new AdvancedPinCollection(this);
        }

        #endregion

        #region Show Description

        /// <summary>
        /// Gets if description should be available
        /// </summary>
        public bool GetShowDescription() => _showDescription;

        /// <summary>
        /// Sets if description should be available
        /// </summary>
        /// <param name="showDescription">new value</param>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            // Every setter invokes edit mode before touching the field or the pins. Each then
            // stores the layer value first, so pins created later start from it, and pushes it to
            // each pin in index order.
            MapControl.InvokeInEditMode();
            _showDescription = showDescription;
            // Collection.Count is read again on each pass, so a pin added or removed while an
            // earlier await is pending changes how far the loop runs. An empty collection only
            // updates the stored value.
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetShowDescriptionAsync(i, showDescription);
        }

        #endregion

        #region Inspectable

        /// <summary>
        /// Gets if features should be inspectable
        /// </summary>
        public bool GetInspectable() => _inspectable;

        /// <summary>
        /// Sets if features should be inspectable
        /// </summary>
        /// <param name="inspectable">new value</param>
        public async Task SetInspectableAsync(bool inspectable)
        {
            MapControl.InvokeInEditMode();
            _inspectable = inspectable;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetInspectableAsync(i, inspectable);
        }

        #endregion

        #region Clickable

        /// <summary>
        /// Gets if features should be clickable
        /// </summary>
        public bool GetClickable() => _clickable;

        /// <summary>
        /// Sets if features should be clickable
        /// </summary>
        /// <param name="clickable">new value</param>
        public async Task SetClickableAsync(bool clickable)
        {
            MapControl.InvokeInEditMode();
            _clickable = clickable;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetClickableAsync(i, clickable);
        }

        #endregion

        #region Double Clickable

        /// <summary>
        /// Gets if features should be double click able
        /// </summary>
        public bool GetDoubleClickable() => _doubleClickable;

        /// <summary>
        /// Sets if features should be double click able
        /// </summary>
        /// <param name="doubleClickable">new value</param>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            MapControl.InvokeInEditMode();
            _doubleClickable = doubleClickable;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDoubleClickableAsync(i, doubleClickable);
        }

        #endregion

        #region Visible

        /// <summary>
        /// Gets if features should be visible
        /// </summary>
        public bool GetVisible() => _visible;

        /// <summary>
        /// Sets if features should be visible
        /// </summary>
        /// <param name="visible">new value</param>
        public async Task SetVisibleAsync(bool visible)
        {
            MapControl.InvokeInEditMode();
            _visible = visible;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetVisibleAsync(i, visible);
        }

        #endregion

        #region ZIndex

        /// <summary>
        /// Gets z-index of the features
        /// </summary>
        public int GetZIndex() => _zIndex;

        /// <summary>
        /// Sets z-index of the features
        /// </summary>
        /// <param name="zIndex">new value</param>
        public async Task SetZIndexAsync(int zIndex)
        {
            // Negative z-index values are ignored, and the call returns without changing the
            // stored value or any pin. Edit mode is still invoked first, so a rejected value
            // behaves like an accepted one as far as the map control is concerned.
            MapControl.InvokeInEditMode();
            if (zIndex < 0)
                return;
            _zIndex = zIndex;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetZIndexAsync(i, zIndex);
        }

        #endregion

        #region Draggable

        /// <summary>
        /// Gets if features should be draggable
        /// </summary>
        public bool GetDraggable() => _draggable;

        /// <summary>
        /// Sets if features should be draggable
        /// </summary>
        /// <param name="draggable">new value</param>
        public async Task SetDraggableAsync(bool draggable)
        {
            MapControl.InvokeInEditMode();
            _draggable = draggable;
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDraggableAsync(i, draggable);
        }

        #endregion

        #region Display Settings

        /// <summary>
        /// Gets display settings
        /// </summary>
        public AdvancedPinDisplaySettings GetDisplaySettings() =>
            (AdvancedPinDisplaySettings)GetLayerDisplaySettings(EFeatureDisplayMode.Normal);

        /// <summary>
        /// Sets the new display settings for all features
        /// </summary>
        /// <param name="displaySettings">new value</param>
        public async Task SetDisplaySettingsAsync(AdvancedPinDisplaySettings displaySettings)
        {
            MapControl.InvokeInEditMode();
            // The layer settings are stored before the loop, and each pin is passed null rather
            // than the new object. Each pin therefore has no settings of its own and takes its
            // normal appearance from the layer, so this order must stay.
            SetLayerDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.Normal, null);
        }

        #endregion

        #region Highlight Display Settings

        /// <summary>
        /// Gets highlight display settings
        /// </summary>
        public AdvancedPinDisplaySettings GetHighlightDisplaySettings() =>
            (AdvancedPinDisplaySettings)GetLayerDisplaySettings(EFeatureDisplayMode.Highlight);

        /// <summary>
        /// Sets the new highlight display settings for all features
        /// </summary>
        /// <param name="displaySettings">new value</param>
        public async Task SetHighlightDisplaySettingsAsync(AdvancedPinDisplaySettings displaySettings)
        {
            MapControl.InvokeInEditMode();
            // As with normal settings, the layer value must be stored first because each pin is
            // given null and takes its highlight appearance from the layer.
            SetLayerDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.Highlight, null);
        }

        #endregion
    }
}
