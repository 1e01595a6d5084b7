using System.Threading.Tasks;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    /// <inheritdoc />
    public sealed class IconLayer : FeatureLayer
    {
        /// <summary>
        /// Layer-wide defaults; all but dragging start enabled and the stacking order starts at
        /// zero.
        /// </summary>
        private bool _showDescription = true;
        private bool _inspectable = true;
        private bool _clickable = true;
        private bool _doubleClickable = true;
        private bool _visible = true;
        /// <summary>
        /// Kept at zero or above, since the setter rejects negative values.
        /// </summary>
        private int _zIndex;
        private bool _draggable;

        /// <summary>
        /// whether to show the marker name as bubble tip.
        /// </summary>
        public bool GetShowDescription()
        {
            return _showDescription;
        }

        /// <summary>
        /// whether to show the marker name as bubble tip.
        /// </summary>
        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            // The field is set before the loop, so if the loop throws, the getter reports a value
            // not all markers share.
            _showDescription = showDescription;

            // Each marker is updated one at a time, awaiting each call, so a failure stops the
            // loop and leaves later markers with the old value while the layer field already holds
            // the new one.
            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetShowDescriptionAsync(i, showDescription);
            }
        }

        /// <summary>
        /// whether the user's query can hit this marker.
        /// </summary>
        public bool GetInspectable()
        {
            return _inspectable;
        }

        /// <summary>
        /// whether the user's query can hit this marker.
        /// </summary>
        public async Task SetInspectableAsync(bool inspectable)
        {
            _inspectable = inspectable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetInspectableAsync(i, inspectable);
            }
        }

        /// <summary>
        /// whether the marker can be single clicked
        /// </summary>
        public bool GetClickable()
        {
            return _clickable;
        }

        /// <summary>
        /// whether the marker can be single clicked
        /// </summary>
        public async Task SetClickableAsync(bool clickable)
        {
            _clickable = clickable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetClickableAsync(i, clickable);
            }
        }

        /// <summary>
        /// whether the marker can be double clicked 
        /// </summary>
        public bool GetDoubleClickable()
        {
            return _doubleClickable;
        }

        /// <summary>
        /// whether the marker can be double clicked 
        /// </summary>
        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            _doubleClickable = doubleClickable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDoubleClickableAsync(i, doubleClickable);
            }
        }

        /// <summary>
        /// whether show this marker.
        /// </summary>
        public bool GetVisible()
        {
            return _visible;
        }

        /// <summary>
        /// whether show this marker.
        /// </summary>
        public async Task SetVisibleAsync(bool visible)
        {
            _visible = visible;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetVisibleAsync(i, visible);
            }
        }

        /// <summary>
        /// Gets or sets the z index of this marker (superimposition priority)
        /// </summary>
        public int GetZIndex()
        {
            return _zIndex;
        }

        /// <summary>
        /// Gets or sets the z index of this marker (superimposition priority)
        /// </summary>
        public async Task SetZIndexAsync(int zIndex)
        {
            // Negative values are ignored entirely: the stored value stays unchanged and no marker
            // is touched, so callers get no signal that the call did nothing.
            if (zIndex < 0)
            {
                return;
            }

            _zIndex = zIndex;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetZIndexAsync(i, zIndex);
            }
        }

        public bool GetDraggable()
        {
            return _draggable;
        }

        public async Task SetDraggableAsync(bool draggable)
        {
            _draggable = draggable;

            for (var i = 0; i < Collection.Count; i++)
            {
                await Collection.SetDraggableAsync(i, draggable);
            }
        }
        
        /// <summary>
        /// get display settings
        /// </summary>
        public DisplaySettings.Markers.IconDisplaySettings GetDisplaySettings()
        {
            // The base class keeps the style as a general type; the cast holds because the
            // constructor always supplies icon settings.
            return (Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings)base.GetDisplaySettings();
        }

        /// <summary>
        /// set display settings
        /// </summary>
        public async Task SetDisplaySettingsAsync(DisplaySettings.Markers.IconDisplaySettings displaySettings)
        {
            // The layer-wide style is stored first, so markers told to refresh in the loop below
            // already see the new settings.
            await this.SetDisplaySettingAsync(Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Normal, displaySettings);
            for (var i = 0; i < Collection.Count; i++)
            {
                // Passing null for each marker appears to drop any per-marker style, so it falls
                // back to the layer's normal settings just stored.
                await Collection.SetDisplaySettingsAsync(
                    i,
                    Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Normal,
                    null);
            }
        }

        /// <summary>
        /// get display settings
        /// </summary>
        public DisplaySettings.Markers.IconDisplaySettings GetHighlightDisplaySettings()
        {
            // Same cast as for the normal style; it relies on the constructor passing icon
            // settings for the highlighted mode too.
            return (Calvobex.GoogleMap.DisplaySettings.Markers.IconDisplaySettings)this.HighlightDisplaySettings;
        }

        /// <summary>
        /// set display settings
        /// </summary>
        public async Task SetHighlightDisplaySettingsAsync(DisplaySettings.Markers.IconDisplaySettings displaySettings)
        {
            // Same order as the normal-style setter: the layer's highlighted style is stored
            // before markers are updated.
            await this.SetDisplaySettingAsync(Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Highlighted, displaySettings);
            for (var i = 0; i < Collection.Count; i++)
            {
                // Only the highlighted mode is reset per marker here; normal-mode styles are left
                // as they were.
                await Collection.SetDisplaySettingsAsync(
                    i,
                    Calvobex.GoogleMap.DisplaySettings.EFeatureDisplayMode.Highlighted,
                    null);
            }
        }

        /// <summary>
        /// Gets the item collection.
        /// </summary>
        public Features.Collections.MarkerCollections.IconCollection Collection { get; private set; }


        /// <summary>
        /// The base receives two separate new settings objects, one normal and one highlighted, so
        /// changing one never changes the other.
        /// </summary>
        internal IconLayer(
            System.Action map,
            MapInstance baseMapType,
            string id,
            object tag = null)
            : base(
                map,
                baseMapType,
                EFeatureLayerType.IconMarkers,
                id,
                new DisplaySettings.Markers.IconDisplaySettings(),
                new DisplaySettings.Markers.IconDisplaySettings(),
                tag)
        {
            // Created after the base constructor runs, so the collection gets a layer that is
            // already set up; until then Collection is null.
            Collection = new Features.Collections.MarkerCollections.IconCollection(this);
        }
    }
}
