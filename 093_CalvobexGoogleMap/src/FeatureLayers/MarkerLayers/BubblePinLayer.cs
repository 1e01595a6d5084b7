/*
 * Keeps layer-wide settings for a layer of bubble pins and pushes each change down to every pin in
 * its collection. Each getter returns the value held in this layer, not one read back from the
 * pins. Each async setter first calls _ensureLayerValid, stores the new value, then awaits one
 * collection call per index in order from 0 to Count - 1, so pins are updated one at a time.
 * Normal and highlight display settings are held by the FeatureLayer base and set through
 * SetLayerDisplaySettings before the pins are refreshed.
 */
namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    using Calvobex.GoogleMap.Data;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.Markers;
    using Calvobex.GoogleMap.Exceptions;
    using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
    using Calvobex.GoogleMap.CalvobexData;
    using Calvobex.GoogleMap.Places;
    using System;
    using System.Threading.Tasks;

    public sealed class BubblePinLayer : FeatureLayer
    {
        #region Fields

        /// <summary>
        /// Starting values for a new layer: pins are clickable, double-clickable, inspectable, show
        /// their description and are visible, while dragging is off and the z-index is 0.
        /// </summary>
        private bool _clickable = true;
        private bool _doubleClickable = true;
        private bool _draggable;
        private bool _inspectable = true;
        private bool _showDescription = true;
        private int _zIndex;
        private bool _visible = true;

        #endregion Fields

        #region Properties

        public BubblePinCollection Collection { get; private set; }

        #endregion Properties

        #region Internal Functionality

        /// <summary>
        /// The base gets two display settings objects: a default one for normal drawing and one
        /// with a LightBlue FillColor for highlighting.
        /// </summary>
        internal BubblePinLayer(Action browser, MapInstance syncContext, string tag, object freetag = null) :
            base(
                browser,
                syncContext,
                EFeatureLayerType.BubblePinLayer,
                tag,
                new BubblePinDisplaySettings(),
                new BubblePinDisplaySettings(){FillColor = CalvobexColor.LightBlue},
                freetag
            )
        {
            // The collection is built after the base constructor has run and takes this layer as
            // its owner.
            Collection = new BubblePinCollection(this);
        }

        #endregion Internal Functionality

        #region Markers Layer Functionality

        public bool GetShowDescription()
        {
            return _showDescription;
        }

        /// <summary>
        /// If a collection call throws partway, _showDescription already holds the new value and
        /// pins at lower indexes are updated while the rest are not; the other setters follow the
        /// same order.
        /// </summary>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            _ensureLayerValid();
            _showDescription = showDescription;
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetShowDescriptionAsync(i, showDescription);
            }
        }

        public bool GetInspectable()
        {
           return _inspectable;
        }

        public async Task SetInspectableAsync(bool inspectable)
        {
            _ensureLayerValid();
            _inspectable = inspectable;
            for (int i = 0; i < Collection.Count; i++)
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
            _ensureLayerValid();
            _clickable = clickable;
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetClickableAsync(i, clickable);
            }
        }

        public bool GetDoubleClickable()
        {
           return _doubleClickable;
        }

        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            _ensureLayerValid();
            _doubleClickable = doubleClickable;
            for (int i = 0; i < Collection.Count; i++)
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
            _ensureLayerValid();
            _visible = visible;
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetVisibleAsync(i, visible);
            }
        }

        public int GetZIndex()
        {
            return _zIndex;
        }

        /// <summary>
        /// Validity is checked before the range test, so an invalid layer is reported even for a
        /// negative value.
        /// </summary>
        public async Task SetZIndexAsync(int zIndex)
        {
            _ensureLayerValid();
            // A negative value is ignored without error: for example, -1 leaves _zIndex and every
            // pin unchanged, while 0 and above are stored and sent to each pin.
            if (zIndex < 0)
            {
                return;
            }
            _zIndex = zIndex;
            for (int i = 0; i < Collection.Count; i++)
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
            _ensureLayerValid();
            _draggable = draggable;
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDraggableAsync(i, draggable);
            }
        }

        /// <summary>
        /// Callers get the object returned by Clone, not the stored _displaySettings reference, so
        /// the result is not the layer's own instance.
        /// </summary>
        public BubblePinDisplaySettings GetDisplaySettings()
        {
            return (BubblePinDisplaySettings)_displaySettings.Clone();
        }

        /// <summary>
        /// Pins are sent the default mode with a null settings argument, not the new settings
        /// object; the layer's stored settings are set first.
        /// </summary>
        public async Task SetDisplaySettingsAsync(BubblePinDisplaySettings displaySettings)
        {
            _ensureLayerValid();
            SetLayerDisplaySettings(EFeatureDisplayMode.DefaultDisplaySettings, displaySettings);
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.DefaultDisplaySettings, null);
            }
        }

        public BubblePinDisplaySettings GetHighlightDisplaySettings()
        {
            return (BubblePinDisplaySettings)_highlightDisplaySettings.Clone();
        }

        /// <summary>
        /// Same order as SetDisplaySettingsAsync, but for the highlight mode.
        /// </summary>
        public async Task SetHighlightDisplaySettingsAsync(BubblePinDisplaySettings displaySettings)
        {
            _ensureLayerValid();
            SetLayerDisplaySettings(EFeatureDisplayMode.HighlightDisplaySettings, displaySettings);
            for (int i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.HighlightDisplaySettings, null);
            }
        }

        #endregion Markers Layer Functionality
    }
}
