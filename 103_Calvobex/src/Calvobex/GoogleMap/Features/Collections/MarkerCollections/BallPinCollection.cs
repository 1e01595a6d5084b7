namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using System.Collections.Generic;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.Markers;
    using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
    using Calvobex.GoogleMap.Features.Markers;

    /// <summary>
    /// This class represents a collection of ball pin markers, including methods of adding and removing them.
    /// </summary>
    public sealed class BallPinCollection : FeatureCollectionBase
    {
        /// <summary>
        /// The ball pin marker layer object that this object belongs to.
        /// </summary>
        internal BallPinLayer Layer { get; private set; }

        /// <summary>
        /// The ball pin collection on the map that corresponds to this object.
        /// </summary>
        internal List<BallPin> Pins { get; private set; }

        /// <summary>
        /// Constructor of the ball pin collection.
        /// </summary>
        /// <param name="ballPinLayer">Reference to the ball pin layer this collection belong to.</param>
        internal BallPinCollection(BallPinLayer ballPinLayer)
        {
            Pins = new List<BallPin>();
            Layer = ballPinLayer;
        }

        /// <summary>
        /// Returns the ball pin count in the layer.
        /// </summary>
        public int Count
        {
            get
            {
                return this.Pins.Count;
            }
        }

        /// <summary>
        /// Adds a new ball pin to the layer.
        /// </summary>
        /// <param name="pin">The new ball pin to be added to the layer.</param>
        public void Add(BallPin pin)
        {
            this.Layer.Source.EnsureInitialized();
            // add this ball pin to the collection
            MarkerCollectionExtensions.AddMarker(this, pin);
        }

        /// <summary>
        /// Adds a new ball pin to the layer.
        /// </summary>
        /// <param name="pin">The new ball pin to be added to the layer.</param>
        /// <param name="displayMode">The display setting option (normal or highlight).</param>
        /// <param name="displaySettings">Display settings for the ball pin during normal display.</param>
        /// <param name="highlightDisplaySettings">Display settings for the ball pin during highlight display.</param>
        public void Add(BallPin pin, DisplayModeOption displayMode, BallPinDisplaySettings displaySettings, BallPinDisplaySettings highlightDisplaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            // set the display mode for the ball pin being added
            pin.DisplayMode = displayMode;
            // initialize the display settings of the ball pin, if any
            pin.SetDisplaySettings(DisplayModeOption.NormalDisplay, displaySettings);
            // initialize the display settings for highlight, if any
            pin.SetDisplaySettings(DisplayModeOption.HightlightDisplay, highlightDisplaySettings);
            // add this ball pin to the collection
            MarkerCollectionExtensions.AddMarker(this, pin);
        }

        /// <summary>
        /// Sets the display settings of the ball pin with the given index.
        /// </summary>
        /// <param name="index">The index of the ball pin whose display settings are to be set.</param>
        /// <param name="displayMode">The display setting option (normal or highlight).</param>
        /// <param name="displaySettings">The display settings of the ball pin.</param>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode, BallPinDisplaySettings displaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            // initialize the display settings of the pin specified by its index from argument
            this.Pins[index].SetDisplaySettings(displayMode, displaySettings);
            // update the ball pin on the map
            MarkerCollectionExtensions.NotifyMarkerDisplay(this, index);
        }

        /// <summary>
        /// Sets the description for the ball pin located at the specified index within the collection.
        /// </summary>
        /// <param name="index">The index of the ball pin within the collection.</param>
        /// <param name="description">The new description for the specified ball pin.</param>
        public void SetDescription(int index, string description)
        {
            this.Layer.Source.EnsureInitialized();
            this.Pins[index].Description = string.IsNullOrEmpty(description) ? string.Empty : description;
            MarkerCollectionExtensions.NotifyMarkerDisplay(this, index);
        }

        /// <summary>
        /// Sets the text for the ball pin located at the specified index within the collection.
        /// </summary>
        /// <param name="index">The index of the ball pin within the collection.</param>
        /// <param name="text">The new text for the specified ball pin.</param>
        public void SetText(int index, string text)
        {
            this.Layer.Source.EnsureInitialized();
            this.Pins[index].Text = string.IsNullOrEmpty(text) ? string.Empty : text;
            MarkerCollectionExtensions.NotifyMarkerDisplay(this, index);
        }

        /// <summary>
        /// Sets the description, the text and the normal and highlight display settings of the ball pin with the given index.
        /// </summary>
        /// <param name="index">The index of the ball pin whose options are to be set.</param>
        /// <param name="description">The new description for the specified ball pin.</param>
        /// <param name="text">The new text for the specified ball pin.</param>
        /// <param name="displaySettings">Display settings for the ball pin during normal display.</param>
        /// <param name="highlightDisplaySettings">Display settings for the ball pin during highlight display.</param>
        public void SetOptions(int index, string description, string text, BallPinDisplaySettings displaySettings, BallPinDisplaySettings highlightDisplaySettings)
        {
            this.Layer.Source.EnsureInitialized();
            // modify the description and text of the ball pin being modified
            BallPin pin = this.Pins[index];
            pin.Description = string.IsNullOrEmpty(description) ? string.Empty : description;
            pin.Text = string.IsNullOrEmpty(text) ? string.Empty : text;
            // initialize the display settings of the ball pin in this collection
            pin.SetDisplaySettings(DisplayModeOption.NormalDisplay, displaySettings);
            // initialize the display settings for highlight, if any
            pin.SetDisplaySettings(DisplayModeOption.HightlightDisplay, highlightDisplaySettings);
            // update the ball pin on the map
            MarkerCollectionExtensions.NotifyMarkerDisplay(this, index);
        }

        /// <summary>
        /// Removes all ball pins in this collection.
        /// </summary>
        public void RemoveAll()
        {
            this.Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions.RemoveAllMarkers(this);
        }

        /// <summary>
        /// Sets the specified ball pin to clickable or not clickable.
        /// </summary>
        /// <param name="index">The index of the ball pin whose clickable property is to be set.</param>
        /// <param name="clickable">True or false to set the ball pin to clickable or not clickable.</param>
        public void SetClickable(int index, bool clickable)
        {
            this.Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions.SetMarkerClickable(this, index, clickable);
        }

        /// <summary>
        /// Sets the specified ball pin to draggable or not draggable.
        /// </summary>
        /// <param name="index">The index of the ball pin whose draggable property is to be set.</param>
        /// <param name="draggable">True or false to set the ball pin to draggable or not draggable.</param>
        public void SetDraggable(int index, bool draggable)
        {
            this.Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions.SetMarkerDraggable(this, index, draggable);
        }

        /// <summary>
        /// Sets whether the info window of a ball pin relies on its description.
        /// </summary>
        /// <param name="index">The index of the ball pin whose showDescription property is to be set.</param>
        /// <param name="showDescription">True or false to set the description value to the info text.</param>
        public void SetShowDescription(int index, bool showDescription)
        {
            this.Layer.Source.EnsureInitialized();
            MarkerCollectionExtensions.SetMarkerShowDescription(this, index, showDescription);
        }
    }
}
