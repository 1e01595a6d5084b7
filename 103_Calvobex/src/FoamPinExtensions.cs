/*
 * Extension methods that keep a pin collection's local marker list and the map's script side in
 * step. Each method first changes the marker in Markers, then sends a named command through the
 * layer source's ExecuteStringAsync, passing the layer id and the marker's index. The returned
 * value is neither awaited nor kept. Sending a pin first works out its display settings and a
 * drawable marker path from them.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

static class FoamPinExtensions
{
    /// <summary>
    /// pIndex must be a valid position in Markers, and that same index names the pin in the command
    /// sent.
    /// </summary>
    internal static void SendPinInfo(this FoamPinCollection pCollection, int pIndex)
    {
        FoamPin lFeature = pCollection.Markers[pIndex];
        FoamPinDisplaySettings lDisplaySettings = lFeature.GetDisplaySettings(lFeature.DisplayMode);

        // The pin's own settings for its display mode take priority; the layer's settings for that
        // mode are used only when the pin has none. The as-cast gives null if the layer's object
        // is another settings type.
        if (lDisplaySettings == null)
            lDisplaySettings = pCollection.Layer.GetDisplaySettings(lFeature.DisplayMode) as FoamPinDisplaySettings;

        // The label sent is a marker path built from the settings and the pin text, not the raw
        // text.
        string llabel = MarkerImageCache.GetDrawableMarkerPath(lDisplaySettings, lFeature.Text);

        pCollection.Layer.Source.ExecuteStringAsync("pointscollection.add", new object[] { pCollection.Layer.Id, pIndex, llabel, lFeature.Description });
    }
    internal static void SetPinInspectable(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        // Each setter follows the same order: update the local marker, then send the layer id,
        // index and new value.
        pCollection.Markers[pIndex].Inspectable = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinClickable(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        pCollection.Markers[pIndex].Clickable = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinDoubleClickable(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        pCollection.Markers[pIndex].DoubleClickable = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinVisible(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        pCollection.Markers[pIndex].Visible = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinDraggable(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        pCollection.Markers[pIndex].Draggable = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinShowDescription(this FoamPinCollection pCollection, int pIndex, bool pValue)
    {
        pCollection.Markers[pIndex].ShowDescription = pValue;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pValue });
    }
    internal static void SetPinPosition(this FoamPinCollection pCollection, int pIndex, double pLat, double pLng)
    {
        // Latitude and longitude are stored and sent together in one command.
        pCollection.Markers[pIndex].Lat = pLat; pCollection.Markers[pIndex].Lng = pLng;
        pCollection.Layer.Source.ExecuteStringAsync("featurecollection.set", new object[] { pCollection.Layer.Id, pIndex, pLat, pLng });
    }

    internal static void ClearPins(this FoamPinCollection pCollection)
    {
        // After this, any index held from before the clear is out of range for Markers.
        pCollection.Markers.Clear();
        pCollection.Layer.Source.ExecuteStringAsync("pointcollection.clear", new object[] { pCollection.Layer.Id });
    }
}
