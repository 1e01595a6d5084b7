/*
 * Extension methods that keep a clustered icon collection and its map layer's script side in step.
 * Each method changes the C# Icons list or marker flags, then sends a MarkerAPI call through the
 * layer's Source, with one jParams placeholder per argument. Markers are addressed by their
 * position in Icons, and that same integer is passed to the script, so both sides must keep
 * markers in the same order. AddMarker works out the marker's image and one cluster image per
 * ClusterSizeOption before adding. The other methods only forward flags, z-order, visibility or
 * removals.
 */
using System;
using Newtonsoft.Json;

using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.GUI;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

internal static class ClusterableIconCollectionExtensions
{
    /// <summary>
    /// Sends the marker to the map together with every layer-wide flag, then appends it to Icons,
    /// so its index is the Count of Icons before the call.
    /// </summary>
    internal static void AddMarker(this ClusterableIconCollection collection, Icon marker)
    {
        // The marker's own settings for its display mode come first.
        var settings = marker.GetDisplaySettings(marker.DisplayMode);

        // When the marker has no settings, the layer's settings are used; `as` yields null when
        // those are not IconDisplaySettings.
        if (settings == null)
            settings = collection.ClusterLayer.GetDisplaySettings(marker.DisplayMode) as IconDisplaySettings;

        var text = MarkerImageCache.GetIconMarkerPath(settings, marker.Text);

        // Each enum value's cluster image path is stored at the slot equal to its integer value,
        // so the values must run from 0 to Length-1 with no gaps; with values 0, 1 and 2, the
        // three slots fill in order.
        var clusterOptions = (Array)Enum.GetValues(typeof(ClusterSizeOption));

        var iconOptions = new string[clusterOptions.Length];

        foreach (ClusterSizeOption option in clusterOptions)
        {
            // Each entry pairs the layer's cluster colour for a size with that size and is passed
            // to the image cache to get that size's symbol path.
            var icon = new ClusterColorEntry
            {
                Color = collection.ClusterLayer.ClusterDisplaySettings.GetClusterColor(option),
                SizeOption = option
            };

            iconOptions[(int)option] = MarkerImageCache.GetSymbolImagePath(icon);
        }

        // The arguments match jParams0 to jParams17 one to one: layer id, position, marker image,
        // description, cluster image paths with every double quote stripped from their JSON, size
        // indices, a constant true, then the layer's flags, z-index and maximum clustering zoom.
        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.add(jParams{0}, jParams{1}, jParams{2}, jParams{3}, jParams{4}, jParams{5}, jParams{6}, jParams{7}, jParams{8}, jParams{9}, jParams{10}, jParams{11}, jParams{12}, jParams{13}, jParams{14}, jParams{15}, jParams{16}, jParams{17});",
            new object[]
            {
                collection.ClusterLayer.Id,
                marker.Lat,
                marker.Lng,
                text,
                marker.Description,
                JsonHelper.SerializeJson(iconOptions).Replace("\"", ""),
                JsonHelper.SerializeJson(ClusterSizeLookup.SizeIndices),
                true,
                collection.ClusterLayer.ClusterInspectable,
                collection.ClusterLayer.ClusterClickable,
                collection.ClusterLayer.ShowDescription,
                collection.ClusterLayer.Inspectable,
                collection.ClusterLayer.Clickable,
                collection.ClusterLayer.DoubleClickable,
                collection.ClusterLayer.Visible,
                collection.ClusterLayer.ZIndex,
                collection.ClusterLayer.Draggable,
                collection.ClusterLayer.MaxClusteringZoom
            });

