/*
 * Keeps a text-pin collection and its map script in step. Each method sends a named script call
 * carrying the layer id and, for single-pin changes, the pin's index, then mirrors the change in
 * the local Pins list. Adding or refreshing a pin first resolves its display settings, preferring
 * the pin's own for its display mode and falling back to the layer's, and builds a character-pin
 * URL from them. Later calls address pins by position, so the local list order must match the
 * order in which pins were sent to the script.
 */
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using System;
using Calvobex.GoogleMap.DisplaySettings.Markers;

internal static class ClusterableTextPinCollectionExtensions
{
    internal static void Add(this ClusterableTextPinCollection collection, TextPin pin)
    {
        TextPinDisplaySettings displaySetting = pin.GetDisplaySettings(pin.DisplayMode);
        // The layer's settings are cast with as, so settings of any other type leave
        // displaySetting null, and that null is what reaches the URL builder.
        if (displaySetting == null) displaySetting = collection.Layer.GetDisplaySettings(pin.DisplayMode) as TextPinDisplaySettings;
        string displayMode = PinUrlBuilder.BuildCharPinUrl(pin, displaySetting);
        
        // One image path is built per cluster size option and stored at the slot given by the
        // option's integer value. This needs the enum values to run from 0 to Length - 1, or the
        // store throws IndexOutOfRangeException; for example, three options valued 0, 1 and 2 fill
        // slots 0, 1 and 2.
        ClusterSizeOption[] clusterSizeOptions = (ClusterSizeOption[])Enum.GetValues(typeof(ClusterSizeOption));
        string[] clusterColors = new string[clusterSizeOptions.Length];
        foreach (ClusterSizeOption clusterSizeOption in clusterSizeOptions)
        {
            ClusterColorEntry colorEntry = new ClusterColorEntry();
            colorEntry.Color = collection.Layer.ClusterDisplaySettings.GetClusterColor(clusterSizeOption);
            colorEntry.SizeOption = clusterSizeOption;
            // The paths are later serialized to JSON as one array, and any ###ID### text in that
            // JSON is replaced by "#" followed by the layer id.
            clusterColors[(int)clusterSizeOption] = MarkerImageCache.GetSymbolImagePath(colorEntry);
        }
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("addTextPin", new object[] {
            collection.Layer.Id,
            pin.Lat,
            pin.Lng,
            displayMode,
            pin.Description,
            JsonHelper.ToJsonString<string[]>(clusterColors).Replace("###ID###", "#" + collection.Layer.Id),
            JsonHelper.ToJsonString<int[]>(ClusterSizeLookup.SizeIndices),
            false,
            collection.Layer.ClusterInspectable,
            collection.Layer.ClusterClickable,
            collection.Layer.ShowDescription,
            collection.Layer.Inspectable,
            collection.Layer.Clickable,
            collection.Layer.DoubleClickable,
            collection.Layer.Visible,
            collection.Layer.ZIndex,
            collection.Layer.Draggable,
            collection.Layer.MaxClusteringZoom });
        // The pin is appended only after the script call, so it takes index Pins.Count - 1, which
        // is the index later refresh, setter and remove calls use for it.
        collection.Pins.Add(pin);
    }
    internal static void RefreshTextPin(this ClusterableTextPinCollection collection, int index)
    {
        // The pin is read before any script call, so an index outside Pins throws before anything
        // is sent. Only the display URL and description are resent, not the layer-level flags.
        TextPin pin = collection.Pins[index];
        TextPinDisplaySettings displaySetting = pin.GetDisplaySettings(pin.DisplayMode);
        if (displaySetting == null) displaySetting = collection.Layer.GetDisplaySettings(pin.DisplayMode) as TextPinDisplaySettings;
        string displayMode = PinUrlBuilder.BuildCharPinUrl(pin, displaySetting);
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("updateTextPin", new object[] { collection.Layer.Id, index, displayMode, pin.Description });

    }

    #region Set Pin with new Setting

    /// <summary>
    /// Set whether the pin is draggable
    /// </summary>
    internal static void SetPinDraggable(this ClusterableTextPinCollection collection, int index, bool draggable)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinDraggable", new object[] { collection.Layer.Id, index, draggable });
        // Each setter sends the change to the script first and then stores it on the local pin;
        // index must be a valid position in Pins.
        collection.Pins[index].Draggable = draggable;
    }

    /// <summary>
    /// Set whether the pin is inspectable
    /// </summary>
    internal static void SetPinInspectable(this ClusterableTextPinCollection collection, int index, bool inspectable)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinInspectable", new object[] { collection.Layer.Id, index, inspectable });
        collection.Pins[index].Inspectable = inspectable;
    }

    /// <summary>
    /// Set whether the pin is clickable
    /// </summary>
    internal static void SetPinClickable(this ClusterableTextPinCollection collection, int index, bool clickable)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinClickable", new object[] { collection.Layer.Id, index, clickable });
        collection.Pins[index].Clickable = clickable;
    }

    /// <summary>
    /// Set the pin visibility
    /// </summary>
    internal static void SetPinVisible(this ClusterableTextPinCollection collection, int index, bool visible)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinVisible", new object[] { collection.Layer.Id, index, visible });
        collection.Pins[index].Visible = visible;
    }

    /// <summary>
    /// Set whether the pin shows its description
    /// </summary>
    internal static void SetPinShowDescription(this ClusterableTextPinCollection collection, int index, bool showDescription)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinShowDescription", new object[] { collection.Layer.Id, index, showDescription });
        collection.Pins[index].ShowDescription = showDescription;
    }

    /// <summary>
    /// Set the Z-Index
    /// </summary>
    internal static void SetPinZIndex(this ClusterableTextPinCollection collection, int index, int zIndex)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setTextPinZIndex", new object[] { collection.Layer.Id, index, zIndex });
        collection.Pins[index].ZIndex = zIndex;
    }

    /// <summary>
    /// Set the Z-Index of all pins
    /// </summary>
    internal static void ReassignPinZIndices(this ClusterableTextPinCollection collection, int zIndex)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setPinZIndex", new object[] { collection.Layer.Id, zIndex });
        // The script gets one layer-wide call, and the loop then copies the same value to every
        // local pin; an empty list still triggers the script call.
        for (int i = 0; i < collection.Pins.Count; i++)
        {
            collection.Pins[i].ZIndex = zIndex;
        }
    }

    #endregion Set Pin with new Setting

    /// <summary>
    /// Remove the pin
    /// </summary>
    internal static void RemovePin(this ClusterableTextPinCollection collection, int index)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("removeTextPin", new object[] { collection.Layer.Id, index });
        // RemoveAt shifts every later pin down one place, so after removing index 1 of three pins,
        // the pin that was at index 2 is addressed as index 1 by later calls.
        collection.Pins.RemoveAt(index);
    }
}
