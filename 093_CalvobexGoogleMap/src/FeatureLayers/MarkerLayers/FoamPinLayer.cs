using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.CalvobexData;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// A layer of foam pins.
    /// </summary>
    public sealed class FoamPinLayer : FeatureLayer
    {
        #region Private members

        private bool showDescriptionField;
        private bool inspectable, clickable, doubleClickable, visible;
        private int zIndex;
        private bool draggable;

        #endregion // Private members
        #region Properties

        /// <summary>
        /// Gets/sets whether to show the description field in the info window when clicked.
        /// </summary>
        public bool GetShowDescription()
        {
            return showDescriptionField;
        }
        /// <summary>
        /// Sets whether to show the description field in the info window when clicked.
        /// </summary>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            // The field is assigned before any pin is updated. If one awaited call throws, the
            // getter already reports the new value while only the pins before it have changed.
            this.showDescriptionField = showDescription;

            // Pins are updated one at a time, each awaited before the next. Count is read again on
            // every pass, so a collection that changes during an await changes how many pins get
            // updated.
            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetShowDescriptionAsync(i, showDescription);
        }

        /// <summary>
        /// Gets/sets whether the data of this layer shall be inspectable on map clicks and for hover inspections.
        /// </summary>
        public bool GetInspectable()
        {
            return this.inspectable;
        }
        /// <summary>
        /// Sets whether the data of this layer shall be inspectable on map clicks and for hover inspections.
        /// </summary>
        public async Task SetInspectableAsync(bool inspectable)
        {
            // As with the description flag, the field changes first and the pins follow in index
            // order. An empty collection leaves only the field changed.
            this.inspectable = inspectable;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetInspectableAsync(i, inspectable);
        }

        /// <summary>
        /// Gets/sets whether the data of this layer are onClick events are fired.
        /// </summary>
        public bool GetClickable()
        {
            return this.clickable;
        }
        /// <summary>
        /// Sets whether the data of this layer trigger onClick events.
        /// </summary>
        public async Task SetClickableAsync(bool clickable)
        {
            this.clickable = clickable;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetClickableAsync(i, clickable);
        }

        /// <summary>
        /// Gets/sets whether the data of this layer are onDoubleClick events are fired.
        /// </summary>
        public bool GetDoubleClickable()
        {
            return this.doubleClickable;
        }
        /// <summary>
        /// Sets whether the data of this layer trigger onDoubleClick events.
        /// </summary>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this.doubleClickable = doubleClickable;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDoubleClickableAsync(i, doubleClickable);
        }

        /// <summary>
        /// Gets/sets whether the layer is visible.
        /// </summary>
        public bool GetVisible()
        {
            return this.visible;
        }
        /// <summary>
        /// Sets whether the layer is visible.
        /// </summary>
        public async Task SetVisibleAsync(bool visible)
        {
            // Only pins in the collection right now are changed. The field keeps the layer-wide
            // value.
            this.visible = visible;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetVisibleAsync(i, visible);
        }

        /// <summary>
        /// Gets/sets the common layer z-index.
        /// </summary>
        public int GetZIndex()
        {
            return this.zIndex;
        }
        /// <summary>
        /// Sets the common layer z-index. Negative values are ignored.
        /// </summary>
        public async Task SetZIndexAsync(int zIndex)
        {
            // A negative value returns before anything changes, so the stored z-index and every
            // pin keep their previous value. Zero is accepted.
            if (zIndex < 0)
                return;

            this.zIndex = zIndex;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetZIndexAsync(i, zIndex);
        }

        /// <summary>
        /// Gets/sets whether the data of this layer are draggable using the map mouse.
        /// </summary>
        public bool GetDraggable()
        {
            return this.draggable;
        }
        /// <summary>
        /// Sets whether the data of this layer are draggable using the map mouse.
        /// If this is true, then the map dragging will be disabled.
        /// </summary>
        public async Task SetDraggableAsync(bool draggable)
        {
            // The field and every pin get the same value. Nothing here touches map dragging
            // itself.
            this.draggable = draggable;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.SetDraggableAsync(i, draggable);
        }

        /// <summary>
        /// The current display settings of each foam pin in this layer.
        /// </summary>
        public FoamPinDisplaySettings GetDisplaySettings()
        {
            // The 'as' cast gives null when the base holds settings of another type.
            return this.DefaultDisplaySettings as FoamPinDisplaySettings;
        }
        /// <summary>
        /// Sets the display settings of each foam pin in this layer.
        /// </summary>
        public async Task SetDisplaySettingsAsync(FoamPinDisplaySettings displaySettings)
        {
            // The settings are stored on the layer before the loop runs. Each pin is then passed
            // only the display mode, with null as its data.
            DefaultDisplaySettings = displaySettings;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.OnSetDisplaySettingsAsync(i, EFeatureDisplayMode.Default, null);
        }

        /// <summary>
        /// The highlight display settings of each foam pin in this layer.
        /// </summary>
        public FoamPinDisplaySettings GetHighlightDisplaySettings()
        {
            // The 'as' cast gives null when the base holds settings of another type.
            return this.HighlightDisplaySettings as FoamPinDisplaySettings;
        }
        /// <summary>
        /// Sets the highlight display settings of each foam pin in this layer.
        /// </summary>
        public async Task SetHighlightDisplaySettingsAsync(FoamPinDisplaySettings displaySettings)
        {
            // Stored on the layer first, like the default settings. Each pin then gets only the
            // Highlight mode, with null as its data.
            this.HighlightDisplaySettings = displaySettings;

            for (int i = 0; i < Collection.Count; i++)
                await Collection.OnSetDisplaySettingsAsync(i, EFeatureDisplayMode.Highlight, null);
        }

        /// <summary>
        /// The collection of the foam pins of this layer.
        /// </summary>
        public FoamPinCollection Collection { get; private set; }

        #endregion // Properties
        #region Constructor

        /// <summary>
        /// Standard constructor.
        /// </summary>
        internal FoamPinLayer(System.Action mapControl, MapInstance dataSource, string layerName, object dataTag = null) :
            base(mapControl, dataSource, EFeatureLayerType.PointMarkerLayerFoamPin, layerName,
                new FoamPinDisplaySettings(), new FoamPinDisplaySettings() { FillColor = CalvobexColor.LightBlue }, dataTag)
        {
            // The base constructor runs before these assignments. Until then every flag is false,
            // the z-index is 0, and Collection is null.
            showDescriptionField = true;
            inspectable = true;
            clickable = true;
            doubleClickable = true;
            // The defaults show, inspect and accept clicks and double clicks, but leave dragging
            // off.
            visible = true;
            zIndex = 0;
            draggable = false;

            // Created last, after every layer flag has its default. The layer passes itself to the
            // collection, and Collection stays null until this line runs.
            Collection = new FoamPinCollection(this);
        }

        #endregion // Constructor
    }
}
