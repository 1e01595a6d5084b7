/*
 * Adds, restyles, flags and removes polygons on a feature layer. Each method sends a named command
 * with the layer id through the layer's Source, then mirrors the change in the collection's
 * Polygons list. The list position doubles as the feature index in those commands, so both sides
 * must stay in the same order. Styles come from the polygon's own display settings for its current
 * DisplayMode, falling back to the layer's settings.
 */
using System;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.GeoData.Extensions;

internal static class PolygonExtensions
{
    internal static void AddPolygon(this PolygonCollection collection, Polygon polygon)
    {
        // Settings set on the polygon for its mode take precedence; only when it has none does the
        // layer's setting apply.
        PolygonDisplaySettings settings = polygon.GetDisplaySettings(polygon.DisplayMode);

        if(settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(polygon.DisplayMode) as PolygonDisplaySettings;
        }

        // EncodePaths output is sent with every "[[[" shortened to "[[" before it goes into the
        // command.
        var paths = PathExtensions.EncodePaths(polygon.Paths).Replace("[[[", "[[");
        var stroke = "#" + ColorHexConverter.ToRgbString(settings.StrokeColor);
        var fill = "#" + ColorHexConverter.ToRgbString(settings.FillColor);

        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            "feature_add_polygons", new object[]
            {
                collection.Layer.Id,
                paths,
                stroke,
                settings.StrokeOpacity,
                settings.StrokeWeight,
                fill,
                settings.FillOpacity,
                collection.Layer.Inspectable,
                collection.Layer.Clickable,
                collection.Layer.DoubleClickable,
                collection.Layer.Visible,
                collection.Layer.ZIndex,
                collection.Layer.Draggable,
                collection.Layer.Editable
            }
        );

        // The append comes after the command, so the new polygon's index is the old count: with 3
        // polygons already present, it becomes index 3.
        collection.Polygons.Add(polygon);
    }

    /// <summary>
    /// The setters below issue the command first, then copy the value onto the local polygon at the
    /// same index.
    /// </summary>
    internal static void SetPolygonInspectable(this PolygonCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_set_inspectable", new object[] { collection.Layer.Id, index, value });
        collection.Polygons[index].Inspectable = value;
    }

    internal static void SetPolygonClickable(this PolygonCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_set_clickable", new object[] { collection.Layer.Id, index, value });
        collection.Polygons[index].Clickable = value;
    }

    internal static void SetPolygonVisible(this PolygonCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_set_visible", new object[] { collection.Layer.Id, index, value });
        collection.Polygons[index].Visible = value;
    }

    internal static void SetPolygonEditable(this PolygonCollection collection, int index, bool value)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_set_editable", new object[] { collection.Layer.Id, index, value });
        collection.Polygons[index].Editable = value;
    }

    /// <summary>
    /// Only stroke and fill values are resent; paths and flags are left as they are, and the local
    /// list does not change.
    /// </summary>
    internal static void UpdatePolygonStyle(this PolygonCollection collection, int index)
    {
        var polygon = collection.Polygons[index];
        PolygonDisplaySettings settings = polygon.GetDisplaySettings(polygon.DisplayMode);

        if(settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(polygon.DisplayMode) as PolygonDisplaySettings;
        }

        var stroke = "#" + ColorHexConverter.ToRgbString(settings.StrokeColor);
        var fill = "#" + ColorHexConverter.ToRgbString(settings.FillColor);

        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
            "feature_update_polygons", new object[]
            {
                collection.Layer.Id,
                index,
                stroke,
                settings.StrokeOpacity,
                settings.StrokeWeight,
                fill,
                settings.FillOpacity
            }
        );
    }

    internal static void RemovePolygon(this PolygonCollection collection, int index)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_remove", new object[] { collection.Layer.Id, index });
        // The polygon is cleared before it leaves the list. RemoveAt then shifts every later
        // polygon down one place, so an index held for a later item now points one past it.
        collection.Polygons[index].Clear();
        collection.Polygons.RemoveAt(index);
    }

    internal static void ClearPolygons(this PolygonCollection collection)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("feature_remove_all", new object[] { collection.Layer.Id });

        // Each polygon is cleared individually before the list itself is emptied.
        foreach(var polygon in collection.Polygons)
        {
            polygon.Clear();
        }

        collection.Polygons.Clear();
    }
}
