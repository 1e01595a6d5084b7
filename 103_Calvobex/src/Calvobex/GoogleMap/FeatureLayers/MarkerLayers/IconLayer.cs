using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Utility;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <summary>
    /// Google Map Icon Layer.
    /// </summary>
    public sealed class IconLayer : FeatureLayer
    {
        /// <summary>
        /// Layer-wide values that every setter below also applies to each marker by index.
        /// </summary>
        private bool showDescription;
        private bool inspectable;
        private bool clickable;
        private bool doubleClickable;
        private bool visible;
        private int zIndex;
        private bool draggable;

        /// <summary>
        /// Determines whether show the description of Icon in the popup window.
        /// </summary>
        public bool ShowDescription
        {
            get { return showDescription; }
            set
            {
                // The layer value is stored first and then pushed to each marker in the collection
                // at this moment. With an empty collection, only the layer value changes.
                showDescription = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetShowDescription(i, value);
                }
            }
        }

        /// <summary>
        /// Determine whether inspect the Icon position when mouse-move over it.
        /// </summary>
        public bool Inspectable
        {
            set
            {
                inspectable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetInspectable(i, value);
                }
            }
        }

        /// <summary>
        /// Determines whether mouse-click over it will open an information popup window.
        /// </summary>
        public bool Clickable
        {
            set
            {
                clickable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Determines whether map can be double clicked around this overlay.
        /// </summary>
        public bool DoubleClickable
        {
            get { return doubleClickable; }
            set
            {
                doubleClickable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetDoubleClickable(i, value);
                }
            }
        }

        /// <summary>
        /// Determines whether this overlay is visible or not.
        /// </summary>
        public override bool Visible
        {
            get { return visible; }
            set
            {
                visible = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetVisible(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets marker overlays to be drawn with pre-defined order.
        /// </summary>
        public int ZIndex
        {
            get { return zIndex; }
            set
            {
                // Negative values are ignored silently, so both the layer value and every marker
                // keep their previous z-index. Zero is accepted.
                if (value < CommonConstants.Zero) return;

                this.zIndex = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetZIndex(i, value);
                }
            }
        }

        /// <summary>
        /// Gets or sets whether this Features can be dragged around.
        /// </summary>
        public bool Draggable
        {
            get { return draggable; }
            set
            {
                draggable = value;

                for (int i = 0; i < this.Collection.Count; i++)
                {
                    this.Collection.SetDraggable(i, value);
                }
            }
        }

        /// <summary>
        /// Sets Icon general display settings, which further customize Icon display modes.
        /// </summary>
        public IconDisplaySettings DisplaySettings
        {
            set
            {
                // A null value leaves the current Default settings and all markers unchanged.
                if (value.IsNull())
                {
                    return;
                }

                // The layer keeps its own copy of the passed settings for the Default mode. This
                // happens before the loop, so the layer copy is in place when each marker is
                // updated.
                this.CopyDisplaySettings(DisplayModeOption.Default, value);

                for (int i = CommonConstants.Zero; i < this.Collection.Count; i++)
                {
                    // Each marker receives null for the Default mode rather than the passed
                    // object.
                    this.Collection.SetDisplaySettings(i, DisplayModeOption.Default, null);
                }
            }
        }

        /// <summary>
        /// Gets or sets Icon highlight display settings, which further customize Icon highlight display modes.
        /// </summary>
        public IconDisplaySettings HighlightDisplaySettings
        {
            // The "as" cast yields null if the stored Highlight settings are not
            // IconDisplaySettings.
            get { return this.GetDisplaySettings(DisplayModeOption.Highlight) as IconDisplaySettings; }
            set
            {
                if (value.IsNull())
                {
                    return;
                }

                // The Highlight copy is stored on the layer before any marker is touched, as with
                // DisplaySettings.
                this.CopyDisplaySettings(DisplayModeOption.Highlight, value);

                for (int i = CommonConstants.Zero; i < this.Collection.Count; i++)
                {
                    // Each marker receives null for the Highlight mode rather than the passed
                    // object.
                    this.Collection.SetDisplaySettings(i, DisplayModeOption.Highlight, null);
                }
            }
        }

        /// <summary>
        /// Gets IconCollection to change the styles of all IconCollection.
        /// </summary>
        public IconCollection Collection { get; private set; }

        /// <summary>
        /// Fields are assigned directly rather than through the properties, so no per-marker loop
        /// runs while Collection is still null.
        /// </summary>
        internal IconLayer(MapServiceBase parent, string name, object custom = null) : 
            base(parent, FeatureLayerTypeOption.Icon, name, custom)
        {
            this.showDescription = true;
            this.inspectable = true;
            this.clickable = true;
            this.doubleClickable = true;
            this.visible = true;
            this.zIndex = 0;
            this.draggable = false;

            // Both display modes start with fresh default settings, so HighlightDisplaySettings
            // has a value even if no highlight setter is ever called.
            this.SetDisplaySettings(DisplayModeOption.Default, new IconDisplaySettings());
            this.SetDisplaySettings(DisplayModeOption.Highlight, new IconDisplaySettings());
            // Collection is created last and receives this layer as its owner.
            this.Collection = new IconCollection(this);
        }
    }
}
