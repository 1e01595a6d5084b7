namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    using FeatureLayers.MarkerLayers;
    using Calvobex.GoogleMap.DisplaySettings;
    using Calvobex.GoogleMap.DisplaySettings.Markers;
    using Markers;
    using System;
    using System.Collections.Generic;
    using System.Runtime.CompilerServices;
    using System.Threading.Tasks;

    /// <summary>
    /// Holds the <see cref="FoamPin"/> objects of a <see cref="FoamPinLayer"/> and keeps them in sync with the map.
    /// </summary>
    public sealed class FoamPinCollection
    {
        #region Members

        // The implementing MarkerLayer of the FoamPinCollection.
        private FoamPinLayer _parentLayer;

        // The list holder object, that represents the clientside implementation.
        private List<FoamPin> _collection;

        #endregion

        #region Properties

        /// <summary>
        /// The layer which holds this collection.
        /// </summary>
        internal FoamPinLayer ParentLayer { get; private set; }

        /// <summary>
        /// The FoamPin objects of the collection.
        /// </summary>
        internal List<FoamPin> Collection { get; private set; }

        #endregion
        #region Constructor

        /// <summary>
        /// Create a FoamPinCollection with the specifed base FoamPinLayer.
        /// </summary>
        /// <param name="parentLayer">The layer which holds this collection.</param>
        internal FoamPinCollection(FoamPinLayer parentLayer)
        {
            // The layer supplies the script executor, its Id and the defaults for every pin in
            // this collection.
            ParentLayer = parentLayer;
            // The list starts empty. Its order is the index space shared with the map.
            Collection = new List<FoamPin>();
        }

        #endregion

        #region FoamPinCollection API

        /// <summary>
        /// Get the <see cref="FoamPin"/> from the specified index from the collection.
        /// </summary>
        /// <param name="i">The index of the object to be retrieved from the FoamPin list.</param>
        /// <returns>The object from the specified index from the collection.</returns>
        public FoamPin this[int i] => Collection[i];

        /// <summary>
        /// Gets the count of the <see cref="FoamPin"/> objects in the collection.
        /// </summary>
        public int Count => Collection.Count;
        
        /// <summary>
        /// Add a FoamPin to the existing collection.
        /// </summary>
        /// <param name="pin">The FoamPin to be added to the collection.</param>
        public async Task AddAsync(FoamPin pin)
        {
            // Every public method signals the layer that loading started before any map work.
            ParentLayer.LoadingStarted();

            await OnAddAsync(pin);
        }

        /// <summary>
        /// Add a FoamPin to the existing collection with the specified display mode and display settings.
        /// </summary>
        /// <param name="pin">The FoamPin to be added to the collection.</param>
        /// <param name="displayMode">The display mode of the FoamPin.</param>
        /// <param name="displaySettings">The display settings of the normal display mode.</param>
        /// <param name="highlightDisplaySettings">The display settings of the highlighted display mode.</param>
        public async Task AddAsync(FoamPin pin, EFeatureDisplayMode displayMode, FoamPinDisplaySettings displaySettings, FoamPinDisplaySettings highlightDisplaySettings)
        {
            ParentLayer.LoadingStarted();
            
            // Mode and settings are placed on the pin before adding, so the first icon drawn
            // already uses them. A null settings argument makes that mode fall back to the layer
            // default.
            pin.DisplayMode = displayMode;

            pin.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            pin.SetDisplaySettings(EFeatureDisplayMode.Highlighted, highlightDisplaySettings);

            await OnAddAsync(pin);
        }

        #region Listing

        #region Modification

        /// <summary>
        /// Set the display settings of the specified display mode of one FoamPin.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="displayMode">The display mode the settings belong to.</param>
        /// <param name="displaySettings">The new display settings.</param>
        public async Task SetDisplaySettingsAsync(int index, EFeatureDisplayMode displayMode, FoamPinDisplaySettings displaySettings)
        {
            ParentLayer.LoadingStarted();

            await OnSetDisplaySettingsAsync(index, displayMode, displaySettings);
        }

        // Internal member method for the SetDisplaySettingsAsync logic.
        internal async Task OnSetDisplaySettingsAsync(int index, EFeatureDisplayMode displayMode, FoamPinDisplaySettings displaySettings)
        {
            // The new settings are stored on the pin first, because the redraw below reads them
            // back from the pin.
            Collection[index].SetDisplaySettings(displayMode, displaySettings);
            await OnUpdateAppearanceAsync(index);
        }

        /// <summary>
        /// Set the display mode of one FoamPin.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="displayMode">The new display mode.</param>
        public async Task SetDisplayModeAsync(int index, EFeatureDisplayMode displayMode)
        {
            ParentLayer.LoadingStarted();

            // The mode is stored before the redraw, which picks the settings for this mode or the
            // layer default.
            Collection[index].DisplayMode = displayMode;
            await OnUpdateAppearanceAsync(index);
        }

        /// <summary>
        /// Set the description of one FoamPin.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="description">The new description.</param>
        public async Task SetDescriptionAsync(int index, string description)
        {
            ParentLayer.LoadingStarted();

            // A null or empty description is stored and sent as the literal four-letter string
            // "null", so the map always receives a non-empty value. Code reading Description back
            // sees "null", never null or "".
            Collection[index].Description = string.IsNullOrEmpty(description) ? "null" : description;

            await OnUpdateAppearanceAsync(index);
        }

        /// <summary>
        /// Set the text of one FoamPin.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="text">The new text.</param>
        public async Task SetTextAsync(int index, string text)
        {
            ParentLayer.LoadingStarted();

            // Same rule as the description: a null or empty text becomes the string "null". The
            // text is drawn into the icon image, so the pin shows those four letters.
            Collection[index].Text = string.IsNullOrEmpty(text) ? "null" : text;

            await OnUpdateAppearanceAsync(index);
        }

        /// <summary>
        /// Set the description, the text and the display settings of one FoamPin at once.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="description">The new description.</param>
        /// <param name="text">The new text.</param>
        /// <param name="displaySettings">The display settings of the normal display mode.</param>
        /// <param name="highlightDisplaySettings">The display settings of the highlighted display mode.</param>
        public async Task SetOptionsAsync(int index, string description, string text, FoamPinDisplaySettings displaySettings, FoamPinDisplaySettings highlightDisplaySettings)
        {
            ParentLayer.LoadingStarted();

            // Both strings follow the "null" substitution used by SetDescriptionAsync and
            // SetTextAsync.
            Collection[index].Description = string.IsNullOrEmpty(description) ? "null" : description;

            Collection[index].Text = string.IsNullOrEmpty(text) ? "null" : text;

            // Both modes' settings are stored before the single redraw below. Only the current
            // DisplayMode's settings affect the icon sent now. The other set takes effect when the
            // mode changes.
            Collection[index].SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            Collection[index].SetDisplaySettings(EFeatureDisplayMode.Highlighted, highlightDisplaySettings);

            await OnUpdateAppearanceAsync(index);
        }

        /// <summary>
        /// Move one FoamPin to the specified location.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="lat">The new latitude.</param>
        /// <param name="lng">The new longitude.</param>
        public async Task SetLocationAsync(int index, double lat, double lng)
        {
            ParentLayer.LoadingStarted();

            await OnSetLocationAsync(index, lat, lng);
        }
        #endregion
        #region Deletion

        /// <summary>
        /// Remove the FoamPin at the specified index from the collection and the map.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        public async Task RemoveAsync(int index)
        {
            ParentLayer.LoadingStarted();

            await OnRemoveAtAsync(index);
        }
        
        /// <summary>
        /// Clear all objects from the ParentLayer
        /// </summary>
        public async Task RemoveAllAsync()
        {
            ParentLayer.LoadingStarted();

            await OnClearAsync();
        }

        #endregion

        #region Attribute customization

        /// <summary>
        /// Set the SetInspectable attribute of one specified point at a time.
        /// - Enable user input on single click event.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="inspectable">True to make the FoamPin inspectable.</param>
        public async Task SetInspectableAsync(int index, bool inspectable)
        {
            ParentLayer.LoadingStarted();

            await OnSetInspectableAsync(index, inspectable);
        }

        /// <summary>
        /// Set the SetClickable attribute of one specified point at a time.
        /// </summary>
        /// <param name="index">The index of the marker.</param>
        /// <param name="clickable">True to make the FoamPin clickable.</param>
        public async Task SetClickableAsync(int index, bool clickable)
        {
            ParentLayer.LoadingStarted();

            await OnSetClickableAsync(index, clickable);
        }
        
        /// <summary>
        /// If set to true, MouseDoubleClick event will be registered and handled.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="doubleClickable">True to make the FoamPin double clickable.</param>
        public async Task SetDoubleClickableAsync(int index, bool doubleClickable)
        {
            ParentLayer.LoadingStarted();

            await OnSetDoubleClickableAsync(index, doubleClickable);
        }

        /// <summary>
        /// Visibility or Hidden attribute of one speciefed FoamPin feature from the collection.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="visible">True to show the FoamPin, False to hide it from the user.</param>
        public async Task SetVisibleAsync(int index, bool visible)
        {
            ParentLayer.LoadingStarted();

            await OnSetVisibility(index, visible);
        }

        /// <summary>
        /// <para>This method lets you alter the ZIndex of the specified object which is located in the collection.</para>
        /// This property value can be interpreted as the direction of the Z-axis
        /// pointing toward the user on the map.
        /// Setting the ZIndex of a FoamPin , means that it will appear over or
        /// under other objects on the map.
        /// Negative values are ignored.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="zIndex">ZIndex value,
        /// which determines the stacking order of overlapping FoamPins.</param>
        public async Task SetZIndexAsync(int index, int zIndex)
        {
            ParentLayer.LoadingStarted();

            // A negative zIndex returns here without touching the map or the stored pin, so the
            // call leaves everything as it was.
            if (zIndex < 0)
                return;

            await OnSetZIndexAsync(index, zIndex);
        }

        /// <summary>
        /// This attribute determine whether you want the FoamPin to be draggable
        /// on the map or not.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="draggable">True to allow dragging on the marker on the map.</param>
        public async Task SetDraggableAsync(int index, bool draggable)
        {
            ParentLayer.LoadingStarted();

            await OnSetDraggableAsync(index, draggable);
        }

        /// <summary>
        /// Show the description of the FoamPin on the infowindow.
        /// </summary>
        /// <param name="index">The index of the FoamPin.</param>
        /// <param name="showDescription">True to show the description, false to hide it.</param>
        public async Task SetShowDescriptionAsync(int index, bool showDescription)
        {
            ParentLayer.LoadingStarted();

            await OnSetShowDescriptionAsync(index, showDescription);
        }
        #endregion


        #endregion

        #endregion

        #region Internal members

        //! Internal member method for the AddAsync logic.
        internal async Task OnAddAsync(FoamPin pin)
        {
            // A pin without settings for its current mode falls back to the layer default for that
            // mode. The cast assumes the layer returns FoamPinDisplaySettings.
            var displaySettings = pin.GetDisplaySettings(pin.DisplayMode);
            if (displaySettings == null)
                displaySettings = (FoamPinDisplaySettings) ParentLayer.GetDefaultDisplaySettings(pin.DisplayMode);
            // The pin's text is passed into the icon drawing, so text changes must go through a
            // new icon path rather than a separate script.
            var iconPath = PointIconDrawingUtility.GetIconPath(displaySettings, BaseUrls.ExecutionAssemblyFolder, pin.Text);

            // Converts the file path into a URL form the embedded browser can load.
            iconPath = BaseUrls.ToLocalUrl(iconPath);

            // The attributes of a new FoamPin are taken from its layer.
            pin.ShowDescription = ParentLayer.GetShowDescription();

            pin.Inspectable = ParentLayer.GetInspectable();

            pin.Clickable = ParentLayer.GetClickable();

            pin.DoubleClickable = ParentLayer.GetDoubleClickable();

            pin.Visible = ParentLayer.GetVisible();

            pin.ZIndex = ParentLayer.GetZIndex();

            pin.Draggable = ParentLayer.GetDraggable();

            // The script runs before the pin enters the list. The map addresses pins by their
            // position, and the pin is appended after the script, so both sides get the same index
            // (for example, the fourth pin added is index 3 on both sides). If the script throws,
            // the pin is never added to the list.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.AddFoamPin, new object[]
            {
                ParentLayer.Id,
                pin.Lat,
                pin.Lng,
                iconPath,
                ScriptStringEncoder.Encode(pin.Description),
                pin.ShowDescription,
                pin.Inspectable,
                pin.Clickable,
                pin.DoubleClickable,
                pin.Visible,
                pin.ZIndex,
                pin.Draggable
            });

            // Appending, never inserting, keeps list positions equal to the map-side indices that
            // every other script call uses.
            Collection.Add(pin);
        }

        //! Internal member method that redraws the icon and the description of a FoamPin.
        internal async Task OnUpdateAppearanceAsync(int index)
        {
            // An index outside 0..Count-1 throws ArgumentOutOfRangeException here, before any
            // script runs.
            var pin = Collection[index];

            var displaySettings = pin.GetDisplaySettings(pin.DisplayMode);
            if (displaySettings == null)
                displaySettings = (FoamPinDisplaySettings) ParentLayer.GetDefaultDisplaySettings(pin.DisplayMode);
            var iconPath = PointIconDrawingUtility.GetIconPath(displaySettings, BaseUrls.ExecutionAssemblyFolder, pin.Text);

            iconPath = BaseUrls.ToLocalUrl(iconPath);

            // Only the icon and the description are sent. Text, display mode and display settings
            // all reach the map through the regenerated icon.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinIcon, new object[] { ParentLayer.Id, index, iconPath, ScriptStringEncoder.Encode(pin.Description) });
        }

        // Internal member method to the RemoveAsync logic.
        internal async Task OnRemoveAtAsync(int index)
        {
            // The map entry is removed first, then the list entry. After both, every later pin
            // shifts down by one on both sides. For example, removing index 1 of 4 makes the old
            // index 3 into index 2.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.ClearRecordFromFoamPinCollection, new object[] { ParentLayer.Id, index });

            Collection.RemoveAt(index);
        }

        // Internal member method to the RemoveAllAsync logic.
        internal async Task OnClearAsync()
        {
            // Execute the javascript code in parent's session.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.ClearFoamPinCollection, new object[] { ParentLayer.Id });

            // Clear list from FoamPinCollection.
            Collection.Clear();
        }

        // Internal member method to the SetInspectableAsync logic.
        internal async Task OnSetInspectableAsync(int index, bool inspectable)
        {
            // Each setter below updates the map first and then the stored pin. If the script
            // throws, the local value keeps its old state. An invalid index is only detected after
            // the script has already run with it.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinInspectable, new object[] { ParentLayer.Id, index, inspectable });
            Collection[index].Inspectable = inspectable;
        }

        // Internal member method to the SetClickableAsync logic.
        internal async Task OnSetClickableAsync(int index, bool clickable)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinClickable, new object[] { ParentLayer.Id, index, clickable });
            Collection[index].Clickable = clickable;
        }

        // Internal member method to the SetDoubleClickableAsync logic.
        internal async Task OnSetDoubleClickableAsync(int index, bool doubleClickable)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinDoubleClickable, new object[] { ParentLayer.Id, index, doubleClickable });
            Collection[index].DoubleClickable = doubleClickable;
        }

        // Internal member method to the SetVisibleAsync logic.
        internal async Task OnSetVisibility(int index, bool visible)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinVisible, new object[] { ParentLayer.Id, index, visible });
            Collection[index].Visible = visible;
        }

        // Internal member method to the SetZIndexAsync logic.
        internal async Task OnSetZIndexAsync(int index, int zIndex)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinZIndex, new object[] { ParentLayer.Id, index, zIndex });
            Collection[index].ZIndex = zIndex;
        }

        // Internal member method to the SetDraggableAsync logic.
        internal async Task OnSetDraggableAsync(int index, bool draggable)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinDraggable, new object[] { ParentLayer.Id, index, draggable });
            Collection[index].Draggable = draggable;
        }

        // Internal method to the SetShowDescriptionAsync logic.
        internal async Task OnSetShowDescriptionAsync(int index, bool showDescription)
        {
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinShowDescription, new object[] { ParentLayer.Id, index, showDescription });
            Collection[index].ShowDescription = showDescription;
        }

        // Internal member method to the SetLocationAsync logic.
        internal async Task OnSetLocationAsync(int index, double lat, double lng)
        {
            // Latitude and longitude are stored only after the map accepted the move, so Lat and
            // Lng reflect the last location sent without error.
            await ParentLayer.ScriptExecutor.ExecuteScriptAsync(ScriptProvider.SetFoamPinLocation, new object[] { ParentLayer.Id, index, lat, lng });
            Collection[index].Lat = lat;
            Collection[index].Lng = lng;
        }

        #endregion
    }
}
