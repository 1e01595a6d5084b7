/*
 * Extension methods that keep a clusterable char-pin collection and its map layer in step. Each
 * method gets the layer's Source by casting PinLayer to FeatureLayer, calls ExecuteStringAsync
 * with a command string from StringLookup.hyy and arguments headed by the layer Id, and then
 * mirrors the change in the local Pins list. Pins are addressed by position, so the local order
 * must match the map side. The result of ExecuteStringAsync is not read, so the local change
 * follows at once.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

internal static class ClusterablePinCollectionExtensions
{
    internal static void ClearPins(this ClusterableCharPinCollection collection)
    {
        // The whole layer is cleared with one command, then the local list is emptied so that
        // later indices restart at zero.
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 58880), new object[]
        {
            collection.PinLayer.Id
        });
        collection.Pins.Clear();
    }

    internal static void AddPin(this ClusterableCharPinCollection collection, CharPin pin)
    {
        // The pin's own settings for its display mode take precedence. When it has none, the
        // layer's settings are used, and the as-cast gives null if those are not
        // CharPinDisplaySettings.
        CharPinDisplaySettings settings = pin.GetDisplaySettings(pin.DisplayMode);
        if (settings == null)
        {
            settings = collection.PinLayer.GetDisplaySettings(pin.DisplayMode) as CharPinDisplaySettings;
        }
        string pinUrl = PinUrlBuilder.BuildCharPinUrl(pin, settings);

        // One cluster image path is built per ClusterSizeOption, each from the layer's cluster
        // colour for that size. Each enum value is used as an array index, so the values must run
        // from 0 to n-1 without gaps; with three options 0, 1 and 2, each fills one slot of a
        // three-slot array.
        Array sizes = Enum.GetValues(typeof(ClusterSizeOption));
        string[] clusterImages = new string[sizes.Length];
        foreach (ClusterSizeOption size in sizes)
        {
            ClusterColorEntry entry = new ClusterColorEntry();
            entry.Color = collection.PinLayer.ClusterDisplaySettings.GetClusterColor(size);
            entry.SizeOption = size;
            clusterImages[(int)size] = MarkerImageCache.GetSymbolImagePath(entry);
        }

        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        // Arguments are positional. The cluster-image JSON has one looked-up substring replaced by
        // another before sending, and the flags, z-index and clustering zoom come from the layer,
        // not the pin.
        source.ExecuteStringAsync(StringLookup.hyy("", 63545), new object[]
        {
            collection.PinLayer.Id,
            pin.Lat,
            pin.Lng,
            pinUrl,
            pin.Description,
            JsonHelper.cfn<string[]>(clusterImages).Replace(StringLookup.hyy("", 61191), StringLookup.hyy("", 57787)),
            JsonHelper.cfn<int[]>(ClusterSizeLookup.SizeIndices),
            true,
            collection.PinLayer.ClusterInspectable,
            collection.PinLayer.ClusterClickable,
            collection.PinLayer.ShowDescription,
            collection.PinLayer.Inspectable,
            collection.PinLayer.Clickable,
            collection.PinLayer.DoubleClickable,
            collection.PinLayer.Visible,
            collection.PinLayer.ZIndex,
            collection.PinLayer.Draggable,
            collection.PinLayer.MaxClusteringZoom
        });
        // Appending only after the command keeps the new pin's local index equal to its position
        // on the map side.
        collection.Pins.Add(pin);
    }

    internal static void SetPinInspectable(this ClusterableCharPinCollection collection, int index, bool inspectable)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 61017), new object[]
        {
            collection.PinLayer.Id,
            index,
            inspectable
        });
        // The command is sent before the local pin is indexed, so an index the local list rejects
        // still reaches the map side first.
        collection.Pins[index].Inspectable = inspectable;
    }

    internal static void UpdatePinDescription(this ClusterableCharPinCollection collection, int index)
    {
        // Nothing changes locally here. The URL and description are recomputed from the pin as it
        // stands, so callers update the pin first and call this afterwards.
        CharPin pin = collection.Pins[index];
        CharPinDisplaySettings settings = pin.GetDisplaySettings(pin.DisplayMode);
        if (settings == null)
        {
            settings = collection.PinLayer.GetDisplaySettings(pin.DisplayMode) as CharPinDisplaySettings;
        }
        string pinUrl = PinUrlBuilder.BuildCharPinUrl(pin, settings);

        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 62484), new object[]
        {
            collection.PinLayer.Id,
            index,
            pinUrl,
            pin.Description
        });
    }

    internal static void SetPinZIndex(this ClusterableCharPinCollection collection, int index, int zIndex)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 58764), new object[]
        {
            collection.PinLayer.Id,
            index,
            zIndex
        });
        collection.Pins[index].ZIndex = zIndex;
    }

    internal static void SetAllPinsVisible(this ClusterableCharPinCollection collection, bool visible)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 62154), new object[]
        {
            collection.PinLayer.Id,
            visible
        });
        // The loop copies the single layer-wide command onto every local pin.
        for (int i = 0; i < collection.Pins.Count; i++)
        {
            collection.Pins[i].Visible = visible;
        }
    }

    internal static void RemovePin(this ClusterableCharPinCollection collection, int index)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 57431), new object[]
        {
            collection.PinLayer.Id,
            index
        });
        // Every later pin shifts down by one locally. With five pins, removing index 2 turns old
        // index 4 into 3, and later index-based calls depend on the map side shifting the same
        // way.
        collection.Pins.RemoveAt(index);
    }

    internal static void SetPinVisible(this ClusterableCharPinCollection collection, int index, bool visible)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 61150), new object[]
        {
            collection.PinLayer.Id,
            index,
            visible
        });
        collection.Pins[index].Visible = visible;
    }

    internal static void SetPinShowDescription(this ClusterableCharPinCollection collection, int index, bool showDescription)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.PinLayer).Source;
        source.ExecuteStringAsync(StringLookup.hyy("", 59098), new object[]
        {
            collection.PinLayer.Id,
            index,
            showDescription
        });
        collection.Pins[index].ShowDescription = showDescription;
    }
}
