/*
 * Keeps one layer-wide value for each marker option and, whenever a setter runs, pushes that value
 * to every pin in Collection by index, from 0 to Collection.Count - 1. Display settings are stored
 * per display mode through the base layer. The Normal and Highlight setters copy the given
 * settings into the layer and then pass null for that mode to each pin. The constructor registers
 * both modes' settings, creates the collection with this layer as owner, and sets the option
 * defaults.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;


namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// 圖標圖層。
    /// </summary>
    public sealed class IconPinLayer : FeatureLayer
    {
        /// <summary>
        /// Defaults from the constructor: every flag is true except _draggable, which is false, and
        /// _zIndex starts at 0.
        /// </summary>
        private bool _showDescription;
        private bool _inspectable;
        private bool _clickable;
        private bool _doubleClickable;
        private bool _visible;
        private int _zIndex;
        private bool _draggable;

        public bool ShowDescription
        {
            set
            {
                _showDescription = value;
                // On an empty collection this loop does nothing, so only the field changes; the
                // same holds for every setter below.
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetShowDescription(i, value);
                }
            }
        }

        public bool Inspectable
        {
            get { return _inspectable; }
            set
            {
                _inspectable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetInspectable(i, value);
                }
            }
        }

        public bool Clickable
        {
            get { return _clickable; }
            set
            {
                _clickable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetClickable(i, value);
                }
            }
        }

        public bool DoubleClickable
        {
            get { return _doubleClickable; }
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
        /// Only the setter is overridden, so reading Visible uses the base class getter, not
        /// _visible.
        /// </summary>
        public override bool Visible
        {
            set
            {
                _visible = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetVisible(i, value);
                }
            }
        }

        public int ZIndex
        {
            get { return _zIndex; }
            set
            {
                // Negative values are ignored silently: assigning -1 leaves both _zIndex and every
                // pin's z-index unchanged, while 0 is accepted.
                if (value < 0)
                {
                    return;
                }
                _zIndex = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetZIndex(i, value);
                }
            }
        }

        public bool Draggable
        {
            get { return _draggable; }
            set
            {
                _draggable = value;
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDraggable(i, value);
                }
            }
        }

        public IconPinDisplaySettings DisplaySettings
        {
            // Returns null if the stored Normal settings are not an IconPinDisplaySettings,
            // because the as cast does not throw.
            get { return GetDisplaySettings(DisplayModeOption.Normal) as IconPinDisplaySettings; }
            set
            {
                // A null assignment is ignored, so the layer's Normal settings cannot be cleared
                // through this property.
                if (value == null)
                {
                    return;
                }
                // The copy runs before the loop, so pins are reset only after the layer already
                // holds the new settings.
                CopyDisplaySettings(DisplayModeOption.Normal, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                }
            }
        }

        /// <summary>
        /// Write-only; like DisplaySettings it ignores null and resets the Highlight mode of each
        /// pin after copying.
        /// </summary>
        public IconPinDisplaySettings HighlightDisplaySettings
        {
            set
            {
                if (value == null)
                {
                    return;
                }
                CopyDisplaySettings(DisplayModeOption.Highlight, value);
                for (int i = 0; i < Collection.Count; i++)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }

        public IconPinCollection Collection { get; private set; }

        internal IconPinLayer(MapServiceBase map, string id, object tag = null)
            : base(map, FeatureLayerTypeOption.IconPin, id, tag)
        {
            // Highlight defaults to a light blue fill, and Normal to a new default instance; both
            // are set before the collection is created.
            SetDisplaySettings(DisplayModeOption.Highlight, new IconPinDisplaySettings { FillColor = CalvobexColor.LightBlue });
            SetDisplaySettings(DisplayModeOption.Normal, new IconPinDisplaySettings());
            Collection = new IconPinCollection(this);
            _inspectable = true;
            _clickable = true;
            _zIndex = 0;
            _visible = true;
            _showDescription = true;
            _doubleClickable = true;
            _draggable = false;
        }
    }
}
