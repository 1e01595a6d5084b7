using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>
    /// A feature layer that holds polygon features.
    /// </summary>
    public sealed class PolygonLayer : FeatureLayer
    {
        #region Private properties

        private bool inspectable;
        private bool clickIsEnabled;
        private bool doubleClickIsEnabled;
        private bool visible;
        private int zIndex;
        private bool draggable;
        private bool editIsEnabled;
        private PolygonCollection coll;

        #endregion Private properties

        #region Public properties

        /// <summary>
        /// Returns the value last stored by SetInspectableAsync. It does not read back from the
        /// polygons.
        /// </summary>
        public bool GetInspectable()
        {
            return this.inspectable;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>Inspectable</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="inspectable">New inspectable state.</param>
        public async Task SetInspectableAsync(bool inspectable)
        {
            // The layer value is stored before any polygon is touched. If a call throws partway
            // through, the getter already reports the new value, but only polygons before the
            // failing index have it.
            this.inspectable = inspectable;

            int i = 0;

            // Count is read again on every pass. Polygons added or removed while an await is
            // pending change how many get updated. With an empty collection, only the layer value
            // changes.
            while (i < this.Collection.Count)
            {
                // Each polygon is awaited before the next one starts, so updates reach the map one
                // at a time, in index order.
                await this.Collection.SetPolygonInspectableAndApplyIfPolygonOnTheMap(i, inspectable);

                i++;
            }
        }

        public bool GetClickable()
        {
            return this.clickIsEnabled;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>Clickable</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="clickable">New clickable state.</param>
        public async Task SetClickableAsync(bool clickable)
        {
            this.clickIsEnabled = clickable;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonClickableAndApplyIfPolygonOnTheMap(i, clickable);

                i++;
            }
        }

        public bool GetDoubleClickable()
        {
            return this.doubleClickIsEnabled;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>DoubleClickable</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="doubleClickable">New double clickable state.</param>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this.doubleClickIsEnabled = doubleClickable;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonDoubleClickableAndApplyIfPolygonOnTheMap(i, doubleClickable);

                i++;
            }
        }

        public bool GetVisible()
        {
            return this.visible;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>Visible</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="visible">New visible state.</param>
        public async Task SetVisibleAsync(bool visible)
        {
            this.visible = visible;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonVisibleAndApplyIfPolygonOnTheMap(i, visible);

                i++;
            }
        }

        /// <summary>
        /// Always zero or more, because SetZIndexAsync ignores negative values and the constructor
        /// starts it at 0.
        /// </summary>
        public int GetZIndex()
        {
            return this.zIndex;
        }
        /// <summary>
        /// Sets <see cref="zIndex"/> property of <see cref="PolygonLayer"/> instance
        /// and to owned <see cref="Polygon"/> instances <c>ZIndex</c> property.
        /// The instance in owned <see cref="PolygonCollection"/> are also affected.
        /// Negative values are ignored.
        /// </summary>
        /// <param name="zIndex">New zIndex value.</param>
        public async Task SetZIndexAsync(int zIndex)
        {
            // A negative value returns before anything changes, so both the layer value and every
            // polygon keep their previous z-index.
            if (zIndex < 0)
            {
                return;
            }

            this.zIndex = zIndex;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonZIndexAndApplyIfPolygonOnTheMap(i, zIndex);

                i++;
            }
        }

        public bool GetDraggable()
        {
            return this.draggable;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>Draggable</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="draggable">New draggable state.</param>
        public async Task SetDraggableAsync(bool draggable)
        {
            this.draggable = draggable;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonDraggableAndApplyIfPolygonOnTheMap(i, draggable);

                i++;
            }
        }

        public bool GetEditable()
        {
            return this.editIsEnabled;
        }
        /// <summary>
        /// Sets to owned polygon instances <c>Editable</c> parameter.
        /// The instance in owned <see cref="PolygonCollection"/> are also
        /// affected.
        /// </summary>
        /// <param name="editable">New editable state.</param>
        public async Task SetEditableAsync(bool editable)
        {
            this.editIsEnabled = editable;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonEditableAndApplyIfPolygonOnTheMap(i, editable);

                i++;
            }
        }

        public PolygonDisplaySettings GetDisplaySettings()
        {
            // The cast holds because the constructor passes PolygonDisplaySettings for both
            // styles, and the setters only accept that type.
            return (PolygonDisplaySettings)base.displaySettings;
        }
        /// <summary>
        /// Sets <c>DisplaySettings</c> parameter for layer and all contained <see cref="Polygon"/> instances.
        /// </summary>
        /// <param name="displaySettings">New displaySettings state.</param>
        public async Task SetDisplaySettingsAsync(PolygonDisplaySettings displaySettings)
        {
            // Every polygon is re-rendered in Normal mode with this style. Any earlier per-polygon
            // style is replaced.
            this.displaySettings = displaySettings;

            int i = 0;

            while (i < this.Collection.Count)
            {
                await this.Collection.SetPolygonDisplaySettingsAndApplyIfPolygonOnTheMap(i, EFeatureDisplayMode.Normal, displaySettings);

                i++;
            }
        }

        public PolygonDisplaySettings GetHighlightDisplaySettings()
        {
            return (PolygonDisplaySettings)base.highlightDisplaySettings;
        }
        /// <summary>
        /// Sets <c>HighlightDisplaySettings</c> parameter for layer and all contained <see cref="Polygon"/> instances.
        /// </summary>
        /// <param name="displaySettings">New highlight displaySettings state.</param>
        public async Task SetHighlightDisplaySettingsAsync(PolygonDisplaySettings displaySettings)
        {
            this.highlightDisplaySettings = displaySettings;

            int i = 0;

            while (i < this.Collection.Count)
            {
                // Only the Highlight mode rendering is refreshed. Normal appearance is left as it
                // is.
                await this.Collection.SetPolygonDisplaySettingsAndApplyIfPolygonOnTheMap(i, EFeatureDisplayMode.Highlight, displaySettings);

                i++;
            }
        }

        public PolygonCollection Collection { get; private set; }

        #endregion Public properties

        #region Ctor

        /// <summary>
        /// The highlight style defaults to a green stroke with a light green fill. The normal style
        /// uses PolygonDisplaySettings defaults.
        /// </summary>
        internal PolygonLayer(
            System.Action javascriptCallback,
            MapInstance wpfGeometry,
            string GroupSettingsTableName,
            object element = null)
            : base(javascriptCallback,
                   wpfGeometry,
                   EFeatureLayerType.PolygonLayer,
                   GroupSettingsTableName,
                   new PolygonDisplaySettings(),
                   new PolygonDisplaySettings()
                   {
                       StrokeColor = CalvobexData.CalvobexColor.Green,
                       FillColor = CalvobexData.CalvobexColor.LightGreen
                   },
                   element)
        {
            // These defaults should match what a new polygon gets from the collection. The setters
            // only push values to polygons that already exist.
            this.inspectable = true;
            this.clickIsEnabled = true;
            this.doubleClickIsEnabled = true;
            this.visible = true;
            this.zIndex = 0;
            this.draggable = false;
            this.editIsEnabled = false;
            // The collection is created last and is given this layer, so all default fields are
            // already set when it is built.
            this.Collection = new PolygonCollection(this);
        }

        #endregion

    }
}
