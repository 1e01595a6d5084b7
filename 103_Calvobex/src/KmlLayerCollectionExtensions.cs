/*
 * Keeps the layer dictionary and the browser's window.kmlLayers object in step: each method first
 * changes current.Layers, then sends a matching script through the owner's ExecuteStringAsync
 * without awaiting it. Layer ids and source URLs pass through JsonConvert.ToString, so they reach
 * the script as quoted, escaped string literals.
 */
using Calvobex.GoogleMap.Kml;
using Calvobex.GoogleMap.Kml.Data;
using Newtonsoft.Json;
using System.Collections.Generic;

internal static class KmlLayerCollectionExtensions
{
    internal static KmlLayer AddLayer(this KmlLayerCollection current, string layerId, string src)
    {
        KmlLayer kmlLayer;

        // The new layer is built with its own default options, and those options are the values
        // sent to the script below.
        kmlLayer = new KmlLayer(current, layerId, src);
        current.Layers.Add(layerId, kmlLayer);
        // The doubled braces become the literal braces of the JavaScript options object, while the
        // single-brace placeholders take the argument values in order.
        _ = current.Owner.ExecuteStringAsync(
            "window.kmlLayers.addKml({0}, {1}, {{clickable: {2}, preserveViewport: {3}, screenOverlays: {4}, zIndex: {5}}});",
            new object[] { JsonConvert.ToString(layerId), JsonConvert.ToString(src), kmlLayer.Options.Clickable, kmlLayer.Options.PreserveViewport, kmlLayer.Options.ScreenOverlays, kmlLayer.Options.ZIndex }
            );
        return kmlLayer;
    }

    internal static KmlLayer AddLayer(this KmlLayerCollection current, string layerId, string src, KmlLayerOptions options)
    {
        KmlLayer kmlLayer;

        kmlLayer = new KmlLayer(current, layerId, src, options);
        // The layer is registered under the caller's options instance rather than a copy.
        current.Layers.Add(layerId, kmlLayer);
        _ = current.Owner.ExecuteStringAsync(
            "window.kmlLayers.addKml({0}, {1}, {{clickable: {2}, preserveViewport: {3}, screenOverlays: {4}, zIndex: {5}}});",
            new object[] { JsonConvert.ToString(layerId), JsonConvert.ToString(src), options.Clickable, options.PreserveViewport, options.ScreenOverlays, options.ZIndex }
            );
        return kmlLayer;
    }

    internal static void UpdateLayer(this KmlLayerCollection current, string layerId, string src)
    {
        KmlLayer kmlLayer;

        kmlLayer = current.Layers[layerId];
        // Status goes back to Unknown because the new source has not been loaded in the browser
        // yet.
        kmlLayer.Status = KmlLayerStatusOption.Unknown;
        kmlLayer.Url = src;
        _ = current.Owner.ExecuteStringAsync("window.kmlLayers.setSrc({0}, {1});", new object[] { JsonConvert.ToString(layerId), JsonConvert.ToString(src) });
    }

    internal static void RemoveLayer(this KmlLayerCollection current, string layerId)
    {
        // The local entry goes first, then the script drops the browser-side layer under the same
        // quoted id.
        current.Layers.Remove(layerId);
        _ = current.Owner.ExecuteStringAsync("window.kmlLayers.removeKml({0});", new object[] { JsonConvert.ToString(layerId) });
    }
}
