/*
 * Extension methods that keep a circle collection's local Circles list and its layer's Source in
 * step. Each method first updates the local circle or list, then sends a command string from
 * StringLookup.hyy to the layer's Source, with the layer Id as the first argument. Style comes
 * from the circle's own display settings for its DisplayMode, or else from the layer's settings
 * for that mode. Indexes sent to the Source are positions in Circles, so both sides must add and
 * clear in the same order. The layer is always cast to FeatureLayer.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections;

internal static class CircleCollectionExtensions
{
    /// <summary>
    /// The circle's geometry and style are sent, but the interaction and visibility flags come from
    /// the layer, not from the circle. The circle is appended afterward, so its index equals the
    /// old count: with three circles, the new one is index 3.
    /// </summary>
    internal static void AddCircle(this CircleCollection collection, Circle circle)
    {
        CircleDisplaySettings settings = circle.GetDisplaySettings(circle.DisplayMode);
        // If the layer's settings are not CircleDisplaySettings, `as` gives null, and the next
        // line throws before anything is sent or added.
        if (settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(circle.DisplayMode) as CircleDisplaySettings;
        }

        // Both colors get the same looked-up prefix in front of the ColorHexConverter output.
        string strokeColor = string.Concat(StringLookup.hyy("", 57557), ColorHexConverter.ToRgbString(settings.StrokeColor));
        string fillColor = string.Concat(StringLookup.hyy("", 57557), ColorHexConverter.ToRgbString(settings.FillColor));

        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 59525), new object[]
        {
            collection.Layer.Id,
            circle.Center.Lat,
            circle.Center.Lng,
            circle.Radius,
            strokeColor,
            settings.StrokeOpacity,
            settings.StrokeWeight,
            fillColor,
            settings.FillOpacity,
            collection.Layer.Inspectable,
            collection.Layer.Clickable,
            collection.Layer.DoubleClickable,
            collection.Layer.Visible,
            collection.Layer.ZIndex,
            collection.Layer.Draggable,
            collection.Layer.Editable
        });

        // The circle is added only after the command call returns. If that call throws, the list
        // is left unchanged.
        collection.Circles.Add(circle);
    }

    /// <summary>
    /// The local flag is set before the command is sent, so the index must be valid for Circles.
    /// </summary>
    internal static void SetCircleClickable(this CircleCollection collection, int index, bool value)
    {
        collection.Circles[index].Clickable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 59709), new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    internal static void SetCircleDoubleClickable(this CircleCollection collection, int index, bool value)
    {
        collection.Circles[index].DoubleClickable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 58843), new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    internal static void SetCircleVisible(this CircleCollection collection, int index, bool value)
    {
        collection.Circles[index].Visible = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 59313), new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    internal static void SetCircleDraggable(this CircleCollection collection, int index, bool value)
    {
        collection.Circles[index].Draggable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 63342), new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    internal static void SetCircleEditable(this CircleCollection collection, int index, bool value)
    {
        collection.Circles[index].Editable = value;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 57476), new object[]
        {
            collection.Layer.Id,
            index,
            value
        });
    }

    /// <summary>
    /// Both coordinates are written locally, then sent together as one command.
    /// </summary>
    internal static void SetCircleCenter(this CircleCollection collection, int index, double lat, double lng)
    {
        collection.Circles[index].Center.Lat = lat;
        collection.Circles[index].Center.Lng = lng;
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 61681), new object[]
        {
            collection.Layer.Id,
            index,
            lat,
            lng
        });
    }

    /// <summary>
    /// Resends only the resolved style of an existing circle, with no geometry or flags, and
    /// changes no local state. It uses a different color prefix key from AddCircle.
    /// </summary>
    internal static void LogCircle(this CircleCollection collection, int index)
    {
        Circle circle = collection.Circles[index];
        CircleDisplaySettings settings = circle.GetDisplaySettings(circle.DisplayMode);
        if (settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(circle.DisplayMode) as CircleDisplaySettings;
        }

        string strokeColor = string.Concat(StringLookup.hyy("", 62287), ColorHexConverter.ToRgbString(settings.StrokeColor));
        string fillColor = string.Concat(StringLookup.hyy("", 62287), ColorHexConverter.ToRgbString(settings.FillColor));

        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 60469), new object[]
        {
            collection.Layer.Id,
            index,
            strokeColor,
            settings.StrokeOpacity,
            settings.StrokeWeight,
            fillColor,
            settings.FillOpacity
        });
    }

    /// <summary>
    /// After clearing, the next AddCircle gets index 0 again.
    /// </summary>
    internal static void ClearCircles(this CircleCollection collection)
    {
        collection.Circles.Clear();
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(StringLookup.hyy("", 57416), new object[]
        {
            collection.Layer.Id
        });
    }
}
