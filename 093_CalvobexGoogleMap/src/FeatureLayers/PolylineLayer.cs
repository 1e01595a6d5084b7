namespace Calvobex.GoogleMap.FeatureLayers
{
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.Events;
    using Calvobex.GoogleMap.Features.Collections;
    using Calvobex.GoogleMap.CalvobexData;
    using System;
    using System.Threading.Tasks;

    /// <summary>
    /// Each setter follows the same order. It stores the flag, signals a map update, and then
    /// awaits one update per polyline in the collection. The getters return only the stored layer
    /// value, not the state of any single polyline.
    /// </summary>
    public sealed class PolylineLayer : FeatureLayer
    {
        /// <summary>
        /// Create an <see cref="PolylineLayer"/> instance.
        /// </summary>
        /// <param name="mapViewer">will be assigned from <see cref="GoogleMapViewer"/>.</param>
        /// <param name="layerName"></param>
        /// <param name="layerDoubleClickCommand"></param>
        internal PolylineLayer(Action key, MapInstance mapViewer, string layerName, object layerDoubleClickCommand = null)
            : base(key, mapViewer, EFeatureLayerType.Polyline, layerName
                , new PolylineDisplaySettings()
                , new PolylineDisplaySettings()
                { StrokeColor = CalvobexColor.LightBlue //some color for the "highlight" mode ( the default value would be equal to the default "normal" mode display settings.
                }
                , layerDoubleClickCommand)
        {
            //
            // The collection; set all properties beforehand as no update of anything will happen yet.
            //
            this.Collection = new PolylineCollection(this);
        }

        /// <summary>
        /// Collection
        /// </summary>
        public PolylineCollection Collection
        {
            get;
            // The setter is private and is only assigned in the constructor, so the collection
            // stays tied to this layer for its whole life.
            private set;
        }

        #region fields

        /// <summary>
        /// These defaults match the [default:...] values in the documentation below. Polylines are
        /// shown, inspectable and clickable, but cannot be dragged or edited until a setter changes
        /// that.
        /// </summary>
        private bool _inspectable = true;
        private bool _clickable = true;
        private bool _doubleClickable = true;
        private bool _visible = true;
        private int _zIndex = 0;
        private bool _draggable = false;
        private bool _editable = false;

        #endregion fields

        #region inspectable

        /// <summary>
        /// Returns the inspectable flag.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <returns>[default:true] If true the feature layer gets inspected by clicking at the screenposition.</returns>
        public bool GetInspectable()
        {
            return this._inspectable;
        }

        /// <summary>
        /// Sets the inspectable flag.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <param name="inspectable">[default:true] If true the feature layer gets inspected by clicking at the screenposition. (will be displayed in the info-box)</param>
        /// <returns></returns>
        public async Task SetInspectableAsync(bool inspectable)
        {
            // The field is set before the polylines are updated, so GetInspectable already returns
            // the new value while the loop is still awaiting. If an update throws, the field keeps
            // the new value and only the earlier polylines have received it.
            this._inspectable = inspectable;

            // The update callback is optional; when nothing is attached, the flag and the
            // polylines are still updated.
            this.SetMapUpdate?.Invoke();

            // Polylines are updated one at a time and in index order, each awaited before the
            // next. With an empty collection only the field and the callback change. The count is
            // read on every pass, so polylines added or removed during an await change how many
            // are reached.
            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetInspectableAsync(index, inspectable);
            }
        }

        #endregion inspectable

        #region clickable

        /// <summary>
        /// Reutnrs the reaction of a left mouse click at the polyline.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <returns>[default:true] If true the feature layer gets inspected by clicking at the screenposition.</returns>
        public bool GetClickable()
        {
            return this._clickable;
        }

        /// <summary>
        /// Sets the reaction of a left mouse click at the polyline.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <param name="clickable">[default:true] If true the feature layer gets inspected by clicking at the screenposition.</param>
        /// <returns></returns>
        public async Task SetClickableAsync(bool clickable)
        {
            this._clickable = clickable;

            this.SetMapUpdate?.Invoke();

            for (int index = 0; index < this.Collection.Count; index++)
            {
                // The clickable flag is passed to each polyline through the collection's
                // clickable update.
                await this.Collection.DoSetClickableAsync(index, clickable);
            }
        }

        #endregion clickable

        #region doubleClickable

        /// <summary>
        /// Reutnrs the reaction of a left mouse double-click at the polyline.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <returns>[default:true] If true the feature layer gets inspected by clicking at the screenposition.</returns>
        public bool GetDoubleClickable()
        {
            return this._doubleClickable;
        }

        /// <summary>
        /// Sets the reaction of a left mouse double - click at the feature.
        /// <br/>Inspecting is the first step of querying feature public information (will be displayed in the info-box), 
        /// <br/>where the geographical relation to a feature is determined.
        /// <br/>Inspecting from a spatial point of view is the process of finding points that are within a specific distance from a given point, figure 1).
        /// </summary>
        /// <param name="doubleClickable">[default:true] If true the feature layer gets inspected by clicking at the screenposition.</param>
        /// <returns></returns>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this._doubleClickable = doubleClickable;

            this.SetMapUpdate?.Invoke();

            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetDoubleClickableAsync(index, doubleClickable);
            }
        }

        #endregion doubleClickable

        #region visible

        /// <summary>
        /// Returns the visibility of the polylines.
        /// </summary>
        /// <returns>[default:true] Visibility of polylines.</returns>
        public bool GetVisible()
        {
            return this._visible;
        }

        /// <summary>
        /// Sets the visibility of the polylines.
        /// </summary>
        /// <param name="visible">[default: true] If true the <see cref="Polyline"/> will be visible, otherwise not.</param>
        /// <returns></returns>
        public async Task SetVisibleAsync(bool visible)
        {
            // Hiding a layer keeps its polylines in the collection; each one gets the visibility
            // value.
            this._visible = visible;

            this.SetMapUpdate?.Invoke();

            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetVisibleAsync(index, visible);
            }
        }

        #endregion visible

        #region zIndex

        /// <summary>
        /// Returns the zIndex of the polyline.
        /// </summary>
        /// <returns>[default:0] zIndex of verticesScreens.</returns>
        public int GetZIndex()
        {
            return this._zIndex;
        }

        /// <summary>
        /// Sets the zIndex of the polyline.
        /// </summary>
        /// <param name="zIndex">[default:0] zIndex of polylines.</param>
        /// <returns></returns>
        public async Task SetZIndexAsync(int zIndex)
        {
            // The map update is requested before the range check, so it is signalled even when a
            // negative value is then rejected.
            this.SetMapUpdate?.Invoke();

            // Negative z-indices are ignored: the stored value stays as it was and no polyline is
            // touched. Zero and any positive value are accepted, so -1 leaves the current value
            // (default 0) in place.
            if (zIndex < 0)
            {
                return;
            }

            // The value is stored only after it passes the range check, so GetZIndex never returns
            // a negative number.
            this._zIndex = zIndex;

            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetZIndexAsync(index, zIndex);
            }
        }

        #endregion zIndex

        #region draggable

        /// <summary>
        /// Returns draggable
        /// </summary>
        /// <returns></returns>
        public bool GetDraggable()
        {
            return this._draggable;
        }

        /// <summary>
        /// Sets draggable internally and also calls Update in <see cref="PolylineCollection"/>.
        /// </summary>
        /// <param name="draggable">[default: false] 
        /// If true, the polyline can be dragged around the map by grabbing its vertex or edges
        /// Dragging its edges will move the edge around the map following your cursor, while dragging on the vertex itself will allow you to change the vertex coordinates.
        /// New vertexes can also be added to the polyline by holding `alt` and clicking on the edges.</param>
        /// <returns></returns>
        public async Task SetDraggableAsync(bool draggable)
        {
            // The draggable and editable flags are kept apart; setting one never changes the
            // other.
            this._draggable = draggable;

            this.SetMapUpdate?.Invoke();

            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetDraggableAsync(index, draggable);
            }
        }

        #endregion draggable

        #region editable

        /// <summary>
        /// Returns editable
        /// </summary>
        /// <returns></returns>
        public bool GetEditable()
        {
            return this._editable;
        }

        /// <summary>
        /// Set editable internally and also calls UpdateEditableAsync in <see cref="PolylineCollection"/>.
        /// </summary>
        /// <param name="editable">[default: false] If true, the polyline can be edited on the map, 
        /// this will enable or disable the drawing controls. </param>
        /// <returns></returns>
        public async Task SetEditableAsync(bool editable)
        {
            this._editable = editable;

            this.SetMapUpdate?.Invoke();

            for (int index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.DoSetEditableAsync(index, editable);
            }
        }

        #endregion editable

        #region DisplaySettings

        /// <summary>
        /// Returns the display settings of "normal mode" that determines the graphic design of each polyline. 
        /// This property is used for all drawings on the layer that do not have their own display mode settings.
        /// </summary>
        public PolylineDisplaySettings GetDisplaySettings()
        {
            // The cast holds because the constructor always hands polyline display settings to the
            // base class. If other settings are stored later, this throws InvalidCastException.
            return (PolylineDisplaySettings)base.GetDisplaySettings();
        }

        /// <summary>
        /// Sets the display settings of "normal mode" that determines the graphic design of each polyline. 
        /// This property is used for all polylines on the layer that do not have their own display mode settings.
        /// </summary>
        public async Task SetDisplaySettingsAsync(PolylineDisplaySettings displaySettings)
        {
            this.SetMapUpdate?.Invoke();

            // The layer-wide normal settings are replaced first, so that each polyline restyled
            // below reads the new values.
            this.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            for (int index = 0; index < this.Collection.Count; index++)
            {
                // The third argument is null for every polyline, so each one is restyled from the
                // layer's normal-mode settings.
                await this.Collection.DoSetDisplaySettingsAsync(index, EFeatureDisplayMode.Normal, null);
            }
        }

        /// <summary>
        /// Returns the display settings of "highlight mode" which determines the graphic design of each polyline.
        /// </summary>
        public PolylineDisplaySettings GetHighlightDisplaySettings()
        {
            // The cast relies on the same rule as GetDisplaySettings.
            return (PolylineDisplaySettings)base.GetHighlightDisplaySettings();
        }

        /// <summary>
        /// Sets the display settings of "highlight mode" which determines the graphic design of each polyline.
        /// </summary>
        public async Task SetHighlightDisplaySettingsAsync(PolylineDisplaySettings displaySettings)
        {
            this.SetMapUpdate?.Invoke();

            // The highlight settings are stored before the loop for the same reason as in
            // SetDisplaySettingsAsync.
            this.SetDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            for (int index = 0; index < this.Collection.Count; index++)
            {
                // Each polyline is restyled for highlight mode only; its normal style is left
                // unchanged.
                await this.Collection.DoSetDisplaySettingsAsync(index, EFeatureDisplayMode.Highlight, null);
            }
        }

        #endregion DisplaySettings
    }
}
