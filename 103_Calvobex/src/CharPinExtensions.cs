/*
 * Extension methods that change one setting of a single pin in a CharPinCollection, first on the
 * local Pins entry at runtimeIndex and then by sending the collection's layer Id, that index and
 * the new value through the layer's Source with ExecuteStringAsync. Every method keeps this order,
 * so the in-memory pin is updated before anything is sent.
 */
using Calvobex.GoogleMap.Events;
using Calvobex.GoogleMap.ExtensionMethods;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.FeatureLayers.FeatureCollectionLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections.Events;
using Calvobex.GoogleMap.Features.Objects.OverlayFeatures;

internal static class CharPinExtensions
{
    internal static void SetClickable(this CharPinCollection CharPinCollection, int runtimeIndex, bool clickable)
    {
        CharPinCollection.Pins[runtimeIndex].Clickable = clickable;
        // The cast throws InvalidCastException when Layer is not a FeatureLayer; the pin has
        // already been changed by then, so the local value and the sent value can differ.
        ConnectivityMonitorBase source = ((FeatureLayer)CharPinCollection.Layer).Source;
        // Arguments go as layer Id, then pin index, then value, so the receiver can locate the
        // pin.
        source.ExecuteStringAsync("", new object[] { CharPinCollection.Layer.Id, runtimeIndex, clickable });
    }

    internal static void SetDoubleClickable(this CharPinCollection CharPinCollection, int runtimeIndex, bool clickable)
    {
        CharPinCollection.Pins[runtimeIndex].DoubleClickable = clickable;
        ConnectivityMonitorBase source = ((FeatureLayer)CharPinCollection.Layer).Source;
        source.ExecuteStringAsync("", new object[] { CharPinCollection.Layer.Id, runtimeIndex, clickable });
    }

    internal static void SetZIndex(this CharPinCollection CharPinCollection, int runtimeIndex, int zIndex)
    {
        CharPinCollection.Pins[runtimeIndex].ZIndex = zIndex;
        ConnectivityMonitorBase source = ((FeatureLayer)CharPinCollection.Layer).Source;
        source.ExecuteStringAsync("", new object[] { CharPinCollection.Layer.Id, runtimeIndex, zIndex });
    }

    internal static void SetShowDescription(this CharPinCollection CharPinCollection, int runtimeIndex, bool showDescription)
    {
        CharPinCollection.Pins[runtimeIndex].ShowDescription = showDescription;
        ConnectivityMonitorBase source = ((FeatureLayer)CharPinCollection.Layer).Source;
        source.ExecuteStringAsync("", new object[] { CharPinCollection.Layer.Id, runtimeIndex, showDescription });
    }

    internal static void SetPosition(this CharPinCollection CharPinCollection, int runtimeIndex, double lat, double lng)
    {
        CharPinCollection.Pins[runtimeIndex].Lat = lat;
        CharPinCollection.Pins[runtimeIndex].Lng = lng;
        ConnectivityMonitorBase source = ((FeatureLayer)CharPinCollection.Layer).Source;
        // Latitude and longitude travel as two separate arguments, giving four values here instead
        // of three.
        source.ExecuteStringAsync("", new object[] { CharPinCollection.Layer.Id, runtimeIndex, lat, lng });
    }
}
