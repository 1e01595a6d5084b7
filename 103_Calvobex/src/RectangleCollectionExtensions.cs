/*
 * Extension methods keep a rectangle collection and its map rendering in step. Each method sends a
 * script with positional arguments to the owning feature layer's Source, then applies the same
 * change to the local Rectangles list. Adding a rectangle resolves its display settings, formats
 * its colors and passes its bounds along with layer-wide flags. The setters and the removal
 * methods address a rectangle by the layer's Id and its list index, so the local list order must
 * match the order in which rectangles were sent.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections;
using Calvobex.GoogleMap.GeoData;

internal static class RectangleCollectionExtensions
{
    /// <summary>
    /// Display settings come from the rectangle for its current DisplayMode, falling back to the
    /// owner layer's. One of the two must yield RectangleDisplaySettings, since a null result or a
    /// failed cast leaves settings null and the color reads below throw.
    /// </summary>
    internal static void AddRectangle(this RectangleCollection collection, Rectangle rectangle)
    {
        RectangleDisplaySettings settings = rectangle.GetDisplaySettings(rectangle.DisplayMode);
        if (settings == null)
        {
            settings = collection.OwnerLayer.GetDisplaySettings(rectangle.DisplayMode) as RectangleDisplaySettings;
        }
        string strokeColor = "#" + ColorHexConverter.ToRgbString(settings.StrokeColor);
        string fillColor = "#" + ColorHexConverter.ToRgbString(settings.FillColor);

        // OwnerLayer is cast to FeatureLayer to reach Source; any other layer type makes this cast
        // throw.
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        string script = "map[";
        // Argument order is positional: layer Id, south-west lat and lng, north-east lat and lng,
        // stroke color, opacity and weight, fill color and opacity, then the interaction and
        // display flags and z-index. Those flags are read from the owner layer, not the rectangle,
        // so a new rectangle starts with the layer's values until a setter below changes them.
        object[] args = new object[]
        {
            collection.OwnerLayer.Id,
            rectangle.Bounds.SwLatLng.Lat,
            rectangle.Bounds.SwLatLng.Lng,
            rectangle.Bounds.NeLatLng.Lat,
            rectangle.Bounds.NeLatLng.Lng,
            strokeColor,
            settings.StrokeOpacity,
            settings.StrokeWeight,
            fillColor,
            settings.FillOpacity,
            collection.OwnerLayer.Inspectable,
            collection.OwnerLayer.Clickable,
            collection.OwnerLayer.DoubleClickable,
            collection.OwnerLayer.Visible,
            collection.OwnerLayer.ZIndex,
            collection.OwnerLayer.Draggable,
            collection.OwnerLayer.Editable
        };
        source.ExecuteStringAsync(script, args);

        // The rectangle is appended after the script call, so its index is the list count before
        // adding; for example, the fourth rectangle added gets index 3.
        collection.Rectangles.Add(rectangle);
    }

    /// <summary>
    /// Each setter sends the layer Id, index and new value before writing the property locally.
    /// Because the script call comes first, an index outside the list still reaches Source before
    /// the local indexer fails.
    /// </summary>
    internal static void SetClickable(this RectangleCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_fo[1edntinbC", new object[] { collection.OwnerLayer.Id, index, value });
        collection.Rectangles[index].Clickable = value;
    }

    internal static void SetDoubleClickable(this RectangleCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("BouerbDl", new object[] { collection.OwnerLayer.Id, index, value });
        collection.Rectangles[index].DoubleClickable = value;
    }

    internal static void SetVisible(this RectangleCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_fo[1dloar", new object[] { collection.OwnerLayer.Id, index, value });
        collection.Rectangles[index].Visible = value;
    }

    internal static void SetZIndex(this RectangleCollection collection, int index, int value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("ta_Tp[1digioe", new object[] { collection.OwnerLayer.Id, index, value });
        collection.Rectangles[index].ZIndex = value;
    }

    internal static void SetEditable(this RectangleCollection collection, int index, bool value)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_fo[1digitlbC", new object[] { collection.OwnerLayer.Id, index, value });
        collection.Rectangles[index].Editable = value;
    }

    internal static void SetBounds(this RectangleCollection collection, int index, LatLngBounds bounds)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_fo[1_trTps", new object[]
        {
            collection.OwnerLayer.Id,
            index,
            bounds.SwLatLng.Lat,
            bounds.SwLatLng.Lng,
            bounds.NeLatLng.Lat,
            bounds.NeLatLng.Lng
        });
        collection.Rectangles[index].Bounds = null;
        collection.Rectangles[index].Bounds = bounds;
    }

    /// <summary>
    /// Removing shifts later entries down. With three rectangles, removing index 1 moves the former
    /// index 2 to index 1, so indexes held by callers go stale.
    /// </summary>
    internal static void RemoveRectangle(this RectangleCollection collection, int index)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_yp[102deoadl", new object[] { collection.OwnerLayer.Id, index });
        collection.Rectangles.RemoveAt(index);
    }

    /// <summary>
    /// Only the layer Id is passed, and the local list is then emptied entirely.
    /// </summary>
    internal static void ClearRectangles(this RectangleCollection collection)
    {
        ConnectivityMonitorBase source = ((FeatureLayer)collection.OwnerLayer).Source;
        source.ExecuteStringAsync("t_yp[1adaerb", new object[] { collection.OwnerLayer.Id });
        collection.Rectangles.Clear();
    }
}
