/// <summary>
/// Extension methods keep a HeatmapCollection's local Heatmaps list in step with the map script of
/// its feature layer: each change edits the list and sends a command through the layer's Source,
/// with the layer Id first. Adding, restyling and replacing points all send "setHeatmapData" with
/// different argument shapes, while removals send "removeFeature" or "removeAllFeatures". The index
/// passed in is used both as the list position and in the script call.
/// </summary>
internal static class HeatmapCollectionExtensions
{
    internal static void AddHeatmap(this Calvobex.GoogleMap.Features.Collections.HeatmapCollection collection, Calvobex.GoogleMap.Features.Heatmap heatmap)
    {
        // The heatmap's own settings for its DisplayMode are used; the layer's settings for that
        // mode are used only when the heatmap returns null.
        Calvobex.GoogleMap.DisplaySettings.HeatmapDisplaySettings settings = heatmap.GetDisplaySettings(heatmap.DisplayMode);
        if (settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(heatmap.DisplayMode) as Calvobex.GoogleMap.DisplaySettings.HeatmapDisplaySettings;
        }
        // Points and gradient are encoded as strings so the whole heatmap goes to the script in
        // one call.
        string data = WeightedLatLngCodec.FormatPoints(0, heatmap.WeightedLatLngCollection);
        string gradient = RgbaFormatter.JoinRgbaList(0, settings.Gradient);
        // The heatmap is appended before the command is sent, so it ends up at the last index of
        // the list.
        collection.Heatmaps.Add(heatmap);
        ((Calvobex.GoogleMap.FeatureLayers.FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setHeatmapData", new object[] { collection.Layer.Id, data, settings.Radius, settings.Opacity, gradient, collection.Layer.Visible });
    }

    internal static void RefreshHeatmapStyle(this Calvobex.GoogleMap.Features.Collections.HeatmapCollection collection, int index)
    {
        Calvobex.GoogleMap.Features.Heatmap heatmap = collection.Heatmaps[index];
        Calvobex.GoogleMap.DisplaySettings.HeatmapDisplaySettings settings = heatmap.GetDisplaySettings(heatmap.DisplayMode);
        if (settings == null)
        {
            settings = collection.Layer.GetDisplaySettings(heatmap.DisplayMode) as Calvobex.GoogleMap.DisplaySettings.HeatmapDisplaySettings;
        }
        // Only radius, opacity and gradient are resent; no point data is passed.
        string gradient = RgbaFormatter.JoinRgbaList(0, settings.Gradient);
        ((Calvobex.GoogleMap.FeatureLayers.FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setHeatmapData", new object[] { collection.Layer.Id, index, settings.Radius, settings.Opacity, gradient });
    }

    internal static void SetHeatmapData(this Calvobex.GoogleMap.Features.Collections.HeatmapCollection collection, int index, System.Collections.Generic.List<Calvobex.GoogleMap.GeoData.WeightedLatLng> points)
    {
        string data = WeightedLatLngCodec.FormatPoints(0, points);
        ((Calvobex.GoogleMap.FeatureLayers.FeatureLayer)collection.Layer).Source.ExecuteStringAsync("setHeatmapData", new object[] { collection.Layer.Id, index, data });
        // The stored points are replaced only after the command is issued.
        collection.Heatmaps[index].WeightedLatLngCollection = points;
    }

    internal static void RemoveHeatmap(this Calvobex.GoogleMap.Features.Collections.HeatmapCollection collection, int index)
    {
        ((Calvobex.GoogleMap.FeatureLayers.FeatureLayer)collection.Layer).Source.ExecuteStringAsync("removeFeature", new object[] { collection.Layer.Id, index });
        // Removing shifts later entries down, so with three heatmaps, removing index 1 makes the
        // old index 2 become 1.
        collection.Heatmaps.RemoveAt(index);
    }

    internal static void ClearHeatmaps(this Calvobex.GoogleMap.Features.Collections.HeatmapCollection collection)
    {
        collection.Heatmaps.Clear();
        ((Calvobex.GoogleMap.FeatureLayers.FeatureLayer)collection.Layer).Source.ExecuteStringAsync("removeAllFeatures", new object[] { collection.Layer.Id });
    }
}
