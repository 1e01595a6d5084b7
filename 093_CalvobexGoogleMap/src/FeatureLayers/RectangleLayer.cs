/*
 * Holds layer-wide settings for a layer of rectangles and pushes each change to every rectangle in
 * its collection. Each setter first calls EnsureValid, stores the value in a private field that
 * the matching getter returns, then awaits one collection call per index in turn, so rectangles
 * are updated one after another. Display and highlight settings are stored through the base class,
 * and each rectangle is then sent null for the settings of that mode. The base gets two
 * RectangleDisplaySettings at construction: a default one and one with a green stroke and light
 * green fill.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Exceptions;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.CalvobexData;
using Calvobex.GoogleMap.Helpers;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.FeatureLayers
{
    public sealed class RectangleLayer : FeatureLayer
    {
        internal RectangleLayer(System.Action googleMapRequestHandler, MapInstance mapWebView, string name, object tag = null)
            : base(googleMapRequestHandler, mapWebView, EFeatureLayerType.Rectangle, name, new RectangleDisplaySettings(), new RectangleDisplaySettings { StrokeColor = CalvobexColor.Green, FillColor = CalvobexColor.LightGreen }, tag)
        {
            // The collection is built after the base constructor has run and is handed this layer;
            // its setter is private, so callers cannot swap it.
            Collection = new RectangleCollection(this);
        }

        #region Features
        public RectangleCollection Collection { get; private set; }
        #endregion Features

        #region Inspectable
        ///<inheritdoc cref="GetInspectable"/>
        private bool inspectable = true;
        public bool GetInspectable()
        {
            return inspectable;
        }

        public async Task SetInspectableAsync(bool inspectable)
        {
            EnsureValid.Invoke();

            this.inspectable = inspectable;

            // The field is assigned before the loop, so if an awaited call throws partway, the
            // getter already returns the new value while later rectangles keep the old one.
            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetInspectableAsync(i, inspectable);
            }
        }
        #endregion Inspectable

        #region Clickable
        ///<inheritdoc cref="GetClickable"/>
        private bool clickable = true;
        public bool GetClickable()
        {
            return clickable;
        }

        public async Task SetClickableAsync(bool clickable)
        {
            EnsureValid.Invoke();

            this.clickable = clickable;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetClickableAsync(i, clickable);
            }
        }
        #endregion Clickable

        #region Double Clickable
        ///<inheritdoc cref="GetDoubleClickable"/>
        private bool doubleClickable = true;
        public bool GetDoubleClickable()
        {
            return doubleClickable;
        }

        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            EnsureValid.Invoke();

            this.doubleClickable = doubleClickable;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetDoubleClickableAsync(i, doubleClickable);
            }
        }
        #endregion Double Clickable

        #region Visible
        ///<inheritdoc cref="GetVisible"/>
        private bool visible = true;
        public bool GetVisible()
        {
            return visible;
        }

        public async Task SetVisibleAsync(bool visible)
        {
            EnsureValid.Invoke();

            this.visible = visible;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetVisibleAsync(i, visible);
            }
        }
        #endregion Visible

        #region Z-Index
        /// <summary>
        /// Starts at 0, the lowest value SetZIndexAsync accepts.
        /// </summary>
        private int zIndex;

        public int GetZIndex()
        {
            return zIndex;
        }

        public async Task SetZIndexAsync(int zIndex)
        {
            EnsureValid.Invoke();

            // A negative value returns silently, leaving both the field and the rectangles
            // unchanged; for example, -1 keeps the previous z-index, while 0 is stored and
            // applied.
            if (zIndex < 0)
            {
                return;
            }

            this.zIndex = zIndex;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetZIndexAsync(i, zIndex);
            }
        }
        #endregion Z-Index

        #region Draggable
        ///<inheritdoc cref="GetDraggable"/>
        private bool draggable;
        /// <summary>
        /// Draggable and editable start false, while inspectable, clickable, double clickable and
        /// visible start true.
        /// </summary>
        public bool GetDraggable()
        {
            return draggable;
        }

        public async Task SetDraggableAsync(bool draggable)
        {
            EnsureValid.Invoke();

            this.draggable = draggable;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetDraggableAsync(i, draggable);
            }
        }
        #endregion Draggable

        #region Editable
        ///<inheritdoc cref="GetEditable"/>
        private bool editable;
        public bool GetEditable()
        {
            return editable;
        }

        public async Task SetEditableAsync(bool editable)
        {
            EnsureValid.Invoke();

            this.editable = editable;

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetEditableAsync(i, editable);
            }
        }
        #endregion Editable

        #region Display Settings
        public RectangleDisplaySettings GetDisplaySettings()
        {
            // The cast holds because the constructor passes RectangleDisplaySettings to the base
            // and the setter below only accepts that type.
            return (RectangleDisplaySettings)base.GetDisplaySettings();
        }

        public async Task SetDisplaySettingsAsync(RectangleDisplaySettings displaySettings)
        {
            EnsureValid.Invoke();

            // The layer's copy is stored first; each rectangle is then updated in the
            // non-highlighted mode with null in place of its own settings.
            SetDisplaySettings(EFeatureDisplayMode.NonHighlighted, displaySettings);

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.NonHighlighted, null);
            }
        }
        #endregion DisplaySettings

        #region Highlight Settings
        public RectangleDisplaySettings GetHighlightDisplaySettings()
        {
            // Reads the HighlightDisplaySettings property directly, where GetDisplaySettings goes
            // through the base method.
            return (RectangleDisplaySettings)HighlightDisplaySettings;
        }

        public async Task SetHighlightDisplaySettingsAsync(RectangleDisplaySettings displaySettings)
        {
            EnsureValid.Invoke();

            // Same order as the non-highlighted setter: store on the layer, then update every
            // rectangle in the highlighted mode with null.
            SetDisplaySettings(EFeatureDisplayMode.Highlighted, displaySettings);

            for (int i = 0; i < Collection.Count; ++i)
            {
                await Collection.SetDisplaySettingsAsync(i, EFeatureDisplayMode.Highlighted, null);
            }
        }
        #endregion Highlight Settings
    }
}
