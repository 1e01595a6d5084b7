/*
 * Extension methods that change a single pin, or all pins, of a bubble pin collection. Each one
 * sends a named command through the owning feature layer's source, passing the layer id and, where
 * relevant, the pin's position in the collection. It then updates or removes the local pin so the
 * collection matches what was sent. The commands are issued without awaiting their result.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

/// <summary>
/// Every method here reaches the source by casting the collection's layer to FeatureLayer.
/// </summary>
internal static class PinCollectionExtensions
{
    /// <summary>
    /// Resends a pin with a freshly built marker path, after its text or display settings have
    /// changed.
    /// </summary>
    internal static void NotifyPinDisplayChanged(this BubblePinCollection collection, int index)
    {
        BubblePin bubblePin = collection.Pins[index];
        // Settings are chosen for the pin's current display mode, and the pin's own settings take
        // precedence over the layer's.
        var ds = bubblePin.GetDisplaySettings(bubblePin.DisplayMode) as BubblePinDisplaySettings;
        if (ds == null)
        {
            // The pin has no bubble settings of its own for this mode, so the layer's settings for
            // the same mode are used.
            ds = collection.Layer.GetDisplaySettings(bubblePin.DisplayMode) as BubblePinDisplaySettings;
        }
        // The path is built from the chosen settings and the pin text, then sent to the map
        // together with the layer id, index and description.
        var text = MarkerImageCache.GetDrawableMarkerPath((DrawableMarkerDisplaySettings)ds, bubblePin.Text);
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            "addBubblePinV2",
            new object[] { collection.Layer.Id, index, text, bubblePin.Description });
    }

    /// <summary>
    /// The command name comes from the string lookup by its numeric key, and the same pattern is
    /// used by each setter below.
    /// </summary>
    internal static void SetInspectable(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 57884),
            new object[] { collection.Layer.Id, index, value });
        // The local flag is set only after the command has been issued.
        collection.Pins[index].Inspectable = value;
    }

    internal static void SetClickable(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 62326),
            new object[] { collection.Layer.Id, index, value });
        collection.Pins[index].Clickable = value;
    }

    internal static void SetDoubleClickable(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 60745),
            new object[] { collection.Layer.Id, index, value });
        collection.Pins[index].DoubleClickable = value;
    }

    internal static void SetVisible(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 63348),
            new object[] { collection.Layer.Id, index, value });
        collection.Pins[index].Visible = value;
    }

    internal static void SetZIndex(this BubblePinCollection collection, int index, int zIndex)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 59715),
            new object[] { collection.Layer.Id, index, zIndex });
        collection.Pins[index].ZIndex = zIndex;
    }

    internal static void SetDraggable(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 61255),
            new object[] { collection.Layer.Id, index, value });
        collection.Pins[index].Draggable = value;
    }

    internal static void SetShowDescription(this BubblePinCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 63172),
            new object[] { collection.Layer.Id, index, value });
        collection.Pins[index].ShowDescription = value;
    }

    internal static void SetPosition(this BubblePinCollection collection, int index, double lat, double lng)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 57713),
            new object[] { collection.Layer.Id, index, lat, lng });
        // Latitude and longitude are stored separately on the pin, in the same order they were
        // sent.
        collection.Pins[index].Lat = lat;
        collection.Pins[index].Lng = lng;
    }

    internal static void RemovePin(this BubblePinCollection collection, int index)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 63111),
            new object[] { collection.Layer.Id, index });
        // The remote and local removals use the same positional index.
        collection.Pins.RemoveAt(index);
    }

    internal static void ClearPins(this BubblePinCollection collection)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            StringLookup.hyy("", 59558),
            new object[] { collection.Layer.Id });
        // The local list is emptied only after the clear command for the whole layer has been
        // issued.
        collection.Pins.Clear();
    }
}
