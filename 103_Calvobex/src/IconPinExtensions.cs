/*
 * Extension methods that keep an icon pin collection and the map display in step. Each method
 * first changes the pin at the given index, or the whole pin list, and then sends one formatted
 * command string through the owning layer's Source. The layer id, the index and the new values go
 * with that command as format arguments. Every method casts Layer to FeatureLayer, so a layer of
 * any other type throws an InvalidCastException.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;

internal static class IconPinExtensions
{
    /// <summary>
    /// Builds the pin's icon URL from its display settings and sends it along with the pin's
    /// description; index must be a valid position in Pins.
    /// </summary>
    internal static void RefreshPinDisplay(this IconPinCollection collection, int index)
    {
        var pin = collection.Pins[index];
        var settings = pin.GetDisplaySettings(pin.DisplayMode);
        // Pin-level settings for the current display mode take priority, and the layer's settings
        // for that mode are used only when the pin has none.
        var noSettings = settings == null;
        if (noSettings)
        {
            // The as cast yields null when the layer's settings are not IconPinDisplaySettings, so
            // settings can still reach the URL builder as null.
            settings = collection.Layer.GetDisplaySettings(pin.DisplayMode) as IconPinDisplaySettings;
        }

        var url = PinUrlBuilder.BuildIconPinUrl(pin, settings);
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("AddRemovePin - Index:{0} - Layer:{1} - {2} - {3}", new object[] { collection.Layer.Id, index, url, pin.Description });
    }

    /// <summary>
    /// Each setter below follows one pattern: assign the property on the local pin, then send an
    /// event named after that property that carries the new value.
    /// </summary>
    internal static void SetPinInspectable(this IconPinCollection collection, int index, bool value)
    {
        var pin = collection.Pins[index];
        pin.Inspectable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Inspectable - Index:{0} - Layer:{1} - e:{2}", new object[] { collection.Layer.Id, index, value });
    }

    internal static void SetPinClickable(this IconPinCollection collection, int index, bool value)
    {
        var pin = collection.Pins[index];
        pin.Clickable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Clickable - Index:{0} - Layer:{1} - e:{2}", new object[] { collection.Layer.Id, index, value });
    }

    internal static void SetPinVisible(this IconPinCollection collection, int index, bool value)
    {
        var pin = collection.Pins[index];
        pin.Visible = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Visible - Index:{0} - Layer:{1} - e:{2}", new object[] { collection.Layer.Id, index, value });
    }

    internal static void SetPinZIndex(this IconPinCollection collection, int index, int value)
    {
        var pin = collection.Pins[index];
        pin.ZIndex = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_ZIndex - Index:{0} - Layer:{1} - e:{2}", new object[] { collection.Layer.Id, index, value });
    }

    internal static void SetPinDraggable(this IconPinCollection collection, int index, bool value)
    {
        var pin = collection.Pins[index];
        pin.Draggable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Draggable - Index:{0} - Layer:{1} - e:{2}", new object[] { collection.Layer.Id, index, value });
    }

    internal static void SetPinPosition(this IconPinCollection collection, int index, double lat, double lng)
    {
        var pin = collection.Pins[index];
        // Both coordinates are stored before the move event is sent, so the event and the local
        // pin carry the same values.
        pin.Lat = lat;
        pin.Lng = lng;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Move - Index:{0} - Layer:{1} - lat:{2} - lng:{3}", new object[] { collection.Layer.Id, index, lat, lng });
    }

    internal static void ClearPins(this IconPinCollection collection)
    {
        // The local list is emptied before the cleared event is sent, and only the layer id goes
        // with it because no index applies.
        collection.Pins.Clear();
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Event_Pins_Cleared - Layer:{0}", new object[] { collection.Layer.Id });
    }
}
