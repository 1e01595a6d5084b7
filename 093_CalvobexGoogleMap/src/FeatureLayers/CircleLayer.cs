using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.CalvobexData;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>
    /// Provides management for a specific layer containing Circles
    /// </summary>
    public sealed class CircleLayer : FeatureLayer
    {
        #region Fields
        /// <summary>
        /// Layer-wide defaults: inspect, click, double-click and visibility start on, drag and edit
        /// start off, and drawing order starts at 0.
        /// </summary>
        private bool isInspectable = true;
        private bool isClickable = true;
        private bool isDoubleClickable = true;
        private bool isVisible = true;
        private int zIndex = 0;
        private bool isDraggable = false;
        private bool isEditable = false;
        private CircleCollection collection;
        #endregion

        #region Get/Set Methods
        /// <summary>
        /// Returns a boolean value representing if the Layer is Inspectable or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is Inspectable or not</returns>
        public bool GetInspectable()
        {
            return this.isInspectable;
        }

        /// <summary>
        /// Sets the Layer to be Inspectable or not.
        /// </summary>
        /// <param name="inspectable">A boolean value to allow the Layer to be Inspectable or not</param>
        public async Task SetInspectableAsync(bool inspectable)
        {
            // Runs before any state changes, in every setter, so the layer value and the circles
            // are only touched after this call returns.
            this.Initialize.Invoke();

            this.isInspectable = inspectable;

            // The layer value is stored before the loop, so a circle added while the loop awaits,
            // or a failure partway, can leave circles out of step with the layer value; re-calling
            // the setter pushes it to every circle again.
            for (int i = 0; i < this.Collection.Count; i++)
            {
                // Circles are updated one at a time by index, each awaited before the next; on an
                // empty layer only the stored flag changes.
                await this.Collection.SetInspectableCoreAsync(i, inspectable);
            }
        }

        /// <summary>
        /// Returns a boolean value representing if the Layer is Clickable or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is Clickable or not</returns>
        public bool GetClickable()
        {
            return this.isClickable;
        }

        /// <summary>
        /// Sets the Layer to be Clickable or not.
        /// </summary>
        /// <param name="clickable">A boolean value to allow the Layer to be Clickable or not</param>
        public async Task SetClickableAsync(bool clickable)
        {
            this.Initialize.Invoke();

            this.isClickable = clickable;

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetClickableCoreAsync(i, clickable);
            }
        }

        /// <summary>
        /// Returns a boolean value representing if the Layer is DoubleClickable or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is DoubleClickable or not</returns>
        public bool GetDoubleClickable()
        {
            return this.isDoubleClickable;
        }

        /// <summary>
        /// Sets the Layer to be DoubleClickable or not.
        /// </summary>
        /// <param name="doubleClickable">A boolean value to allow the Layer to be DoubleClickable or not</param>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this.Initialize.Invoke();

            this.isDoubleClickable = doubleClickable;

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetDoubleClickableCoreAsync(i, doubleClickable);
            }
        }

        /// <summary>
        /// Returns a boolean value representing if the Layer is Visible or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is Visible or not</returns>
        public bool GetVisible()
        {
            return this.isVisible;
        }

        /// <summary>
        /// Sets the Layer to be Visible or not.
        /// </summary>
        /// <param name="visible">A boolean value to allow the Layer to be Visible or not</param>
        public async Task SetVisibleAsync(bool visible)
        {
            this.Initialize.Invoke();

            this.isVisible = visible;

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetVisibleCoreAsync(i, visible);
            }
        }

        /// <summary>
        /// Returns the Layer's zIndex value.
        /// </summary>
        /// <returns>A integer value representing the Layer's zIndex value</returns>
        public int GetZIndex()
        {
            return this.zIndex;
        }

        /// <summary>
        /// Sets the Layer's zIndex value.
        /// </summary>
        /// <param name="zIndex">A integer value to set as the Layer's zIndex value</param>
        public async Task SetZIndexAsync(int zIndex)
        {
            this.Initialize.Invoke();

            // Negative values are dropped without notice: neither the stored zIndex nor any circle
            // changes, and the method completes normally.
            if (zIndex >= 0)
            {
                this.zIndex = zIndex;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    // The same zIndex is given to every circle, so the layer overrides any order
                    // set on single circles.
                    await this.Collection.SetZIndexCoreAsync(i, zIndex);
                }
            }
        }

        /// <summary>
        /// Returns a boolean value representing if the Layer is Draggable or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is Draggable or not</returns>
        public bool GetDraggable()
        {
            return this.isDraggable;
        }

        /// <summary>
        /// Sets the Layer to be Draggable or not.
        /// </summary>
        /// <param name="draggable">A boolean value to allow the Layer to be Draggable or not</param>
        public async Task SetDraggableAsync(bool draggable)
        {
            this.Initialize.Invoke();

            this.isDraggable = draggable;

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetDraggableCoreAsync(i, draggable);
            }
        }

        /// <summary>
        /// Returns a boolean value representing if the Layer is Editable or not.
        /// </summary>
        /// <returns>Flag value representing if the Layer is Editable or not</returns>
        public bool GetEditable()
        {
            return this.isEditable;
        }

        /// <summary>
        /// Sets the Layer to be Editable or not.
        /// </summary>
        /// <param name="editable">A boolean value to allow the Layer to be Editable or not</param>
        public async Task SetEditableAsync(bool editable)
        {
            this.Initialize.Invoke();

            this.isEditable = editable;

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetEditableCoreAsync(i, editable);
            }
        }

        /// <summary>
        /// Returns the Display Settings for all CalvobexCircles within the Layer
        /// </summary>
        /// <returns>A CalvobexCircleDisplaySettings object.</returns>
        public CircleDisplaySettings GetDisplaySettings()
        {
            // The cast assumes the base layer holds CircleDisplaySettings here, which the
            // constructor supplies.
            return (CircleDisplaySettings)this._displaySettings;
        }

        /// <summary>
        /// Sets the Display Settings for all CalvobexCircles within the Layer
        /// </summary>
        /// <param name="displaySettings">A CalvobexCircleDisplaySettings object.</param>
        public async Task SetDisplaySettingsAsync(CircleDisplaySettings displaySettings)
        {
            this.Initialize.Invoke();

            // The layer settings are stored first; each circle is then passed null rather than the
            // settings, so the per-circle call works from the stored layer value and this step
            // must stay ahead of the loop.
            this.SetLayerDisplaySettings(EFeatureDisplayMode.Standard, displaySettings);

            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetDisplaySettingsCoreAsync(i, EFeatureDisplayMode.Standard, null);
            }
        }

        /// <summary>
        /// Returns the Highlighted Display Settings for all CalvobexCircles within the Layer
        /// </summary>
        /// <returns>A CalvobexCircleDisplaySettings object.</returns>
        public CircleDisplaySettings GetHighlightDisplaySettings()
        {
            // Same cast as the standard settings; the constructor passes a CircleDisplaySettings
            // for the highlighted style too.
            return (CircleDisplaySettings)this._highlightDisplaySettings;
        }

        /// <summary>
        /// Sets the Highlighted Display Settings for all CalvobexCircles within the Layer
        /// </summary>
        /// <param name="displaySettings">A CalvobexCircleDisplaySettings object.</param>
        public async Task SetHighlightDisplaySettingsAsync(CircleDisplaySettings displaySettings)
        {
            this.Initialize.Invoke();

            this.SetLayerDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            // Only the Highlight mode is pushed here; circles keep their Standard settings
            // untouched.
            for (int i = 0; i < this.Collection.Count; i++)
            {
                await this.Collection.SetDisplaySettingsCoreAsync(i, EFeatureDisplayMode.Highlight, null);
            }
        }
        #endregion


        #region Properties
        /// <summary>
        /// Gets the CalvobexCircleCollection.
        /// </summary>
        public CircleCollection Collection
        {
            get
            {
                return this.collection;
            }
            private set
            {
                this.collection = value;
            }
        }
        #endregion

        #region Constructors
        internal CircleLayer(System.Action layerManager, MapInstance mapInstance, string nsClassObject, object createdBy = null) :
        base(layerManager, mapInstance, EFeatureLayerType.Circle, nsClassObject, new CircleDisplaySettings(), new CircleDisplaySettings() { StrokeColor = CalvobexColor.Green, FillColor = CalvobexColor.LightGreen }, createdBy)
        {
            // The collection is built after the base constructor runs and is never replaced
            // afterwards, so every setter can rely on Collection being non-null once construction
            // ends.
            this.Collection = new CircleCollection(this);
        }
        #endregion
    }
}
