/*
 * Extension methods that keep a clustered pin collection's local FoamPin list in step with the
 * layer's script-side map by calling named scripts through the layer's Source. Adding a pin
 * resolves its marker image and the per-size cluster images, then sends them with the layer's
 * flags to Condensed_AddMarker. The other methods change one field on a local pin, or on every
 * pin, and send the new value to Condensed_SetMarkerAtIndex. The index into FoamPins is the index
 * passed to the script, so both sides must hold pins in the same order.
 */
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;
using System;

internal static class PinClusterExtensions
{
    /// <summary>
    /// Builds all arguments before sending, and appends the pin to FoamPins only after the script
    /// call has been issued.
    /// </summary>
    internal static void AddPinWithLabel(this ClusterableFoamPinCollection collection, FoamPin pin)
    {
        // A pin's own settings for its display mode win; the layer's settings are the fallback,
        // and the `as` cast yields null if they are not FoamPinDisplaySettings.
        FoamPinDisplaySettings foamPinDisplaySettings = pin.GetDisplaySettings(pin.DisplayMode);
        if (foamPinDisplaySettings == null)
            foamPinDisplaySettings = collection.Layer.GetDisplaySettings(pin.DisplayMode) as FoamPinDisplaySettings;
        // The value sent as the marker's text is the image path built from the display settings
        // and the pin's Text.
        string text = MarkerImageCache.GetDrawableMarkerPath((DrawableMarkerDisplaySettings)foamPinDisplaySettings, pin.Text);

        // Each enum value is used as an array index, so the values must run from 0 to Length-1 or
        // the write into styleUrls throws.
        Array value = Enum.GetValues(typeof(ClusterSizeOption));
        string[] styleUrls = new string[value.Length];
        foreach (object value2 in value)
        {
            ClusterSizeOption sizeOption = (ClusterSizeOption)value2;
            ClusterColorEntry entry = new ClusterColorEntry
            {
                Color = collection.Layer.ClusterDisplaySettings.GetClusterColor(sizeOption),
                SizeOption = sizeOption
            };
            // With three enum values 0, 1 and 2, slots 0 to 2 each get the image path for that
            // size's cluster colour.
            styleUrls[(int)sizeOption] = MarkerImageCache.GetSymbolImagePath(entry);
        }

        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_AddMarker", new object[]
        {
            collection.Layer.Id,
            pin.Lat,
            pin.Lng,
            text,
            pin.Description,
            JsonHelper.SerializeJson<string[]>(styleUrls).Replace("!Calvobex.CF!", ","),
            JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices),
            true,
            collection.Layer.ClusterInspectable,
            collection.Layer.ClusterClickable,
            collection.Layer.ShowDescription,
            collection.Layer.Inspectable,
            collection.Layer.Clickable,
            collection.Layer.DoubleClickable,
            collection.Layer.Visible,
            collection.Layer.ZIndex,
            collection.Layer.Draggable,
            collection.Layer.MaxClusteringZoom
        });
        // Appending gives the pin the last position, which is the index later calls pass for it.
        collection.FoamPins.Add(pin);
    }

    /// <summary>
    /// Re-resolves the image path the same way AddPinWithLabel does, so changed Text or display
    /// settings reach the map.
    /// </summary>
    internal static void UpdatePinLabel(this ClusterableFoamPinCollection collection, int index)
    {
        // The local lookup runs first, so a bad index stops the method before any script is sent.
        FoamPin foamPin = collection.FoamPins[index];
        FoamPinDisplaySettings foamPinDisplaySettings = foamPin.GetDisplaySettings(foamPin.DisplayMode);
        if (foamPinDisplaySettings == null)
            foamPinDisplaySettings = collection.Layer.GetDisplaySettings(foamPin.DisplayMode) as FoamPinDisplaySettings;
        string text = MarkerImageCache.GetDrawableMarkerPath((DrawableMarkerDisplaySettings)foamPinDisplaySettings, foamPin.Text);
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            text,
            foamPin.Description
        });
    }

    internal static void SetPinDoubleClickable(this ClusterableFoamPinCollection collection, int index, bool value)
    {
        collection.FoamPins[index].DoubleClickable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    internal static void SetPinVisible(this ClusterableFoamPinCollection collection, int index, bool value)
    {
        collection.FoamPins[index].Visible = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    /// <summary>
    /// The script receives only the layer id and the z-index, with no pin index, while the loop
    /// below writes the value into every local pin.
    /// </summary>
    internal static void ApplyPinZIndexes(this ClusterableFoamPinCollection collection, int zIndex)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            zIndex
        });
        for (int i = 0; i < collection.FoamPins.Count; i++)
        {
            collection.FoamPins[i].ZIndex = zIndex;
        }
    }

    internal static void SetPinZIndex(this ClusterableFoamPinCollection collection, int index, int zIndex)
    {
        collection.FoamPins[index].ZIndex = zIndex;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            zIndex
        });
    }

    internal static void SetPinShowDescription(this ClusterableFoamPinCollection collection, int index, bool value)
    {
        collection.FoamPins[index].ShowDescription = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    /// <summary>
    /// Latitude and longitude are stored locally before both are sent together in one call.
    /// </summary>
    internal static void SetPinPosition(this ClusterableFoamPinCollection collection, int index, double lat, double lng)
    {
        collection.FoamPins[index].Lat = lat;
        collection.FoamPins[index].Lng = lng;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("Condensed_SetMarkerAtIndex", new object[]
        {
            collection.Layer.Id,
            index,
            lat,
            lng
        });
    }
}
