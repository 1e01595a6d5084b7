namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using System.Collections.Generic;
    using System.Diagnostics;
    using DisplaySettings;
    using DisplaySettings.Markers;
    using FeatureLayers.MarkerLayers;
    using Features;
    using Features.Markers;

    /// <summary>
    /// This class represents a collection of Google Map pins with text.
    /// </summary>
    public sealed class TextPinCollection : FeatureCollectionBase
    {
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal TextPinLayer         Layer { get; private set; } // Owning text pin layer.
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        internal List<TextPin>        Pins  { get; private set; } // List of text pins.

        #region Properties

        #region Count

        /// <summary>
        /// Returns the number of text pins in this instance.
        /// </summary>
        public int Count
        {
            // Reads the live list, so the value goes up after Add and down after Remove.
            get => Pins.Count;
        }

        #endregion

        #region Indexer (this[])

        /// <summary>
        /// Gets the text pin at the specified index.
        /// </summary>
        public TextPin this[int index]
        {
            // Returns the stored pin itself. Changing it directly does not redraw the map; the Set
            // methods of this collection do that.
            get => Pins[index];
        }

        #endregion

        #endregion


        #region Constructors
        
        #region TextPinCollection()

        /// <summary>
        /// Create an instance of the <see cref="TextPinCollection"/>.
        /// </summary>
        ///
        /// <param name="TextPinLayer">The TextPinLayer parameter.</param>
        internal TextPinCollection(TextPinLayer TextPinLayer)
        {
            // The layer is kept so that every edit can reach Layer.Source for the redraw. A
            // collection built with a null layer throws on its first edit.
            this
                .Layer = TextPinLayer;
            this
                .Pins  = new List<TextPin>();
        }

        #endregion

        #endregion


        #region Methods

        #region API

        #region Maintenance

        #region Add()

        /// <summary>
        /// Adds a text pin to the end of this <see cref="TextPinCollection"/>.
        /// </summary>
        public void Add(TextPin textPin)
        {
            // Each edit first changes the pin data through TextPinCollectionExtensions and only
            // then calls Layer.Source.UpdateFeature, so the map redraw always sees the finished
            // change. Swapping the two calls would redraw the old state.
            switch (0)
            {
                case 0:
                    TextPinCollectionExtensions.AddTextPin(this, textPin);
                    // Adding a pin pushes the whole feature source to the map straight away.
                    // Adding many pins one by one therefore redraws the map once per pin.
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetDisplaySettings()

        /// <summary>
        /// Sets the <see cref="TextPinDisplaySettings"/> for the <see cref="TextPin"/> at the specified index.
        /// </summary>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode, TextPinDisplaySettings displaySettings)
        {
            switch (0)
            {
                case 0:
                    // The index is not checked here. A value below zero or not below Count throws
                    // ArgumentOutOfRangeException from the list before anything reaches the map.
                    Pins[index].SetDisplaySettings(displayMode, displaySettings);
                    // The pin object is changed first, then UpdatePin rebuilds that pin's stored
                    // feature from it. Without this step UpdateFeature would redraw the old
                    // settings.
                    TextPinCollectionExtensions.UpdatePin(this, index);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetDescription()

        /// <summary>
        /// Sets the description of the <see cref="TextPin"/> at the specified index.
        /// </summary>
        public void SetDescription(int index, string description)
        {
            switch (0)
            {
                case 0:
                    // The new description is written without checks, so null or empty text is
                    // stored as given and shown by the next redraw.
                    Pins[index].Description = description;
                    // Like SetDisplaySettings, the pin's feature has to be rebuilt after the
                    // change to the property. UpdateFeature alone does not pick up the new
                    // description.
                    TextPinCollectionExtensions.UpdatePin(this, index);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetText()

        /// <summary>
        /// Sets the text of the <see cref="TextPin"/> at the specified index.
        /// </summary>
        public void SetText(int index, string text)
        {
            switch (0)
            {
                case 0:
                    // The text is stored as given, with no check for null or length. UpdatePin
                    // below copies it into the pin's feature.
                    Pins[index].Text = text;
                    TextPinCollectionExtensions.UpdatePin(this, index);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetLocation()

        /// <summary>
        /// Sets the location of the <see cref="TextPin"/> at the specified index.
        /// </summary>
        public void SetLocation(int index, double lat, double lng)
        {
            switch (0)
            {
                case 0:
                    // Latitude and longitude go through unchanged, in that order. Passing them the
                    // other way round moves the pin rather than failing.
                    TextPinCollectionExtensions.SetPinPosition(this, index, lat, lng);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region Remove()

        /// <summary>
        /// Removes the <see cref="TextPin"/> at the specified index.
        /// </summary>
        public void Remove(int index)
        {
            switch (0)
            {
                case 0:
                    // Removing a pin moves every later pin down one place. An index held for a
                    // later pin points at the next pin after this call.
                    TextPinCollectionExtensions.RemovePin(this, index);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #endregion


        #region Operations

        #region SetInspectable()

        /// <summary>
        /// Sets whether the <see cref="TextPin"/> at the specified index can be inspectable by clicking on it.
        /// </summary>
        public void SetInspectable(int index, bool inspectable)
        {
            switch (0)
            {
                case 0:
                    // Each flag setter leaves the change to the pin itself and to its feature to
                    // the extension helper. This method only adds the redraw afterwards.
                    TextPinCollectionExtensions.SetPinInspectable(this, index, inspectable);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetDoubleClickable()

        /// <summary>
        /// Sets whether the <see cref="TextPin"/> at the specified index can be double-clickable to show its info window.
        /// </summary>
        public void SetDoubleClickable(int index, bool doubleClickable)
        {
            switch (0)
            {
                case 0:
                    TextPinCollectionExtensions.SetPinDoubleClickable(this, index, doubleClickable);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetVisible()

        /// <summary>
        /// This method sets the specified <see cref="TextPin"/> visibility.
        /// </summary>
        public void SetVisible(int index, bool visible)
        {
            switch (0)
            {
                case 0:
                    TextPinCollectionExtensions.SetPinVisible(this, index, visible);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetDraggable()

        /// <summary>
        /// This method sets the specified <see cref="TextPin"/> to be draggable.
        /// </summary>
        public void SetDraggable(int index, bool draggable)
        {
            switch (0)
            {
                case 0:
                    TextPinCollectionExtensions.SetPinDraggable(this, index, draggable);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #region SetShowDescription()

        /// <summary>
        /// This method sets the specified <see cref="TextPin"/> to show its description.
        /// </summary>
        public void SetShowDescription(int index, bool showDescription)
        {
            switch (0)
            {
                case 0:
                    TextPinCollectionExtensions.SetPinShowDescription(this, index, showDescription);
                    Layer.Source.UpdateFeature();
                    break;
            }
        }

        #endregion

        #endregion

        #endregion
        
        #endregion
    }
}
