/*
 * Holds layer-wide settings for a group of glyph pins and pushes each change down to every pin in
 * the layer's collection. Each setter invokes the inherited Handler, stores the new value in a
 * private field, then awaits one collection call per pin index in order. Getters return that
 * field, so they reflect the last requested value even while pins are still being updated. Display
 * settings are stored through the base class rather than in fields, and their getters throw
 * instead of returning them.
 */
namespace Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers
{
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;
    using Calvobex.GoogleMap.Exceptions;
    using Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections;
    using Calvobex.GoogleMap.CalvobexData;
    using System.Threading.Tasks;

    public sealed class GlyphPinLayer : FeatureLayer
    {
        /// <summary>
        /// Descriptions, clicks and visibility start on, while inspection, double clicks and
        /// dragging start off and the z-index at zero; only the setters below change these fields.
        /// </summary>
        private bool _showDescription = true;
        private bool _inspectable;
        private bool _clickable = true;
        private bool _doubleClickable;
        private bool _visible = true;
        private int _zIndex;
        private bool _draggable;
        private GlyphPinCollection _collection;

        /// <summary>
        /// Hides the base Collection with the glyph-pin type; only the constructor assigns it, with
        /// this layer as owner, so it exists before any setter runs.
        /// </summary>
        public new GlyphPinCollection Collection
        {
            get => _collection;
            private set => _collection = value;
        }

        /// <summary>
        /// The base receives two new display settings objects, the second with a light-green fill,
        /// along with the glyph-pin layer type.
        /// </summary>
        internal GlyphPinLayer(
            System.Action view,
            MapInstance watermarkMgr,
            string layerName,
            object tag = null) : base(
            view,
            watermarkMgr,
            EFeatureLayerType.GlyphPin,
            layerName,
            new GlyphPinDisplaySettings(),
            new GlyphPinDisplaySettings() { FillColor = CalvobexColor.LightGreen },
            tag)
        {
            Collection = new GlyphPinCollection(this);
        }

        public bool GetShowDescription()
        {
            return _showDescription;
        }
        /// <summary>
        /// The field is set before the loop, so if a pin update throws, the layer keeps the new
        /// value while later pins keep their old one; with an empty collection only the field
        /// changes.
        /// </summary>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            Handler.Invoke();

            _showDescription = showDescription;

            // Count is read on every pass and each await finishes before the next index, so pins
            // 0, 1, 2 are updated strictly one after another.
            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetShowDescriptionAsync(i, showDescription);
            }
        }

        public bool GetInspectable()
        {
            return _inspectable;
        }
        /// <summary>
        /// The layer's own value is stored and then every pin is updated, so GetInspectable
        /// returns the new value.
        /// </summary>
        public async Task SetInspectableAsync(bool inspectable)
        {
            Handler.Invoke();

            _inspectable = inspectable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetInspectableAsync(i, inspectable);
            }
        }

        public bool GetClickable()
        {
            return _clickable;
        }
        public async Task SetClickableAsync(bool clickable)
        {
            Handler.Invoke();

            _clickable = clickable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetClickableAsync(i, clickable);
            }
        }

        public bool GetDoubleClickable()
        {
            return _doubleClickable;
        }
        /// <summary>
        /// As with inspectable, the layer value is stored and GetDoubleClickable returns it.
        /// </summary>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            Handler.Invoke();

            _doubleClickable = doubleClickable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDoubleClickableAsync(i, doubleClickable);
            }
        }

        public bool GetVisible()
        {
            return _visible;
        }
        public async Task SetVisibleAsync(bool visible)
        {
            Handler.Invoke();

            _visible = visible;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetVisibleAsync(i, visible);
            }
        }

        public int GetZIndex()
        {
            return _zIndex;
        }
        /// <summary>
        /// Negative values are ignored: SetZIndexAsync(-1) still invokes Handler but leaves the
        /// field and all pins unchanged, while SetZIndexAsync(5) stores 5 and sends 5 to each pin.
        /// </summary>
        public async Task SetZIndexAsync(int zIndex)
        {
            Handler.Invoke();

            if (zIndex < 0)
            {
                return;
            }

            _zIndex = zIndex;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetZIndexAsync(i, zIndex);
            }
        }

        public bool GetDraggable()
        {
            return _draggable;
        }
        public async Task SetDraggableAsync(bool draggable)
        {
            Handler.Invoke();

            _draggable = draggable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDraggableAsync(i, draggable);
            }
        }

        public GlyphPinDisplaySettings GetDisplaySettings()
        {
            // Throws on every call; no stored settings are returned.
            throw new DataNotSupportedException();
        }
        public async Task SetDisplaySettingsAsync(GlyphPinDisplaySettings displaySettings)
        {
            Handler.Invoke();

            // The new settings are stored on the layer for Normal mode; each pin is then passed
            // null rather than the settings object.
            SetLayerDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.Normal, null);
            }
        }

        public GlyphPinDisplaySettings GetHighlightDisplaySettings()
        {
            throw new DataNotSupportedException();
        }
        public async Task SetHighlightDisplaySettingsAsync(GlyphPinDisplaySettings displaySettings)
        {
            Handler.Invoke();

            // Same steps as SetDisplaySettingsAsync, but for Highlight mode.
            SetLayerDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.Highlight, null);
            }
        }
    }

}
