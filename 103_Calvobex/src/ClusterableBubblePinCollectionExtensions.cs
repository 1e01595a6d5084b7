/*
 * Keeps a clustered bubble-pin layer's script-side markers and its local Pins list in step. Each
 * method first sends a named function call with the layer Id through the layer Source's
 * ExecuteStringAsync, then makes the same change to collection.Pins. A pin's position in Pins is
 * therefore the index later passed to the script. AddBubblePin resolves display settings, builds
 * the marker and cluster image paths and sends them along with the layer's flags, while the other
 * methods set, remove or clear pins by that index.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;
using Calvobex.GoogleMap.Webview;

internal static class ClusterableBubblePinCollectionExtensions
{
    internal static void AddBubblePin(this ClusterableBubblePinCollection collection, BubblePin bubblePin)
    {
        // The pin's own settings for its current display mode come first; if it has none, or they
        // are not BubblePinDisplaySettings, the layer's settings for the same mode are used.
        BubblePinDisplaySettings bubblePinDisplaySettings = bubblePin.GetDisplaySettings(bubblePin.DisplayMode) as BubblePinDisplaySettings;
        if (bubblePinDisplaySettings == null)
        {
            bubblePinDisplaySettings = collection.Layer.GetDisplaySettings(bubblePin.DisplayMode) as BubblePinDisplaySettings;
        }

        // The marker image path depends on both the resolved settings and the pin's text.
        string markerImagePath = MarkerImageCache.GetDrawableMarkerPath(bubblePinDisplaySettings, bubblePin.Text);

        // There is one slot per ClusterSizeOption value, indexed by the value's integer, so the
        // enum values must run from 0 to n-1; a value outside that range throws at the assignment
        // below.
        string[] preClusterStyles = new string[Enum.GetValues(typeof(ClusterSizeOption)).Length];
        foreach (ClusterSizeOption clusterSize in Enum.GetValues(typeof(ClusterSizeOption)))
        {
            ClusterColorEntry colorEntry = new ClusterColorEntry
            {
                Color = collection.Layer.ClusterDisplaySettings.GetClusterColor(clusterSize),
                SizeOption = clusterSize
            };

            // Each cluster size gets the image path for the color the layer's
            // ClusterDisplaySettings assigns to it.
            preClusterStyles[(int)clusterSize] = MarkerImageCache.GetSymbolImagePath(colorEntry);
        }

        // The arguments are matched by position, so their order here is fixed. The call is not
        // awaited, so the pin is appended below without waiting for a script result.
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.AddBubblePin, new object[]
        {
            collection.Layer.Id,
            bubblePin.Lat,
            bubblePin.Lng,
            markerImagePath,
            bubblePin.Description,
            JsonHelper.DeserializeJson<string[]>(preClusterStyles).Replace("null", "\"\""),
            JsonHelper.DeserializeJson<int[]>(ClusterSizeLookup.SizeIndices),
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

        // The pin is appended last, so its index afterwards is Pins.Count - 1, which is the index
        // the setters below expect.
        collection.Pins.Add(bubblePin);
    }

    /// <summary>
    /// Like every per-pin setter here, the index must be within Pins. The script call goes out
    /// before the list is touched, so an out-of-range index reaches the script before the local
    /// access throws.
    /// </summary>
    internal static void SetClickable(this ClusterableBubblePinCollection collection, int index, bool isClickable)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetClickableOfBubblePin, new object[]
        {
            collection.Layer.Id,
            index,
            isClickable
        });
        collection.Pins[index].Clickable = isClickable;
    }

    internal static void SetDoubleClickable(this ClusterableBubblePinCollection collection, int index, bool isDoubleClickable)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetDoubleClickableOfBubblePin, new object[]
        {
            collection.Layer.Id,
            index,
            isDoubleClickable
        });
        collection.Pins[index].DoubleClickable = isDoubleClickable;
    }

    internal static void SetDraggable(this ClusterableBubblePinCollection collection, int index, bool isDraggable)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetDraggableOfBubblePin, new object[]
        {
            collection.Layer.Id,
            index,
            isDraggable
        });
        collection.Pins[index].Draggable = isDraggable;
    }

    internal static void SetInspectable(this ClusterableBubblePinCollection collection, int index, bool inspectable)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetInspectableOfBubblePin, new object[]
        {
            collection.Layer.Id,
            index,
            inspectable
        });
        collection.Pins[index].Inspectable = inspectable;
    }

    internal static void SetPosition(this ClusterableBubblePinCollection collection, int index, double lat, double lng)
    {
        // Latitude is sent before longitude, which matches the order of the local updates.
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetPinBubbleLatLng, new object[] { collection.Layer.Id, index, lat, lng });
        collection.Pins[index].Lat = lat;
        collection.Pins[index].Lng = lng;
    }

    internal static void SetVisible(this ClusterableBubblePinCollection collection, int index, bool isVisible)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetVisibleOfBubblePin, new object[] { collection.Layer.Id, index, isVisible });
        collection.Pins[index].Visible = isVisible;
    }

    internal static void SetZIndex(this ClusterableBubblePinCollection collection, int index, int zIndex)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetPinBubbleZIndex, new object[] { collection.Layer.Id, index, zIndex });
        collection.Pins[index].ZIndex = zIndex;
    }

    internal static void SetAllVisible(this ClusterableBubblePinCollection collection, bool isVisible)
    {
        // This uses the same script function as SetVisible but sends no index. The loop then sets
        // Visible on every local pin.
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetVisibleOfBubblePin, new object[] { collection.Layer.Id, isVisible });
        for (int i = 0; i < collection.Pins.Count; i++)
        {
            collection.Pins[i].Visible = isVisible;
        }
    }

    internal static void SetAllZIndex(this ClusterableBubblePinCollection collection, int zIndex)
    {
        // Like SetAllVisible, it sends no index and then updates every local pin.
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.SetPinBubbleZIndex, new object[] { collection.Layer.Id, zIndex });
        for (int i = 0; i < collection.Pins.Count; i++)
        {
            collection.Pins[i].ZIndex = zIndex;
        }
    }

    internal static void RemoveBubblePinAt(this ClusterableBubblePinCollection collection, int index)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.RemoveBubblePin, new object[] { collection.Layer.Id, index });
        // RemoveAt shifts each later pin down one position, so later calls must use the shifted
        // indices.
        collection.Pins.RemoveAt(index);
    }

    internal static void ClearBubblePins(this ClusterableBubblePinCollection collection)
    {
        collection.Layer.Source.ExecuteStringAsync(FunctionNames.ClearAllBubblePins, new object[] { collection.Layer.Id });
        // Clear empties the local list after the script-side clear is sent, so Count becomes zero.
        collection.Pins.Clear();
    }
}
