/*
 * Extension methods that keep a map layer's text pins in step on two sides: each method first
 * sends a named "Collection.*" command with the layer id through the layer's Source, then applies
 * the same change to the local Pins list. The setters and removal address pins by position, so
 * they rely on the index in Pins matching the position the command uses. Adding a pin also works
 * out its display settings and builds its image URL before the command is sent.
 */
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

internal static class TextPinCollectionExtensions
{
    internal static void AddTextPin(this TextPinCollection instance, TextPin item)
    {
        // The pin's own settings for its current display mode come first; the layer's settings for
        // that mode are only used when the pin has none.
        var settings = item.GetDisplaySettings(item.DisplayMode);
        if (settings == null)
        {
            // The "as" cast gives null when the layer's settings are not TextPinDisplaySettings,
            // so settings can still be null when it is passed to the URL builder.
            settings = instance.Layer.GetDisplaySettings(item.DisplayMode) as Calvobex.GoogleMap.DisplaySettings.Markers.TextPinDisplaySettings;
        }
        // The built URL goes into the command as the pin's image. The flags after the description
        // are taken from the layer, not from the pin.
        var aa = PinUrlBuilder.BuildCharPinUrl(item, settings);

        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Add",
            new object[]
            {
                instance.Layer.Id,
                item.Lat,
                item.Lng,
                aa,
                item.Description,
                instance.Layer.ShowDescription,
                instance.Layer.Inspectable,
                instance.Layer.Clickable,
                instance.Layer.DoubleClickable,
                instance.Layer.Visible,
                instance.Layer.ZIndex,
                instance.Layer.Draggable
            });

        // The pin goes on the end of Pins, so its index for the setters below is Count - 1 once it
        // has been added.
        instance.Pins.Add(item);
    }

    internal static void SetPinInspectable(this TextPinCollection instance, int index, bool value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.Inspectable", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].Inspectable = value;
    }

    internal static void SetPinClickable(this TextPinCollection instance, int index, bool value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.Clickable", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].Clickable = value;
    }

    internal static void SetPinDoubleClickable(this TextPinCollection instance, int index, bool value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.DoubleClickable", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].DoubleClickable = value;
    }

    internal static void SetPinVisible(this TextPinCollection instance, int index, bool value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.Visible", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].Visible = value;
    }

    internal static void SetPinZIndex(this TextPinCollection instance, int index, int value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.ZIndex", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].ZIndex = value;
    }

    internal static void SetPinDraggable(this TextPinCollection instance, int index, bool value)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.Draggable", new object[] { instance.Layer.Id, index, value });
        instance.Pins[index].Draggable = value;
    }

    internal static void SetPinPosition(this TextPinCollection instance, int index, double lat, double lng)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Set.Geolocation", new object[] { instance.Layer.Id, index, lat, lng });

        // Latitude and longitude are set one after the other, so the pin holds the new position
        // only after both lines have run.
        instance.Pins[index].Lat = lat;
        instance.Pins[index].Lng = lng;
    }

    internal static void RemovePin(this TextPinCollection instance, int index)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Remove", new object[] { instance.Layer.Id, index });
        // RemoveAt moves every later pin down by one. For example, removing index 1 from [A, B, C]
        // leaves C at index 1.
        instance.Pins.RemoveAt(index);
    }

    internal static void ClearPins(this TextPinCollection instance)
    {
        ((FeatureLayer)instance.Layer).Source.ExecuteStringAsync("Collection.Clear", new object[] { instance.Layer.Id });
        // Clearing empties Pins, so any index held from before will be out of range afterwards.
        instance.Pins.Clear();
    }
}
