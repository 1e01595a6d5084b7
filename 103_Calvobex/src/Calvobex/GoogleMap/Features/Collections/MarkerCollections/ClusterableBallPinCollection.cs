/*
 * Keeps the ball pins of a clusterable ball pin layer and changes them by list index. Every public
 * operation first calls EnsureInitialized on the layer's Source. Property setters then change the
 * pin held in BallPins and call RefreshMarker with the same index. Adding, removing, visibility,
 * dragging, z-order and similar flags are handed to a MarkerCollectionExtensions2 helper, with
 * this collection passed as the first argument.
 */
using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    public sealed class ClusterableBallPinCollection : FeatureCollectionBase
    {
        /// <summary>
        /// Set once by the constructor. Its Source is initialized before any pin is read or
        /// changed.
        /// </summary>
        internal ClusterableBallPinLayer Layer
        {
            get;
            private set;
        }

        /// <summary>
        /// A given index means the same pin for the indexer and for every method below that takes
        /// an index.
        /// </summary>
        internal List<BallPin> BallPins
        {
            get;
            private set;
        }

        internal ClusterableBallPinCollection(ClusterableBallPinLayer clusterableBallPinLayer)
            : base()
        {
            this.Layer = clusterableBallPinLayer;
            this.BallPins = new List<BallPin>();
        }

        /// <summary>
        /// Read-only access with no bounds check of its own. An index outside the list makes List
        /// throw ArgumentOutOfRangeException.
        /// </summary>
        public BallPin this[int i]
        {
            get
            {
                return this.BallPins[i];
            }
        }

        public void Add(BallPin pin)
        {
            Layer.Source.EnsureInitialized();

            MarkerCollectionExtensions2.AddMarker(this, pin);
        }

        public void SetDisplaySettings(int index, DisplayModeOption displayMode, BallPinDisplaySettings displaySettings)
        {
            Layer.Source.EnsureInitialized();
            // The new settings are stored on the pin first, then RefreshMarker is called with the
            // same index. The other setters keep this order.
            BallPins[index].SetDisplaySettings(displayMode, displaySettings);
            MarkerCollectionExtensions2.RefreshMarker(this, index);
        }

        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            Layer.Source.EnsureInitialized();
            BallPins[index].DisplayMode = displayMode;
            MarkerCollectionExtensions2.RefreshMarker(this, index);
        }

        public void SetDescription(int index, string description)
        {
            Layer.Source.EnsureInitialized();
            // Null and empty input are both stored as "", so this method never leaves Description
            // null.
            BallPins[index].Description = string.IsNullOrEmpty(description) ? "" : description;
            MarkerCollectionExtensions2.RefreshMarker(this, index);
        }

        public void SetText(int index, string text)
        {
            Layer.Source.EnsureInitialized();
            BallPins[index].Text = string.IsNullOrEmpty(text) ? "" : text;
            MarkerCollectionExtensions2.RefreshMarker(this, index);
        }

        /// <summary>
        /// Sets the description, text and both display settings, then refreshes once. Calling the
        /// single setters would refresh several times instead.
        /// </summary>
        public void SetOptions(int index, string description, string text, BallPinDisplaySettings displaySettings, BallPinDisplaySettings highlightDisplaySettings)
        {
            Layer.Source.EnsureInitialized();

            BallPin bubblePin = BallPins[index];

            bubblePin.Description = string.IsNullOrEmpty(description) ? "" : description;
            BallPins[index].Text = string.IsNullOrEmpty(text) ? "" : text;

            // Highlight settings are stored before Visible settings. Each call names its own
            // display mode.
            BallPins[index].SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);
            BallPins[index].SetDisplaySettings(DisplayModeOption.Visible, displaySettings);

            MarkerCollectionExtensions2.RefreshMarker(this, index);
        }

        public void Remove(int index)
        {
            Layer.Source.EnsureInitialized();
            // Removal goes through the helper, not BallPins.RemoveAt, so later pins move down one
            // index.
            MarkerCollectionExtensions2.RemoveMarker(this, index);
        }

        public void RemoveAll()
        {
            Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions2.ClearMarkers(this);
        }

        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions2.SetMarkerDoubleClickable(this, index, doubleClickable);
        }

        public void SetVisible(int index, bool visible)
        {
            Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions2.SetMarkerVisible(this, index, visible);
        }

        internal void SetAllZIndex(int zIndex)
        {
            Layer.Source.EnsureInitialized();

            // Initialization still runs, but any value below 1 is ignored without an error. For
            // example, 0 or -5 changes nothing, while 1 is passed to the helper.
            if (zIndex < 1)
            {
                return;
            }

            MarkerCollectionExtensions2.SetAllMarkersZIndex(this, zIndex);
        }

        public void SetZIndex(int index, int zIndex)
        {
            Layer.Source.EnsureInitialized();

            // The same rule as SetAllZIndex, applied to one marker: a zIndex below 1 returns
            // without a change.
            if (zIndex < 1)
            {
                return;
            }

            MarkerCollectionExtensions2.SetMarkerZIndex(this, index, zIndex);
        }

        public void SetDraggable(int index, bool draggable)
        {
            Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions2.SetMarkerDraggable(this, index, draggable);
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions2.SetMarkerShowDescription(this, index, showDescription);
        }
    }
}
