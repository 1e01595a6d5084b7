/*
 * Extension methods that keep a clusterable icon pin collection and its map script in step: each
 * one first sends a script call, made from a template and an argument array, through the layer's
 * source, then updates the local Pins list or the pin itself. Pins are addressed by their position
 * in Pins, so that position must match the order in which AddIconPin sent them to the script.
 * Adding builds the pin's icon URL and one cluster image per size option, and later updates reuse
 * the same index.
 */
#pragma warning disable
using System;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Newtonsoft.Json;

internal static class MarkerClusterExtensions {
    /// <summary>
    /// Produces a single-quoted JSON string literal with escaping, so a URL or description
    /// containing quotes or line breaks cannot break the generated script.
    /// </summary>
    private static String ToJsStringLiteral(String value) {
        return JsonConvert.ToString(value, '\'');
    }

    internal static void AddIconPin(this ClusterableIconPinCollection collection, IconPin pin) {
        // The pin's own settings for its display mode take precedence. The layer's settings are
        // the fallback, and the `as` cast gives null when the layer's settings are not icon pin
        // settings.
        IconPinDisplaySettings ids = pin.GetDisplaySettings(pin.DisplayMode);
        if (ids == null) ids = collection.PinLayer.GetDisplaySettings(pin.DisplayMode) as IconPinDisplaySettings;
        String sib = PinUrlBuilder.BuildIconPinUrl(pin, ids);
        Array datad;
        String[] clusterIconsListd;
        // One cluster image path is built for every ClusterSizeOption value.
        datad = Enum.GetValues(typeof(ClusterSizeOption));
        clusterIconsListd = new String[datad.Length];
        foreach (Object objdo in datad) {
            ClusterSizeOption iconSizeOpts;
            iconSizeOpts = (ClusterSizeOption)objdo;
            ClusterColorEntry entry = new ClusterColorEntry();
            // Each size option gets its color from the layer's cluster display settings.
            entry.Color = collection.PinLayer.ClusterDisplaySettings.GetClusterColor(iconSizeOpts);
            entry.SizeOption = iconSizeOpts;
            // The array is indexed by the enum's numeric value, so the values must run from 0 to
            // Length-1. For example, three members valued 0, 1 and 2 fill a three-slot array, but
            // a member valued 5 would throw.
            clusterIconsListd[(int)iconSizeOpts] = MarkerImageCache.GetSymbolImagePath(entry);
        }

        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync(
            "dockOverlay({0}).addClusterpin({1}, {2}, {3}, {4}, '{5}', '{6}', {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14}, {15}, {16}, {17});",
            new object[] {
                collection.PinLayer.Id,
                pin.Lat,
                pin.Lng,
                ToJsStringLiteral(sib),
                ToJsStringLiteral(pin.Description),
                JsonHelper.SerializeJson<string[]>(clusterIconsListd).Replace("'", "&#39;"),
                JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices),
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
        // The pin is appended only after the script call, so its index in Pins equals the count
        // before the add, which is the index later updates send.
        collection.Pins.Add(pin);
    }

    /// <summary>
    /// Rebuilds the icon URL with the same fallback as AddIconPin and resends only the URL and
    /// description. The interaction flags stay as they are.
    /// </summary>
    internal static void RefreshIconPinDisplay(this ClusterableIconPinCollection collection, int index) {
        IconPin p = collection.Pins[index];
        IconPinDisplaySettings ids = p.GetDisplaySettings(p.DisplayMode);
        if (ids == null) ids = collection.PinLayer.GetDisplaySettings(p.DisplayMode) as IconPinDisplaySettings;
        String sib = PinUrlBuilder.BuildIconPinUrl(p, ids);
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpin({1}, {2}, {3});", new object[] { collection.PinLayer.Id, index, ToJsStringLiteral(sib), ToJsStringLiteral(p.Description) });
    }

    /// <summary>
    /// The script is sent before Pins[index] is read, so an out-of-range index throws only after
    /// the call has been issued. The same order holds in the other setters.
    /// </summary>
    internal static void SetPinInspectable(this ClusterableIconPinCollection collection, int index, Boolean value) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinInspectable({1}, {2});", new object[] { collection.PinLayer.Id, index, value });
        collection.Pins[index].Inspectable = value;
    }

    internal static void SetPinClickable(this ClusterableIconPinCollection collection, int index, Boolean value) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinClickable({1}, {2});", new object[] { collection.PinLayer.Id, index, value });
        collection.Pins[index].Clickable = value;
    }

    internal static void SetPinDoubleClickable(this ClusterableIconPinCollection collection, int index, Boolean value) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinDoubleClickable({1}, {2});", new object[] { collection.PinLayer.Id, index, value });
        collection.Pins[index].DoubleClickable = value;
    }

    internal static void SetPinVisible(this ClusterableIconPinCollection collection, int index, Boolean value) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinVisible({1}, {2});", new object[] { collection.PinLayer.Id, index, value });
        collection.Pins[index].Visible = value;
    }

    /// <summary>
    /// Takes no index: one script call sets the z-order for the whole layer, and the loop then
    /// copies the value onto every local pin.
    /// </summary>
    internal static void SetPinZIndex(this ClusterableIconPinCollection collection, int zIndex) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinZIndex({1});", new object[] { collection.PinLayer.Id, zIndex });
        for(Int32 i = 0; i < collection.Pins.Count; i++) {
            collection.Pins[i].ZIndex = zIndex;
        }
    }

    internal static void SetPinDraggable(this ClusterableIconPinCollection collection, int index, Boolean value) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterpinDraggable({1}, {2});", new object[] { collection.PinLayer.Id, index, value });
        collection.Pins[index].Draggable = value;
    }

    /// <summary>
    /// The script receives the new coordinates before the local pin's Lat and Lng are overwritten.
    /// </summary>
    internal static void SetPinPosition(this ClusterableIconPinCollection collection, int index, Double lat, Double lng) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).updateClusterPosition({1}, {2}, {3});", new object[] { collection.PinLayer.Id, index, lat, lng });
        collection.Pins[index].Lat = lat;
        collection.Pins[index].Lng = lng;
    }

    /// <summary>
    /// Removes all markers on the script side and then empties Pins, so indexes restart at 0 for
    /// the next AddIconPin.
    /// </summary>
    internal static void ClearIconPins(this ClusterableIconPinCollection collection) {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("dockOverlay({0}).clearAllMarkers();", new object[] { collection.PinLayer.Id });
        collection.Pins.Clear();
    }
}
