using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.Features;


namespace Calvobex.GoogleMap.FeatureLayers
{
    /// <summary>
    /// Representation of a collection of polygon shapes on the map
    /// </summary>
    public sealed class PolygonLayer : FeatureLayer
    {
        #region Fields

        private bool mInspectable;
        private bool mClickable;
        private bool mDoubleClickable;
        private bool mVisible;
        private int mZIndex;
        private bool mDraggable;
        private bool mEditable;

        private PolygonCollection mCollection; 

        #endregion Fields

        #region Properties

        /// <summary>
        /// Set whether items in this layer can be picked up with a click
        /// </summary>
        public bool Inspectable
        {
            set
            {
                this.mInspectable = value;

                // Pushes the value to every polygon already in the layer; an empty collection only
                // stores the value.
                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetInspectable(i, value);
                }
            }
        }

        /// <summary>
        /// Set whether items in this layer can receive mouse events
        /// </summary>
        public bool Clickable
        {
            get { return this.mClickable; }
            set
            {
                this.mClickable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Set whether items in this layer can receive mouse double click events
        /// </summary>
        public bool DoubleClickable
        {
            get { return this.mDoubleClickable; }
            set
            {
                this.mDoubleClickable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetDoubleClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Set whether the items in this layer are visible
        /// </summary>
        public override bool Visible
        {
            set
            {
                this.mVisible = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetVisible(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the layer's zIndex
        /// </summary>
        public int ZIndex
        {
            get { return this.mZIndex; }
            set
            {
                // A negative incoming value is ignored, leaving the current zIndex as it was.
                if (value < 0)
                {
                    return;
                }

                this.mZIndex = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetZIndex(i, value);
                }
            }
        }

        /// <summary>
        /// Set whether items in this layer are draggable
        /// </summary>
        /// <remarks>
        /// As soon as an individual item in the collection has a different value for this setting it will override the layer setting.
        /// </remarks>
        public bool Draggable
        {
            get { return this.mDraggable; }
            set
            {
                this.mDraggable = value;

                // Overwrites any per-polygon draggable value for polygons already in the layer.
                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetDraggable(i, value);
                }
            }
        }

        /// <summary>
        /// Set whether polygons in this layer are editable
        /// </summary>
        public bool Editable
        {
            set
            {
                this.mEditable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetEditable(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets the default display settings for this layer will be applied to all the layers objects when they are created
        /// </summary>
        public PolygonDisplaySettings DisplaySettings
        {
            get
            {
                return base.GetDisplaySettings(DisplayModeOption.Default) as PolygonDisplaySettings;
            }
            set
            {
                // A null value is ignored, leaving the current layer and polygon settings as they
                // were.
                if (value == null)
                {
                    return;
                }

                // The values are copied into the layer's stored settings rather than keeping the
                // caller's object.
                base.CopyDisplaySettings(DisplayModeOption.Default, value);

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    // Passing null clears each polygon's own default settings so that it falls
                    // back to the layer settings just copied above.
                    this.Collection.SetDisplaySettings(i, DisplayModeOption.Default, null);
                }
            }
        }

        /// <summary>
        /// Sets the default display settings for this layer will be applied to all the layers objects when they are highlighted
        /// </summary>
        public PolygonDisplaySettings HighlightDisplaySettings
        {
            set
            {
                // A null value is ignored, leaving the current highlight settings as they were.
                if (value == null)
                {
                    return;
                }

                base.CopyDisplaySettings(DisplayModeOption.Highlight, value);

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    // Passing null clears each polygon's own highlight settings so that it falls
                    // back to the layer highlight settings just copied above.
                    this.Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }

        /// <summary>
        /// Gets the collection of polygons on the map
        /// </summary>
        public PolygonCollection Collection 
        { 
            get { return this.mCollection; }
            private set { this.mCollection = value; } 
        } 

        #endregion Properties

        #region Constructors

        /// <summary>
        /// New layers start visible, inspectable, clickable and double-clickable, not draggable or
        /// editable, with zIndex 0.
        /// </summary>
        internal PolygonLayer(MapServiceBase mapControl, string id, object objTag = null)
            : base(mapControl, FeatureLayerTypeOption.PolygonLayer, id, objTag)
        {
            this.mInspectable = true;
            this.mClickable = true;
            this.mVisible = true;
            this.mZIndex = 0;
            this.mDraggable = false;
            this.mEditable = false;

            // The collection is created with this layer as its owner before the display settings
            // exist, so it must not need them while being built.
            this.Collection = new PolygonCollection(this);

            this.mDoubleClickable = true;

            // Default and highlight settings are always set at construction, so the
            // DisplaySettings getter has a value to return.
            base.SetDisplaySettings(DisplayModeOption.Default, new PolygonDisplaySettings());

            // Highlighted polygons default to a green outline with a light green fill.
            base.SetDisplaySettings(DisplayModeOption.Highlight, new PolygonDisplaySettings()
            {
                 StrokeColor = CalvobexColor.Green,
                 FillColor = CalvobexColor.LightGreen
            });
        } 

        #endregion Constructors
    }
}
