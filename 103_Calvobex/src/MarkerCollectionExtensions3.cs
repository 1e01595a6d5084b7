/*
 * Keeps a clusterable dot-pin collection and its map-side copy in step. Each method first changes
 * the local Pins list or a pin's properties, then sends a command through the layer's Source. The
 * command carries the cluster layer's Id and, for single-pin calls, the pin's index. Index-based
 * calls therefore depend on Pins holding pins in the same order as the map. AddDotPin is the only
 * call that appends. It also sends the cluster symbol images, the size lookup and the layer-wide
 * flags with the pin.
 */
using System;

using Calvobex.GoogleMap.Configuration;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;

using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.FeatureLayers;

internal static class MarkerCollectionExtensions3
{
    internal static void AddDotPin(this ClusterableDotPinCollection collection, DotPin dotpin)
    {
        // The array length is the number of ClusterSizeOption values, and each path is stored at
        // (int)size. For example, values 0, 1 and 2 give a length-3 array filled at 0, 1 and 2.
        // This only works while the enum values run from zero with no gaps; a value at or above
        // the count would fall outside the array.
        string[] symbolPaths = new string[System.Enum.GetValues(typeof(ClusterSizeOption)).Length];
        foreach (ClusterSizeOption size in System.Enum.GetValues(typeof(ClusterSizeOption)))
        {
            ClusterColorEntry entry = new ClusterColorEntry();
            entry.Color = collection.ClusterLayer.ClusterDisplaySettings.GetClusterColor(size);
            entry.SizeOption = size;
            symbolPaths[(int)size] = MarkerImageCache.GetSymbolImagePath(entry);
        }
        // Settings on the pin for its current display mode take priority. The layer's settings for
        // that mode are used only when the pin has none.
        DotPinDisplaySettings displaySettings = dotpin.GetDisplaySettings(dotpin.DisplayMode);
        if (displaySettings == null)
        {
            // The "as" cast yields null when the layer's settings for this mode are not
            // DotPinDisplaySettings. In that case PinUrlBuilder receives null.
            displaySettings = collection.ClusterLayer.GetDisplaySettings(dotpin.DisplayMode) as DotPinDisplaySettings;
        }
        // In the call below, backslashes in the serialized symbol paths are doubled. This lets
        // them survive one more round of escaping when passed as a string argument.
        string displaySettingJson = PinUrlBuilder.BuildDotPinUrl(dotpin, displaySettings);
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.ADD_DOTPIN_AT, new object[] { collection.ClusterLayer.Id, dotpin.Lat, dotpin.Lng, displaySettingJson, dotpin.Description, JsonHelper.SerializeJson(symbolPaths).Replace(@"\", @"\\"), JsonHelper.SerializeJson(ClusterSizeLookup.SizeIndices), true, collection.ClusterLayer.ClusterInspectable, collection.ClusterLayer.ClusterClickable, collection.ClusterLayer.ShowDescription, collection.ClusterLayer.Inspectable, collection.ClusterLayer.Clickable, collection.ClusterLayer.DoubleClickable, collection.ClusterLayer.Visible, collection.ClusterLayer.ZIndex, collection.ClusterLayer.Draggable, collection.ClusterLayer.MaxClusteringZoom });
        // The pin is appended to Pins only after the add command is issued. Its local position is
        // the index that later calls use to address it.
        collection.Pins.Add(dotpin);
    }
    internal static void RefreshDotPin(this ClusterableDotPinCollection collection, int index)
    {
        DotPin dotpin = collection.Pins[index];
        // RefreshDotPin picks settings the same way AddDotPin does. It then resends the pin's
        // display JSON and description at its existing index. Position and cluster data are not
        // resent.
        DotPinDisplaySettings displaySettings = dotpin.GetDisplaySettings(dotpin.DisplayMode);
        if (displaySettings == null)
        {
            displaySettings = collection.ClusterLayer.GetDisplaySettings(dotpin.DisplayMode) as DotPinDisplaySettings;
        }
        string displaySettingJson = PinUrlBuilder.BuildDotPinUrl(dotpin, displaySettings);
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.INSERT_DOTPIN_AT, new object[]
        {
            collection.ClusterLayer.Id, index, displaySettingJson, dotpin.Description
        });
    }
    internal static void SetDotPinInspectable(this ClusterableDotPinCollection collection, int index, bool value)
    {
        // Each single-pin setter follows the same order: update the local pin, then send one
        // command with the layer Id, the index and the new value.
        collection.Pins[index].Inspectable = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_INSPECTABLE, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetDotPinClickable(this ClusterableDotPinCollection collection, int index, bool value)
    {
        collection.Pins[index].Clickable = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_CLICKABLE, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetAllDotPinsVisible(this ClusterableDotPinCollection collection, bool value)
    {
        // The new value is written to every local pin, but only one layer-wide command is sent. An
        // empty Pins list still sends that command.
        for (int index = 0; index < collection.Pins.Count; index++)
        {
            collection.Pins[index].Visible = value;
        }
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPINS_VISIBLE, new object[] { collection.ClusterLayer.Id, value });
    }
    internal static void SetDotPinVisible(this ClusterableDotPinCollection collection, int index, bool value)
    {
        collection.Pins[index].Visible = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_VISIBLE, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetAllDotPinZIndex(this ClusterableDotPinCollection collection, int value)
    {
        for (int index = 0; index < collection.Pins.Count; index++)
        {
            collection.Pins[index].ZIndex = value;
        }
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPINS_ZINDEX, new object[] { collection.ClusterLayer.Id, value });
    }
    internal static void SetDotPinZIndex(this ClusterableDotPinCollection collection, int index, int value)
    {
        collection.Pins[index].ZIndex = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_ZINDEX, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetDotPinDraggable(this ClusterableDotPinCollection collection, int index, bool value)
    {
        collection.Pins[index].Draggable = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_DRAGGABLE, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetDotPinShowDescription(this ClusterableDotPinCollection collection, int index, bool value)
    {
        collection.Pins[index].ShowDescription = value;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_TIP_VISIBLE, new object[] { collection.ClusterLayer.Id, index, value });
    }
    internal static void SetDotPinPosition(this ClusterableDotPinCollection collection, int index, double lat, double lng)
    {
        // Both coordinates are stored locally before the position command sends the same lat and
        // lng.
        collection.Pins[index].Lat = lat;
        collection.Pins[index].Lng = lng;
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.SET_DOTPIN_POSITION, new object[] { collection.ClusterLayer.Id, index, lat, lng });
    }
    internal static void RemoveDotPin(this ClusterableDotPinCollection collection, int index)
    {
        // RemoveAt shifts every later pin down by one. For example, removing index 1 from three
        // pins makes the former index 2 become index 1. The same index is sent so the map side can
        // drop the matching pin.
        collection.Pins.RemoveAt(index);
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.REMOVE_DOTPIN_AT, new object[] { collection.ClusterLayer.Id, index });
    }
    internal static void ClearDotPins(this ClusterableDotPinCollection collection)
    {
        // Clearing the local list and then sending one layer-wide remove command leaves both sides
        // empty.
        collection.Pins.Clear();
        ((FeatureLayer)collection.ClusterLayer).Source.ExecuteStringAsync(Constants.REMOVE_DOTPINS, new object[] { collection.ClusterLayer.Id });
    }
}
