/*
 * Keeps layer-wide settings for SVG pins and pushes each change to every pin in the layer's
 * collection. Each async setter calls InitializedIndicator first, stores the new value in its
 * field, then walks the collection by index and awaits one per-item call at a time. The getters
 * return only the stored field, not values read back from the pins. Normal and highlight display
 * settings are stored through the base class's cache rather than in fields of this class.
 */
namespace Calvobex.GoogleMap.FeatureLayers.AdvancedMarkerLayers
{
    using System;
    using System.Threading.Tasks;

    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.AdvancedMarkers;
    using Calvobex.GoogleMap.Features.Collections.AdvancedMarkerCollections;

    public sealed class SvgPinLayer :
        FeatureLayer
    {
        /// <summary>
        /// Starting values: clickable, showing descriptions and visible start true;
        /// double-clickable, draggable, inspectable and z-index 0 start off.
        /// </summary>
        private bool _clickable = true;
        private bool _doubleClickable;
        private bool _draggable;
        private bool _inspectable;
        private bool _showDescription = true;
        private int _zIndex;
        private bool _visible = true;
        /// <summary>
        /// Assigned once in the constructor and never replaced, so the collection object stays the
        /// same for the layer's lifetime.
        /// </summary>
        private SvgPinCollection _collection;


        public bool GetShowDescription()
        {
            return (this._showDescription);
        }

        /// <summary>
        /// The field is written before the loop, so if one per-item call throws, the getter already
        /// reports the new value while later pins keep the old one.
        /// </summary>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            this.InitializedIndicator.Invoke();

            this._showDescription = showDescription;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                // Count is read again on each pass and each call is awaited before the next
                // starts, so pins are updated one at a time in index order.
                await this.Collection.SetShowDescriptionAsync(index, showDescription);
            }
        }

        public bool GetInspectable()
        {
            return (this._inspectable);
        }

        public async Task SetInspectableAsync(bool inspectable)
        {
            this.InitializedIndicator.Invoke();

            this._inspectable = inspectable;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetInspectableAsync(index, inspectable);
            }
        }

        public bool GetClickable()
        {
            return (this._clickable);
        }

        public async Task SetClickableAsync(bool clickable)
        {
            this.InitializedIndicator.Invoke();

            this._clickable = clickable;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetClickableAsync(index, clickable);
            }
        }

        public bool GetDoubleClickable()
        {
            return (this._doubleClickable);
        }

        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this.InitializedIndicator.Invoke();

            this._doubleClickable = doubleClickable;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetDoubleClickableAsync(index, doubleClickable);
            }
        }

        public bool GetVisible()
        {
            return this._visible;
        }

        /// <summary>
        /// Same store-then-propagate order as the other setters, so GetVisible reflects the
        /// requested value even while the per-pin updates are still running.
        /// </summary>
        public async Task SetVisibleAsync(bool visible)
        {
            this.InitializedIndicator.Invoke();

            this._visible = visible;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetVisibleAsync(index, visible);
            }
        }

        public int GetZIndex()
        {
            return (this._zIndex);
        }

        public async Task SetZIndexAsync(int zIndex)
        {
            this.InitializedIndicator.Invoke();

            // A negative value returns after InitializedIndicator runs but before anything is
            // stored, so SetZIndexAsync(-1) with a stored 3 leaves 3 in the field and on every
            // pin. Zero is accepted.
            if (zIndex < 0)
            {
                return;
            }

            this._zIndex = zIndex;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetZIndexAsync(index, zIndex);
            }
        }

        public bool GetDraggable()
        {
            return (this._draggable);
        }

        public async Task SetDraggableAsync(bool draggable)
        {
            this.InitializedIndicator.Invoke();

            this._draggable = draggable;

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                await this.Collection.SetDraggableAsync(index, draggable);
            }
        }

        public SvgPinDisplaySettings GetDisplaySettings()
        {
            // The base field is cast, which throws InvalidCastException if it holds anything other
            // than SvgPinDisplaySettings. The constructor stores SvgPinDisplaySettings instances
            // for both modes.
            return (SvgPinDisplaySettings)(this._displaySettings);
        }

        public async Task SetDisplaySettingsAsync(SvgPinDisplaySettings displaySettings)
        {
            this.InitializedIndicator.Invoke();

            // Cache DisplaySettings
            this.CacheDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                // Each pin receives only its index, the mode and null. The new settings object is
                // handed to CacheDisplaySettings, not passed to the collection.
                await this.Collection.SetDisplaySettingsAsync(
                    index,
                    EFeatureDisplayMode.Normal,
                    null);
            }
        }

        public SvgPinDisplaySettings GetHighlightDisplaySettings()
        {
            return (SvgPinDisplaySettings)(this._highlightDisplaySettings);
        }

        public async Task SetHighlightDisplaySettingsAsync(SvgPinDisplaySettings displaySettings)
        {
            this.InitializedIndicator.Invoke();

            // Cache DisplaySettings
            this.CacheDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            // Update existing collections
            for (var index = 0; index < this.Collection.Count; index++)
            {
                // Same as the normal-mode setter, but for the highlight mode, whose settings are
                // read back through the _highlightDisplaySettings field.
                await this.Collection.SetDisplaySettingsAsync(
                    index,
                    EFeatureDisplayMode.Highlight,
                    null);
            }
        }

        public SvgPinCollection Collection
        {
            get => this._collection;
            // The private setter keeps outside code from swapping in another collection.
            private set => this._collection = value;
        }


        /// <summary>
        /// The base constructor receives the SvgPinLayer type and fresh settings objects for the
        /// normal and highlight modes.
        /// </summary>
        internal SvgPinLayer(
            Action mainWindow,
            MapInstance map,
            string key,
            object tag = null)
            : base(
                mainWindow,
                map,
                EFeatureLayerType.SvgPinLayer,
                key,
                new SvgPinDisplaySettings(),
                new SvgPinDisplaySettings(),
                tag)
        {
            // The collection is built with a reference to this layer. It is set last, after the
            // base constructor has run.
            this.Collection = new SvgPinCollection(this);
        }
    }
}
