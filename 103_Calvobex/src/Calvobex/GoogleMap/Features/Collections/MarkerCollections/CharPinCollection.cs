using System.Collections.Generic;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using Calvobex.GoogleMap.Features.Markers;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    /// <summary>
    /// The collection of char pins in a char pin layer.
    /// </summary>
    public sealed class CharPinCollection : FeatureCollectionBase
    {
        #region Fields / Properties

        /// <summary>
        /// Gets or sets the char pin layer which owns this collection.
        /// </summary>
        internal CharPinLayer Layer { get; private set; }

        /// <summary>
        /// Gets or sets the collection of char pins.
        /// </summary>
        internal List<CharPin> Pins { get; private set; }

        #endregion Fields / Properties


        #region Constructors

        internal CharPinCollection(CharPinLayer layer)
        {
            Layer = layer;
            Pins = new List<CharPin>();
        }

        #endregion Constructors


        #region Public Methods

        
        /// <summary>
        /// Gets the count of the pin in the collection.
        /// </summary>
        /// <returns>The count of the pin in the collection.</returns>
        public int Count
        {
            get
            {
                var count = Pins.Count;
                return count;
            }
        }

        /// <summary>
        /// Adds a char pin to the map.
        /// </summary>
        /// <param name="pin"></param>
        public void Add(CharPin pin)
        {
            Layer.Source.EnsureInitialized();

            CharPinExtensions.AddOnLayer(this, pin);
        }

        /// <summary>
        /// Adds a char pin to the map.
        /// </summary>
        /// <param name="pin"></param>
        /// <param name="displayMode"></param>
        /// <param name="displaySettings"></param>
        /// <param name="highlightDisplaySettings"></param>
        public void Add(CharPin pin, DisplayModeOption displayMode,
                        CharPinDisplaySettings displaySettings, CharPinDisplaySettings highlightDisplaySettings)
        {
            Layer.Source.EnsureInitialized();

            pin.DisplayMode = displayMode;
            pin.SetDisplaySettings(DisplayModeOption.Display, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);

            CharPinExtensions.AddOnLayer(this, pin);
        }

        /// <summary>
        /// Sets the display settings for the char pin.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="displayMode"></param>
        /// <param name="displaySettings"></param>
        public void SetDisplaySettings(int index, DisplayModeOption displayMode,
            CharPinDisplaySettings displaySettings)
        {
            Layer.Source.EnsureInitialized();
            Pins[index].SetDisplaySettings(displayMode, displaySettings);
            CharPinExtensions.UpdateOnLayer(this, index);
        }

        /// <summary>
        /// Sets the display mode for the char pin.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="displayMode"></param>
        public void SetDisplayMode(int index, DisplayModeOption displayMode)
        {
            Layer.Source.EnsureInitialized();
            Pins[index].DisplayMode = displayMode;
            CharPinExtensions.UpdateOnLayer(this, index);
        }

        /// <summary>
        /// Sets the char pin description.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="description"></param>
        public void SetDescription(int index, string description)
        {
            Layer.Source.EnsureInitialized();
            Pins[index].Description = string.IsNullOrEmpty(description) ? "" : description;

            CharPinExtensions.UpdateOnLayer(this, index);
        }

        /// <summary>
        /// Sets the char pin character string. In default, the character is displayed in the center of a pin.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="charStr"></param>
        public void SetChar(int index, string charStr)
        {
            Layer.Source.EnsureInitialized();
            Pins[index].Char = string.IsNullOrEmpty(charStr) ? "" : charStr;

            CharPinExtensions.UpdateOnLayer(this, index);
        }

        /// <summary>
        /// Sets the options of the char pin which is not point nor visibility.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="description"></param>
        /// <param name="charStr"></param>
        /// <param name="displaySettings"></param>
        /// <param name="highlightDisplaySettings"></param>
        public void SetOptions(int index, string description, string charStr,
            CharPinDisplaySettings displaySettings, CharPinDisplaySettings highlightDisplaySettings)
        {
            Layer.Source.EnsureInitialized();
            var pin = Pins[index];
            pin.Description = string.IsNullOrEmpty(description) ? "" : description;
            Pins[index].Char = string.IsNullOrEmpty(charStr) ? "" : charStr;

            pin.SetDisplaySettings(DisplayModeOption.Display, displaySettings);
            pin.SetDisplaySettings(DisplayModeOption.Highlight, highlightDisplaySettings);

            CharPinExtensions.UpdateOnLayer(this, index);
        }

        /// <summary>
        /// Sets the location of the char pin.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="lat"></param>
        /// <param name="lng"></param>
        public void SetLocation(int index, double lat, double lng)
        {
            Layer.Source.EnsureInitialized();

            CharPinExtensions.SetPosition(this, index, lat, lng);
        }

        /// <summary>
        /// Removes the char pin from the map.
        /// </summary>
        /// <param name="index"></param>
        public void Remove(int index)
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.RemoveOnLayer(this, index);
        }

        /// <summary>
        /// Removes all char pins from the layer.
        /// </summary>
        public void RemoveAll()
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.RemoveAllOnLayer(this);
        }

        /// <summary>
        /// Sets the pin inspectable or not in mouse over.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="inspectable"></param>
        public void SetInspectable(int index, bool inspectable)
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.SetInspectableOnLayer(this, index, inspectable);
        }

        /// <summary>
        /// Makes the pin clickable or not.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="clickable"></param>
        public void SetClickable(int index, bool clickable)
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.SetClickable(this, index, clickable);
        }

        /// <summary>
        /// Sets the pin visible or not on the map.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="visible"></param>
        public void SetVisible(int index, bool visible)
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.SetVisibleOnLayer(this, index, visible);
        }

        /// <summary>
        /// Makes the pin draggable or not.
        /// </summary>
        /// <param name="index"></param>
        /// <param name="draggable"></param>
        public void SetDraggable(int index, bool draggable)
        {
            Layer.Source.EnsureInitialized();
            CharPinExtensions.SetDraggableOnLayer(this, index, draggable);
        }
        #endregion Public Methods
    }
}
