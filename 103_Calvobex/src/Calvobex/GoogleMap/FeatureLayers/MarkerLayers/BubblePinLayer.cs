using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Events.CustomEvents;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// Represents an instance of a google BubblePinLayer
    /// </summary>
    public sealed class BubblePinLayer : FeatureLayer
    {
        private bool _showDescription;
        private bool _inspectable;
        private bool _clickable;
        private bool _doubleClickable;
        private bool _visible;
        private int _zIndex;
        private bool _draggable;

        /// <summary>
        /// Sets a value indicating whether or not to show the description.
        /// </summary>
        public bool ShowDescription
        {
            set
            {
                // Stored before the loop so the layer holds the value even while it has no pins;
                // nothing shown here pushes it onto pins added later.
                _showDescription = value;
                // Each layer setter overwrites the matching per-pin value at every index, so any
                // setting made earlier on a single pin is lost.
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetShowDescription(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not this bubble pin is inspectable.
        /// </summary>
        public bool Inspectable
        {
            get => _inspectable;
            set
            {
                _inspectable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }

        /// <summary>
        /// Sets a value indicating whether or not people can click this bubble pin.
        /// </summary>
        public bool Clickable
        {
            set
            {
                _clickable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not people can double click this bubble pin.
        /// </summary>
        public bool DoubleClickable
        {
            get => _doubleClickable;
            set
            {
                _doubleClickable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDoubleClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not this bubble pin is visible.
        /// </summary>
        public override bool Visible
        {
            get => _visible;
            set
            {
                _visible = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetVisible(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value that specifies how this bubble pin shows in relation to the other shapes.
        /// </summary>
        public int ZIndex
        {
            get => _zIndex;
            set
            {
                // Negative values are dropped without error, so the layer and its pins keep the
                // previous stacking order; zero is accepted.
                if (value < 0)
                    return;

                _zIndex = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetZIndex(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether or not this bubble pin is draggable.
        /// </summary>
        public bool Draggable
        {
            get => _draggable;
            set
            {
                _draggable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }

        /// <summary>
        /// Sets the display settings of this bubble pin.
        /// </summary>
        public BubblePinDisplaySettings DisplaySettings
        {
            set
            {
                // A null value is ignored, leaving the layer's current settings and every pin
                // unchanged.
                if (value == null)
                    return;

                // Only the layer's own Normal settings receive a copy; each pin is then given
                // null, which can only mean the pins take their look from the layer rather than
                // keep a copy of their own, so later layer changes reach them.
                CopyDisplaySettings(DisplayModeOption.Normal, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }

        /// <summary>
        /// Gets or sets the highlighted display settings of this bubble pin.
        /// </summary>
        public BubblePinDisplaySettings HighlightDisplaySettings
        {
            get => GetDisplaySettings(DisplayModeOption.Highlighted) as BubblePinDisplaySettings;
            set
            {
                if (value == null)
                    return;

                // Highlighted is the mode used for the highlighted look; as with Normal, the layer
                // keeps the settings and each pin is handed null instead of its own copy.
                CopyDisplaySettings(DisplayModeOption.Highlighted, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
                }
            }
        }

        /// <summary>
        /// Gets the collection of bubble pins.
        /// </summary>
        public BubblePinCollection Collection { get; private set; }

        #region Construtors

        internal BubblePinLayer(MapServiceBase clientMap, string name, object externalObj = null) : base(clientMap, FeatureLayerTypeOption.BubblePinLayer, name, externalObj)
        {
            // Defaults: pins show their description, can be inspected, clicked and double-clicked,
            // are visible at stacking order zero, and cannot be dragged.
            _showDescription = true;
            _inspectable = true;
            _clickable = true;
            _visible = true;
            _doubleClickable = true;
            _zIndex = 0;
            _draggable = false;

            // The collection is created before any display settings are set, so the setters never
            // meet a null collection.
            Collection = new BubblePinCollection(this);
            SetDisplaySettings(DisplayModeOption.Normal, new BubblePinDisplaySettings());
            // The highlighted look differs from the normal one only by a light blue fill.
            SetDisplaySettings(DisplayModeOption.Highlighted, new BubblePinDisplaySettings { FillColor = CalvobexColor.LightBlue });
        }
        #endregion
    }
}
