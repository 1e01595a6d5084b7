/*
 * Extension methods that send a pin change for a DotPinCollection to its layer's source as a
 * command keyed by a looked-up string, then copy the change into the local DotPin. Each command
 * carries the layer Id first and, except for clearing, the pin index, followed by the new values.
 * The source call comes before the local assignment, so an exception thrown synchronously by it
 * leaves the local pin unchanged.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

internal static class PinExtensions
{
    #region Internal (Sub)Routines

    internal static void RefreshPinDisplay(this DotPinCollection collection, int index)
    {
        // The index must be valid for DotPins; a bad index fails here, before any command is sent.
        DotPin pin = collection.DotPins[index];

        // Use the pin's own settings, or fall back to those of the layer
        DotPinDisplaySettings settings = pin.GetDisplaySettings(pin.DisplayMode);
        if (settings == null)
            settings = collection.Layer.GetDisplaySettings(pin.DisplayMode) as DotPinDisplaySettings;

        string url = PinUrlBuilder.BuildCharPinUrl(pin, settings);

        // The explicit cast throws InvalidCastException if the layer is not a FeatureLayer; every
        // method here uses the same cast to reach Source.
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        // The description goes out with the built URL, so both are refreshed in one command.
        source.ExecuteStringAsync(StringLookup.hyy("", 57994), new object[] { collection.Layer.Id, index, url, pin.Description });
    }

    internal static void SetPinClickable(this DotPinCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        // The same index addresses the pin in the command and in DotPins, so both must keep the
        // same pin order.
        source.ExecuteStringAsync(StringLookup.hyy("", 60173), new object[] { collection.Layer.Id, index, value });

        collection.DotPins[index].Clickable = value;
    }

    internal static void SetPinDoubleClickable(this DotPinCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 59765), new object[] { collection.Layer.Id, index, value });

        collection.DotPins[index].DoubleClickable = value;
    }

    internal static void SetPinVisible(this DotPinCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 58685), new object[] { collection.Layer.Id, index, value });

        collection.DotPins[index].Visible = value;
    }

    internal static void SetPinZIndex(this DotPinCollection collection, int index, int value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 59458), new object[] { collection.Layer.Id, index, value });

        collection.DotPins[index].ZIndex = value;
    }

    internal static void SetPinDraggable(this DotPinCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 62882), new object[] { collection.Layer.Id, index, value });

        collection.DotPins[index].Draggable = value;
    }

    internal static void SetPinPosition(this DotPinCollection collection, int index, double lat, double lng)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        // Latitude comes before longitude in the arguments, matching the parameter order.
        source.ExecuteStringAsync(StringLookup.hyy("", 63740), new object[] { collection.Layer.Id, index, lat, lng });

        collection.DotPins[index].Lat = lat;
        collection.DotPins[index].Lng = lng;
    }

    internal static void ClearPins(this DotPinCollection collection)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
        // Only the layer Id is sent because the whole collection is emptied, which also removes
        // every index that later calls could use.
        source.ExecuteStringAsync(StringLookup.hyy("", 57800), new object[] { collection.Layer.Id });

        collection.DotPins.Clear();
    }

    #endregion Internal (Sub)Routines
}
