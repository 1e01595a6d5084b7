/*
 * Keeps an ordered list of dot pins for one dot pin layer and lets callers change pins by their
 * position in that list. Simple property changes are written straight to the pin in DotPins and
 * then passed to PinExtensions.RefreshPinDisplay. Adding, moving, clearing and flag changes are
 * handed entirely to PinExtensions. Every public method ends by refreshing the layer's source, so
 * each call, including each Add in a loop, triggers its own refresh.
 */
using System.Collections.Generic;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    public sealed class DotPinCollection : FeatureCollectionBase
    {
        /// <summary>
        /// The layer whose Source is refreshed after each change made through this collection.
        /// </summary>
        internal DotPinLayer Layer { get; private set; }

        /// <summary>
        /// The int index taken by the setters is a position in this list. Methods that read
        /// DotPins[index] themselves throw from the List indexer for an index outside 0..Count-1.
        /// </summary>
        internal List<DotPin> DotPins { get; private set; }

        internal DotPinCollection(DotPinLayer layer)
        {
            this.Layer = layer;
            this.DotPins = new List<DotPin>();
        }

        public void Add(DotPin dotPin)
        {
            PinExtensions.AddPin(this, dotPin);
            this.Layer.Source.Refresh();
        }

        public void Add(DotPin dotPin,
                        DisplayModeOption displayMode,
                        DotPinDisplaySettings displaySettings,
                        DotPinDisplaySettings highlightDisplaySettings)
        {
            // Mode and both settings are set on the pin before AddPin runs. displaySettings is
            // stored under Advanced and highlightDisplaySettings under Basic.
            dotPin.DisplayMode = displayMode;
            dotPin.SetDisplaySettings(DisplayModeOption.Advanced, displaySettings);
            dotPin.SetDisplaySettings(DisplayModeOption.Basic, highlightDisplaySettings);
            PinExtensions.AddPin(this, dotPin);
            this.Layer.Source.Refresh();
        }

        public void SetDisplaySettings(int index,
                                       DisplayModeOption displayMode,
                                       DotPinDisplaySettings displaySettings)
        {
            // The pin is changed before RefreshPinDisplay is called, so that call runs on the
            // updated pin; the setters below keep the same order.
            this.DotPins[index].SetDisplaySettings(displayMode, displaySettings);
            PinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.Refresh();
        }

        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            this.DotPins[index].DisplayMode = displayMode;
            PinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.Refresh();
        }

        public void SetDescription(int index, string description)
        {
            this.DotPins[index].Description = description;
            PinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.Refresh();
        }

        public void SetOptions(int index,
                               string description,
                               DotPinDisplaySettings displaySettings,
                               DotPinDisplaySettings highlightDisplaySettings)
        {
            // Uses the same mapping as the four-argument Add: highlight settings under Basic, main
            // settings under Advanced. The pin's display mode is left as it was.
            this.DotPins[index].SetDisplaySettings(DisplayModeOption.Basic, highlightDisplaySettings);
            this.DotPins[index].SetDisplaySettings(DisplayModeOption.Advanced, displaySettings);
            this.DotPins[index].Description = description;
            PinExtensions.RefreshPinDisplay(this, index);
            this.Layer.Source.Refresh();
        }

        public void SetLocation(int index, double lat, double lng)
        {
            // No RefreshPinDisplay call is made here; only the source refresh follows
            // SetPinPosition.
            PinExtensions.SetPinPosition(this, index, lat, lng);
            this.Layer.Source.Refresh();
        }

        public void RemoveAll()
        {
            PinExtensions.ClearPins(this);
            this.Layer.Source.Refresh();
        }

        public void SetInspectable(int index, bool inspectable)
        {
            // The inspectable, draggable and show-description setters pass the collection and
            // index to PinExtensions, and add only the source refresh.
            PinExtensions.SetPinInspectable(this, index, inspectable);
            this.Layer.Source.Refresh();
        }

        public void SetDraggable(int index, bool draggable)
        {
            PinExtensions.SetPinDraggable(this, index, draggable);
            this.Layer.Source.Refresh();
        }

        public void SetShowDescription(int index, bool showDescription)
        {
            PinExtensions.SetPinShowDescription(this, index, showDescription);
            this.Layer.Source.Refresh();
        }
    }
}