        // Appending after the add call makes Icons.Count grow by one, and the new marker's index
        // is the previous Count.
        collection.Icons.Add(marker);
    }
    /// <summary>
    /// Rebuilds the marker image from its current text and display settings, with the same fallback
    /// as AddMarker, then resends only the image and description for markerIndex; no flags are
    /// resent.
    /// </summary>
    internal static void RefreshMarker(
        this ClusterableIconCollection collection,
        int markerIndex)
    {
        var marker = collection.Icons[markerIndex];

        var settings = marker.GetDisplaySettings(marker.DisplayMode);

        if (settings == null)
            settings = collection.ClusterLayer.GetDisplaySettings(marker.DisplayMode) as IconDisplaySettings;

        var text = MarkerImageCache.GetIconMarkerPath(settings, marker.Text);

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setProperty(jParams{0}, jParams{1}, jParams{2}, jParams{3}, jParams{4});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                text,
                marker.Description
            }
        );
    }
    /// <summary>
    /// Stores the flag on the marker in Icons before forwarding it for the same index, so the Icons
    /// lookup for markerIndex runs before anything is sent.
    /// </summary>
    internal static void SetInspectable(this ClusterableIconCollection collection, int markerIndex, bool inspectable)
    {
        collection.Icons[markerIndex].Inspectable = inspectable;

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setInspectable(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                inspectable
            }
        );
    }
    /// <summary>
    /// Same pattern as SetInspectable: local flag first, then the per-index script call.
    /// </summary>
    internal static void SetClickable(this ClusterableIconCollection collection, int markerIndex, bool clickable)
    {
        collection.Icons[markerIndex].Clickable = clickable;

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setClickable(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                clickable
            }
        );
    }
    /// <summary>
    /// Same pattern, for the double-click flag.
    /// </summary>
    internal static void SetDoubleClickable(this ClusterableIconCollection collection, int markerIndex, bool clickable)
    {
        collection.Icons[markerIndex].DoubleClickable = clickable;

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setDoubleClickable(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                clickable
            }
        );
    }
    /// <summary>
    /// Applies to all markers: each Icon's Visible is set, then one layer-wide call carries only
    /// the layer id and the value, replacing any per-marker visibility.
    /// </summary>
    internal static void SetVisible(this ClusterableIconCollection collection, bool visible)
    {
        for (int i = 0; i < collection.Icons.Count; i++)
        {
            collection.Icons[i].Visible = visible;
        }

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setVisibility(jParams{0}, jParams{1});",
            new object[]
            {
                collection.ClusterLayer.Id,
                visible
            }
        );
    }
    /// <summary>
    /// Layer-wide overload: every Icon gets the same zIndex, sent once for the whole layer rather
    /// than per marker.
    /// </summary>
    internal static void SetZIndex(this ClusterableIconCollection collection, int zIndex)
    {
        for (int i = 0; i < collection.Icons.Count; i++)
        {
            collection.Icons[i].ZIndex = zIndex;
        }

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setZIndexes(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                zIndex
            }
        );
    }
    /// <summary>
    /// Per-marker overload, picked when an index is given; it changes only that marker's ZIndex.
    /// </summary>
    internal static void SetZIndex(this ClusterableIconCollection collection, int markerIndex, int zIndex)
    {
        collection.Icons[markerIndex].ZIndex = zIndex;

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setZIndex(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                zIndex
            }
        );
    }
    /// <summary>
    /// Local flag first, then the per-index call, as with the other per-marker setters.
    /// </summary>
    internal static void SetDraggable(this ClusterableIconCollection collection, int markerIndex, bool draggable)
    {
        collection.Icons[markerIndex].Draggable = draggable;

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.setDraggable(jParams{0}, jParams{1}, jParams{2});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex,
                draggable
            }
        );
    }
    /// <summary>
    /// Removes the marker from Icons first, then has the script delete the same index, so both
    /// sides must stay in the same order for later index-based calls.
    /// </summary>
    internal static void RemoveMarker(this ClusterableIconCollection collection, int markerIndex)
    {
        collection.Icons.RemoveAt(markerIndex);

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.delete(jParams{0}, jParams{1});",
            new object[]
            {
                collection.ClusterLayer.Id,
                markerIndex
            }
        );
    }
    /// <summary>
    /// Empties Icons, then sends the delete call with only the layer id, unlike the single-marker
    /// form, which also passes an index.
    /// </summary>
    internal static void ClearMarkers(this ClusterableIconCollection collection)
    {
        collection.Icons.Clear();

        collection.ClusterLayer.Source.ExecuteStringAsync("MarkerAPI.delete(jParams{0});",
            new object[]
            {
                collection.ClusterLayer.Id
            }
        );
    }
}
