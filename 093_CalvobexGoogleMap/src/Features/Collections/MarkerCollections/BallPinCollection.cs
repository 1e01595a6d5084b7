/*
 * Keeps a C# list of ball pins in step with a marker layer that the map draws through script
 * calls. Each public method first checks that the layer has not been removed, then calls an
 * internal method that runs a named script with the layer id and the pin's index. After that it
 * updates the stored pin. The same index addresses both Items and the script call, so the two
 * sides must stay in the same order. Flag and location setters await the script before changing
 * Items, so a script that throws leaves the stored pin unchanged. Display setters change the pin
 * first and then redraw it.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers.MarkerLayers;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvobex.GoogleMap.Features.Collections.MarkerCollections
{
    public sealed class BallPinCollection
    {
        /// <summary>
        /// Owning layer: supplies the id, the map that runs scripts, the script library, the
        /// default display settings and flags, and the removed check.
        /// </summary>
        internal BallPinLayer Layer { get; private set; }
        /// <summary>
        /// Pins in the order they were added; position i here is the index sent to every script
        /// call for that pin.
        /// </summary>
        internal List<BallPin> Items { get; private set; }

        /// <summary>
        /// Starts empty; pins only enter through InternalAdd, so every stored pin has been sent to
        /// the map.
        /// </summary>
        internal BallPinCollection(BallPinLayer layer)
        {
            Layer = layer;
            Items = new List<BallPin>();
        }

        /// <summary>
        /// An out-of-range index throws from List, as it does for every method below that indexes
        /// Items.
        /// </summary>
        public BallPin this[int i] => Items[i];
        public int Count => Items.Count;

        public async Task AddAsync(BallPin pin)
        {
            Layer.ThrowIfRemoved();
            await InternalAdd(pin);
        }

        /// <summary>
        /// All three settings are applied before InternalAdd so the icon is built from the settings
        /// of the chosen mode; for example, displayMode Highlight draws the pin with
        /// highlightDisplaySettings.
        /// </summary>
        public async Task AddAsync(BallPin pin, EFeatureDisplayMode displayMode, 
            BallPinDisplaySettings displaySettings, BallPinDisplaySettings highlightDisplaySettings)
        {
            Layer.ThrowIfRemoved();
            pin.SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);
            pin.DisplayMode = displayMode;
            pin.SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            await InternalAdd(pin);
        }

        public async Task SetDisplaySettingsAsync(int index, EFeatureDisplayMode displayMode, 
            BallPinDisplaySettings displaySettings)
        {
            Layer.ThrowIfRemoved();
            await InternalSetDisplaySettings(index, displayMode, displaySettings);
        }

        public async Task SetDisplayModeAsync(int index, EFeatureDisplayMode displayMode)
        {
            Layer.ThrowIfRemoved();
            // The mode is stored first because InternalUpdateDisplay reads it to pick which
            // settings to draw with.
            Items[index].DisplayMode = displayMode;

            await InternalUpdateDisplay(index);
        }

        public async Task SetDescriptionAsync(int index, string description)
        {
            Layer.ThrowIfRemoved();
            // Null or empty input is stored as ScriptLibrary.EmptyString rather than as given.
            Items[index].Description = string.IsNullOrEmpty(description) ? ScriptLibrary.EmptyString : description;

            await InternalUpdateDisplay(index);
        }

        public async Task SetTextAsync(int index, string text)
        {
            Layer.ThrowIfRemoved();
            Items[index].Text = string.IsNullOrEmpty(text) ? ScriptLibrary.EmptyString : text;

            await InternalUpdateDisplay(index);
        }

        /// <summary>
        /// Updates text, description and both settings locally, then redraws once instead of once
        /// per value.
        /// </summary>
        public async Task SetOptionsAsync(int index, string description, string text, 
            BallPinDisplaySettings displaySettings, BallPinDisplaySettings highlightDisplaySettings)
        {
            Layer.ThrowIfRemoved();
            Items[index].Description = string.IsNullOrEmpty(description) ? ScriptLibrary.EmptyString : description;
            Items[index].Text = string.IsNullOrEmpty(text) ? ScriptLibrary.EmptyString : text;
            Items[index].SetDisplaySettings(EFeatureDisplayMode.Highlight, highlightDisplaySettings);
            Items[index].SetDisplaySettings(EFeatureDisplayMode.Normal, displaySettings);

            await InternalUpdateDisplay(index);
        }

        public async Task SetLocationAsync(int index, double lat, double lng)
        {
            Layer.ThrowIfRemoved();
            await InternalSetLocation(index, lat, lng);
        }

        public async Task RemoveAsync(int index)
        {
            Layer.ThrowIfRemoved();
            await InternalRemove(index);
        }

        public async Task RemoveAllAsync()
        {
            Layer.ThrowIfRemoved();
            await InternalRemoveAll();
        }

        public async Task SetInspectableAsync(int index, bool inspectable)
        {
            Layer.ThrowIfRemoved();
            await InternalSetInspectable(index, inspectable);
        }

        public async Task SetClickableAsync(int index, bool clickable)
        {
            Layer.ThrowIfRemoved();
            await InternalSetClickable(index, clickable);
        }

        public async Task SetDoubleClickableAsync(int index, bool doubleClickable)
        {
            Layer.ThrowIfRemoved();
            await InternalSetDoubleClickable(index, doubleClickable);
        }

        public async Task SetVisibleAsync(int index, bool visible)
        {
            Layer.ThrowIfRemoved();
            await InternalSetVisible(index, visible);
        }

        public async Task SetZIndexAsync(int index, int zIndex)
        {
            Layer.ThrowIfRemoved();

            // A negative z-index is ignored without a script call or an error, so the stored
            // ZIndex stays as it was.
            if (zIndex < 0)
            {
                return;
            }

            await InternalSetZIndex(index, zIndex);
        }

        public async Task SetDraggableAsync(int index, bool draggable)
        {
            Layer.ThrowIfRemoved();
            await InternalSetDraggable(index, draggable);
        }

        public async Task SetShowDescriptionAsync(int index, bool showDescription)
        {
            Layer.ThrowIfRemoved();
            await InternalSetShowDescription(index, showDescription);
        }

        /// <summary>
        /// Builds the icon from the pin's settings for its current mode, or from the layer default
        /// when the pin has none. The icon also carries the pin's text. The pin is appended only
        /// after the add script returns, so it takes index Count.
        /// </summary>
        internal async Task InternalAdd(BallPin pin)
        {
            string iconPath = PointIcon.IconPaths["BallPinsDefault"];

            BallPinDisplaySettings displaySettings = (BallPinDisplaySettings)pin.GetDisplaySettings(pin.DisplayMode);

            if (displaySettings == null)
            {
                displaySettings = (BallPinDisplaySettings)Layer.GetDefaultDisplaySettings(pin.DisplayMode);
            }

            iconPath = PointIconDrawingUtility.GetIconPath(displaySettings, iconPath, pin.Text);
            iconPath = PointIcon.GetIconUrl(iconPath);

            // Layer-wide values overwrite any flags already set on the pin, so per-pin flags have
            // to be changed after adding, through the setters below.
            pin.ShowDescription = Layer.GetShowDescription();
            pin.Inspectable = Layer.GetInspectable();
            pin.Clickable = Layer.GetClickable();
            pin.DoubleClickable = Layer.GetDoubleClickable();
            pin.Visible = Layer.GetVisible();
            pin.ZIndex = Layer.GetZIndex();
            pin.Draggable = Layer.GetDraggable();

            // The description is encoded before it is passed into the script, while the stored pin
            // keeps the unencoded text.
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerLayerAddBallPin,
                Layer.Id, pin.Lat, pin.Lng, iconPath, ScriptLibrary.EncodeUserInput(pin.Description),pin.ShowDescription,
                pin.Inspectable, pin.Clickable, pin.DoubleClickable, pin.Visible, pin.ZIndex, pin.Draggable);

            Items.Add(pin);
        }

        /// <summary>
        /// Repeats the removed check, so callers inside the assembly are guarded as well as the
        /// public wrapper.
        /// </summary>
        internal async Task InternalSetDisplaySettings(int index, EFeatureDisplayMode displayMode, 
            BallPinDisplaySettings displaySettings)
        {
            Layer.ThrowIfRemoved();
            Items[index].SetDisplaySettings(displayMode, displaySettings);

            await InternalUpdateDisplay(index);
        }

        /// <summary>
        /// Derives the icon in the same way as InternalAdd, but sends only the icon and the
        /// description. Location and flags on the map are left as they are.
        /// </summary>
        internal async Task InternalUpdateDisplay(int index)
        {
            BallPin pin = Items[index];

            string iconPath = PointIcon.IconPaths["BallPinsDefault"];

            BallPinDisplaySettings displaySettings = pin.GetDisplaySettings(pin.DisplayMode);

            if (displaySettings == null)
            {
                displaySettings = (BallPinDisplaySettings)Layer.GetDefaultDisplaySettings(pin.DisplayMode);
            }

            iconPath = PointIconDrawingUtility.GetIconPath(displaySettings, iconPath, pin.Text);
            iconPath = PointIcon.GetIconUrl(iconPath);

            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerLayerBallPinSetDisplaySettings,
                Layer.Id, index, iconPath, ScriptLibrary.EncodeUserInput(pin.Description));
        }

        /// <summary>
        /// The script runs first; Lat and Lng are stored only once it completes.
        /// </summary>
        internal async Task InternalSetLocation(int index, double lat, double lng)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerLayerSetLocation,
                Layer.Id, index, lat, lng);

            Items[index].Lat = lat;
            Items[index].Lng = lng;
        }

        /// <summary>
        /// Once removed from Items, later pins shift down one. For example, removing index 1 of
        /// three pins makes the former index 2 become index 1 for all later calls.
        /// </summary>
        internal async Task InternalRemove(int index)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerLayerRemoveAt, 
                Layer.Id, index);

            Items.RemoveAt(index);
        }

        /// <summary>
        /// Clears Items only after the script completes, so a failed script keeps the local list
        /// intact.
        /// </summary>
        internal async Task InternalRemoveAll()
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerRemoveAll, 
                Layer.Id);

            Items.Clear();
        }

        internal async Task InternalSetInspectable(int index, bool inspectable)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetInspectable,
                Layer.Id, index, inspectable);

            Items[index].Inspectable = inspectable;
        }

        internal async Task InternalSetClickable(int index, bool clickable)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetClickable,
                Layer.Id, index, clickable);

            Items[index].Clickable = clickable;
        }

        internal async Task InternalSetDoubleClickable(int index, bool doubleClickable)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetDoubleClickable,
                Layer.Id, index, doubleClickable);

            Items[index].DoubleClickable = doubleClickable;
        }

        internal async Task InternalSetVisible(int index, bool visible)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetVisible,
                Layer.Id, index, visible);

            Items[index].Visible = visible;
        }

        /// <summary>
        /// Reached only with zIndex of zero or more when called through SetZIndexAsync; internal
        /// callers skip that check.
        /// </summary>
        internal async Task InternalSetZIndex(int index, int zIndex)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetZIndex,
                Layer.Id, index, zIndex);

            Items[index].ZIndex = zIndex;
        }

        internal async Task InternalSetDraggable(int index, bool draggable)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.MarkerSetDraggable,
                Layer.Id, index, draggable);

            Items[index].Draggable = draggable;
        }

        /// <summary>
        /// Uses a script specific to ball pins, while the other flags use the shared marker
        /// scripts.
        /// </summary>
        internal async Task InternalSetShowDescription(int index, bool showDescription)
        {
            await Layer.Map.ExecuteScriptAsync(Layer.ApiScriptLibrary.BallPinsSetShowDescription,
                Layer.Id, index, showDescription);

            Items[index].ShowDescription = showDescription;
        }
    }
}
