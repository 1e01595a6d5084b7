using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// A layer of dot pins shown on the map.
    /// </summary>
    public sealed class DotPinLayer : FeatureLayer
    {
        #region Public properties

        /// <summary>
        /// A DOT pin can show a content area with formatted information about the dot.
        /// Default is true. 
        /// </summary>
        public bool ShowDescription
        {
            get => showDescription;
            set
            {
                showDescription = value;
                // Layer properties push the new value to every marker already in the collection.
                // Markers added later are not touched by this loop.
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetShowDescription(i, value);
                }
            }
        }
        private bool showDescription;    // ShowDescription

        /// <summary>
        /// Show inspectable information whilst the mouse is hovering over the DOT.
        /// Default setting is true.
        /// </summary>
        public bool Inspectable
        {
            get => inspectable;
            set
            {
                inspectable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }
        private bool inspectable; // Inspectable

        /// <summary>
        /// Indicates whether this DotPin responds to mouse events. 
        /// Default is true so this DOT layer responds to mouse events.
        /// </summary>
        public bool Clickable
        {
            // Clickable has only a setter, so callers cannot read the current value back through
            // the layer.
            set
            {
                clickable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }
        private bool clickable; // Clickable

        /// <summary>
        /// Indicates whether the point should respond to double-click events.
        /// Default is true so this map DOT layer responds to double-click events.
        /// </summary>
        public bool DoubleClickable
        {
            // DoubleClickable is also write-only.
            set
            {
                doubleClickable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }
        private bool doubleClickable;   // DoubleClickable

        /// <summary>
        /// Indicates whether the DOT pins are visible.
        /// Default is true so the DOT pins are visible.
        /// </summary>
        public override bool Visible
        {
            get => visible;
            set
            {
                visible = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetVisible(i, value);
                }
            }
        }
        private bool visible; // Visible

        /// <summary>
        /// Indicates the vertical stacking order of the DOT pins.
        /// </summary>
        public int ZIndex
        {
            // The guard tests the incoming value, so a negative stacking order is ignored.
            set
            {
                if (value < 0)
                {
                    return;
                }
                zIndex = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetZIndex(i, value);
                }
            }
        }
        private int zIndex;   // ZIndex

        /// <summary>
        /// Indicates whether the DOT pins are draggable by the user.
        /// Default is false so the DOT pins are not draggable by the user.
        /// </summary>
        public bool Draggable
        {
            get => draggable;
            set
            {
                draggable = value;
                for (var i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }
        private bool draggable;   // Draggable

        public DotPinDisplaySettings DisplaySettings
        {
            // The `as` cast yields null if the stored normal settings are not a
            // DotPinDisplaySettings.
            get => GetDisplaySettings(DisplayModeOption.Normal) as DotPinDisplaySettings;

            set
            {
                // A null assignment is ignored, so the layer always keeps its current normal
                // settings.
                if (value != null)
                {
                    // The layer stores a copy rather than the caller's instance, so later edits to
                    // the passed object do not reach the layer until it is assigned again.
                    CopyDisplaySettings(DisplayModeOption.Normal, value);
                    for (var i = 0; i < Collection.Count; i++)
                    {
                        // Each marker is given null rather than the new settings, so the layer's
                        // stored copy is the only place they are kept.
                        Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                    }
                }
            }
        }
        public DotPinDisplaySettings HighlightDisplaySettings
        {
            // The `as` cast yields null if the stored highlighted settings are not a
            // DotPinDisplaySettings.
            get => GetDisplaySettings(DisplayModeOption.Highlighted) as DotPinDisplaySettings;

            set
            {
                // A null assignment is ignored, so the layer keeps its current highlighted
                // settings.
                if (value != null)
                {
                    CopyDisplaySettings(DisplayModeOption.Highlighted, value);
                    for (var i = 0; i < Collection.Count; i++)
                    {
                        // As with the normal settings, each marker gets null and the layer keeps
                        // the single copy.
                        Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
                    }
                }
            }
        }
        public DotPinCollection Collection { get; private set; }

        #endregion //-------------------------------------------------------------------------------------------------
        #region Constructor and initialisation

        /// <summary>
        /// Constructs a DOT pin layer and initialises its default options.
        /// </summary>
        internal DotPinLayer(MapServiceBase map, string name, object data = null)
            : base(map, FeatureLayerTypeOption.DotPinLayer, name, data)
        {
            // Fields are assigned directly instead of through the setters, so no per-marker calls
            // are made while the collection does not exist yet or is still empty.
            showDescription = true;
            inspectable = true;
            clickable = true;
            doubleClickable = true;
            visible = true;
            zIndex = 0;
            // The collection must exist before any property setter runs, because every setter
            // loops over Collection.
            Collection = new DotPinCollection(this);
            draggable = false;
            // The highlighted appearance defaults to a light blue fill. The normal appearance uses
            // the DotPinDisplaySettings defaults.
            SetDisplaySettings(DisplayModeOption.Highlighted, new DotPinDisplaySettings
            {
                FillColor = CalvobexColor.LightBlue
            });
            SetDisplaySettings(DisplayModeOption.Normal, new DotPinDisplaySettings());
        }

        #endregion
    }
}
