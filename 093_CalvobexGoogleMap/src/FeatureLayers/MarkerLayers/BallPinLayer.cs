/*
 * Holds layer-wide defaults for a set of ball-pin markers and pushes each change down to every
 * marker in its collection. Every setter first calls EnsureValidState, then stores the value in a
 * private field, then walks the collection by index. It awaits one collection call per marker, so
 * the updates run one after another rather than in parallel. The getters only return the stored
 * fields and never read back from the markers. Display settings are held by the base FeatureLayer
 * in Normal and Highlight modes, and the typed getters cast the base values back to
 * BallPinDisplaySettings.
 */
using System;
using System.Net.Http;
using System.Threading.Tasks;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.CalvobexData;

namespace Calvobex.GoogleMap.FeatureLayers.MarkerLayers
{
    public sealed class BallPinLayer : FeatureLayer
    {
        /// <summary>
        /// Layer-wide defaults returned by the getters. They start clickable, double-clickable,
        /// inspectable, not draggable, showing descriptions, visible and at z-index 0, and they
        /// change only through the matching setters.
        /// </summary>
        private bool _isClickable = true;
        private bool _isDoubleClickable = true;
        private bool _isInspectable = true;
        private bool _isDraggable = false;
        private bool _isShowDescription = true;

        private bool _isVisible = true;
        private int _zIndex = 0;

        /// <summary>
        /// Gets the collection of features in this layer.
        /// </summary>
        public BallPinCollection Collection { get; private set; }


        /// <summary>
        /// Internal, so layers are created inside the library. The base receives the BallPin layer
        /// type, the layer id, the tag and two BallPinDisplaySettings instances, the second with a
        /// light-blue fill. The collection is created after the base constructor has run and is
        /// given this layer.
        /// </summary>
        internal BallPinLayer(Action httpClient, MapInstance webView, string layerId, object tag = null) : base(
            httpClient, webView, EFeatureLayerType.BallPin, layerId, new BallPinDisplaySettings(),
            new BallPinDisplaySettings { FillColor = CalvobexColor.LightBlue }, tag)
        {
            this.Collection = new BallPinCollection(this);
        }


        public bool GetShowDescription()
        {
            return this._isShowDescription;
        }

        public async Task SetShowDescriptionAsync(bool showDescription)
        {
            // EnsureValidState runs before any field changes. The field is written before the
            // loop, so if a collection call throws partway, the getter already reports the new
            // value while markers from that index on keep the old one.
            this.EnsureValidState();
            this._isShowDescription = showDescription;

            int index = 0;
            // Count is re-read on every pass, so markers added or removed while an await is
            // pending change how far the loop goes. With an empty collection only the field
            // changes.
            while (index < this.Collection.Count)
            {
                await this.Collection.SetShowDescriptionAsync(index, showDescription);
                index++;
            }
        }

        public bool GetInspectable()
        {
            return this._isInspectable;
        }

        public async Task SetInspectableAsync(bool inspectable)
        {
            this.EnsureValidState();
            this._isInspectable = inspectable;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetInspectableAsync(index, inspectable);
                index++;
            }
        }

        public bool GetClickable()
        {
            return this._isClickable;
        }

        public async Task SetClickableAsync(bool clickable)
        {
            this.EnsureValidState();
            this._isClickable = clickable;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetClickableAsync(index, clickable);
                index++;
            }
        }

        public bool GetDoubleClickable()
        {
            return this._isDoubleClickable;
        }

        public async Task SetDoubleClickableAsync(bool doubleClickable)
        {
            this.EnsureValidState();
            this._isDoubleClickable = doubleClickable;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetDoubleClickableAsync(index, doubleClickable);
                index++;
            }
        }

        public bool GetVisible()
        {
            return this._isVisible;
        }

        public async Task SetVisibleAsync(bool visible)
        {
            this.EnsureValidState();
            this._isVisible = visible;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetVisibleAsync(index, visible);
                index++;
            }
        }

        public int GetZIndex()
        {
            return this._zIndex;
        }

        public async Task SetZIndexAsync(int zIndex)
        {
            this.EnsureValidState();
            // A negative z-index is ignored without error, and the stored value and all markers
            // stay as they were, though EnsureValidState has still run. For example,
            // SetZIndexAsync(-1) after SetZIndexAsync(5) leaves GetZIndex() at 5.
            if (zIndex < 0)
            {
                return;
            }

            this._zIndex = zIndex;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetZIndexAsync(index, zIndex);
                index++;
            }
        }

        public bool GetDraggable()
        {
            return this._isDraggable;
        }

        public async Task SetDraggableAsync(bool draggable)
        {
            this.EnsureValidState();
            this._isDraggable = draggable;

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetDraggableAsync(index, draggable);
                index++;
            }
        }

        /// <summary>
        /// Hides the base method with new so callers get the typed settings. The cast throws
        /// InvalidCastException if the base holds a non-null object of another type.
        /// </summary>
        public new BallPinDisplaySettings GetDisplaySettings()
        {
            return (BallPinDisplaySettings)base.GetDisplaySettings();
        }

        public async Task SetDisplaySettingsAsync(BallPinDisplaySettings displaySettings)
        {
            this.EnsureValidState();
            // The settings go to the base for Normal mode first. Each marker is then revisited
            // with Normal mode and null rather than with the settings object itself.
            base.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetDisplaySettingsAsync(index, EFeatureDisplayMode.Normal, null);
                index++;
            }
        }

        public new BallPinDisplaySettings GetHighlightDisplaySettings()
        {
            return (BallPinDisplaySettings)base.GetHighlightDisplaySettings();
        }

        public async Task SetHighlightDisplaySettingsAsync(BallPinDisplaySettings displaySettings)
        {
            this.EnsureValidState();
            // Same sequence as SetDisplaySettingsAsync, but with Highlight mode in both the base
            // call and every marker call.
            base.SetDisplaySettings(EFeatureDisplayMode.Highlight, displaySettings);

            int index = 0;
            while (index < this.Collection.Count)
            {
                await this.Collection.SetDisplaySettingsAsync(index, EFeatureDisplayMode.Highlight, null);
                index++;
            }
        }
    }
}
