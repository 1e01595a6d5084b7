/*
 * Extension helpers for KML layer options and layers: checking and copying options, pushing a
 * layer's current options to its browser-side layer, and reading that layer's metadata back. The
 * scripts look up window.kmlLayers.kml by the quoted layer id and skip the work when that entry
 * has no layer object.
 */
using Calvobex.GoogleMap.Kml;
using Calvobex.GoogleMap.Kml.Data;
using Newtonsoft.Json;
using System;
using System.Threading.Tasks;

internal static class KmlLayerHelpers
{
    internal static void Validate(this KmlLayerOptions current)
    {
        bool isThrow;

        // ZIndex is the only value checked: -1 throws, while 0 passes.
        isThrow = current.ZIndex < 0;
        if (!isThrow) return;

        throw new Exception("The argument is out of range. (Argument = 'KmlLayerOptions')");
    }

    internal static void CopyFrom(this KmlLayerOptions current, KmlLayerOptions options)
    {
        bool isCondition;

        // A null source leaves the current options untouched.
        isCondition = options is null;
        if (isCondition) return;

        current.Clickable = options.Clickable;
        current.ScreenOverlays = options.ScreenOverlays;
        current.PreserveViewport = options.PreserveViewport;
        current.ZIndex = options.ZIndex;
    }

    internal static KmlLayerOptions Clone(this KmlLayerOptions current)
    {
        KmlLayerOptions options;

        // The copy is made through the copy constructor taking the current options.
        options = new KmlLayerOptions(current);

        return options;
    }

    internal static void NotifyLayerChanged(this KmlLayer current)
    {
        // The result is discarded and not awaited; three options are set by name, and the z-index
        // goes through setZIndex.
        _ = current.Collection.Owner.ExecuteStringAsync(
            "const kmlLayer = window.kmlLayers.kml[{0}].layer;if(kmlLayer){{kmlLayer.set('clickable', {1});kmlLayer.set('preserveViewport', {2});kmlLayer.set('screenOverlays', {3});kmlLayer.setZIndex({4});}}",
            new object[] { JsonConvert.ToString(current.LayerId), current.Options.Clickable, current.Options.PreserveViewport, current.Options.ScreenOverlays, current.Options.ZIndex }
            );
    }

    internal static async Task<KmlLayerMetadata> GetMetadata(this KmlLayer current)
    {
        KmlLayerMetadata metadata;
        string text;

        // This call is awaited, and the script yields the metadata as a JSON string, or an empty
        // string when no layer exists.
        text = await current.Collection.Owner.ExecuteStringAsync(
            "const kmlLayer = window.kmlLayers.kml[{0}].layer;if(kmlLayer){{return JSON.stringify(kmlLayer.getMetadata());}}return '';",
            new object[] { JsonConvert.ToString(current.LayerId) }
            );
        // The returned text is read as a JSON string literal to recover the raw metadata JSON,
        // which is then parsed into the metadata type.
        text = JsonConvert.DeserializeObject<string>(text);
        metadata = JsonHelper.DeserializeJson<KmlLayerMetadata>(text);

        return metadata;
    }
}
