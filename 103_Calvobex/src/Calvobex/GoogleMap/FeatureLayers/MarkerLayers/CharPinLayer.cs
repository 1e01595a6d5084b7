/*
 * Keeps layer-wide settings for a set of character pins and pushes each change down to every pin
 * in the layer's CharPinCollection. Each property setter first records the value in a field, then
 * walks the collection by index from 0 to Count - 1 and applies the same value to each pin. The
 * two display-settings properties store a copy on the base layer for the Normal or Highlighted
 * mode and pass null for that mode to every pin. The constructor sets up both display modes,
 * creates the collection and sets the flag defaults.
 */
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class CharPinLayer : FeatureLayer
    {
        private bool showDescription;

        private bool inspectable;

        private bool clickable;

        private bool doubleClickable;

        private bool visible;

        private int zIndex;

        private bool draggable;

        public bool ShowDescription
        {
            set
            {
                showDescription = value;
                var i = 0;
                // The collection's Count is read on each pass, so every pin present when the
                // setter runs receives the value; pins added later are not touched here.
                while (i < Collection.Count)
                {
                    Collection.SetShowDescription(i, value);
                    i++;
                }
            }
        }

        public bool Inspectable
        {
            get
            {
                return inspectable;
            }
            set
            {
                inspectable = value;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetInspectable(i, value);
                    i++;
                }
            }
        }

        public bool Clickable
        {
            set
            {
                clickable = value;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetClickable(i, value);
                    i++;
                }
            }
        }

        public bool DoubleClickable
        {
            set
            {
                doubleClickable = value;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetDoubleClickable(i, value);
                    i++;
                }
            }
        }

        public override bool Visible
        {
            get
            {
                return visible;
            }
            set
            {
                visible = value;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetVisible(i, value);
                    i++;
                }
            }
        }

        public int ZIndex
        {
            get
            {
                return zIndex;
            }
            set
            {
                // Negative values are ignored without any error: setting -1 leaves both the stored
                // zIndex and every pin unchanged, while 0 and above are stored and applied.
                if (value < 0) return;
                var num = value;
                zIndex = num;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetZIndex(i, num);
                    i++;
                }
            }
        }

        public bool Draggable
        {
            set
            {
                draggable = value;
                int i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetDraggable(i, value);
                    i++;
                }
            }
        }

        public CharPinDisplaySettings DisplaySettings
        {
            get
            {
                // The "as" cast yields null rather than throwing if the Normal settings held by
                // the base layer are not CharPinDisplaySettings.
                return GetDisplaySettings(DisplayModeOption.Normal) as CharPinDisplaySettings;
            }
            set
            {
                // A null value is ignored, so the layer and its pins keep their current settings.
                if (value == null) return;
                // The settings are copied into the layer's Normal mode before the pins are
                // updated, so the loop below runs after the layer holds the new values.
                CopyDisplaySettings(DisplayModeOption.Normal, value);
                var i = 0;
                while (i < Collection.Count)
                {
                    // Each pin gets null for the Normal mode instead of the new object.
                    Collection.SetDisplaySettings(i, DisplayModeOption.Normal, null);
                    i++;
                }
            }
        }

        public CharPinDisplaySettings HighlightDisplaySettings
        {
            get
            {
                return GetDisplaySettings(DisplayModeOption.Highlighted) as CharPinDisplaySettings;
            }
            set
            {
                if (value == null) return;
                // Same order as DisplaySettings, but for the Highlighted mode.
                CopyDisplaySettings(DisplayModeOption.Highlighted, value);
                var i = 0;
                while (i < Collection.Count)
                {
                    Collection.SetDisplaySettings(i, DisplayModeOption.Highlighted, null);
                    i++;
                }
            }
        }

        public CharPinCollection Collection { get; private set; }

        internal CharPinLayer(MapServiceBase map, string name, object resources = null) : base(map,
            FeatureLayerTypeOption.CharPin, name, resources)
        {
            // Normal mode uses default CharPinDisplaySettings, and Highlighted mode differs only
            // by a light blue fill.
            SetDisplaySettings(DisplayModeOption.Normal, new CharPinDisplaySettings());
            SetDisplaySettings(DisplayModeOption.Highlighted, new CharPinDisplaySettings
            {
                FillColor = CalvobexColor.LightBlue
            });
            // The collection is created here, so none of the property setters can be used before
            // this point.
            Collection = new CharPinCollection(this);
            // These defaults are written to the fields directly rather than through the property
            // setters, so no per-pin loops run.
            showDescription = true;
            inspectable = true;
            clickable = true;
            doubleClickable = true;
            visible = true;
            zIndex = 0;
            draggable = false;
        }
    }
}
