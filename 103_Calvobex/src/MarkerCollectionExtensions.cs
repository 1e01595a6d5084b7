/*
 * Extension methods that keep a BallPinCollection's pins in step with its layer's source. Each
 * method first changes the pin at the given index in collection.Pins, then sends a command string
 * to the layer's source along with the layer id, that index and the new value. Because the local
 * change comes first, a failure there means no command is sent.
 */
using System.ComponentModel;
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

static class MarkerCollectionExtensions
{
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void NotifyMarkerDisplay(this BallPinCollection collection, int index) { var o = collection.Pins[index];
        // The pin's own display settings for its current DisplayMode take priority.
        var disp = o.GetDisplaySettings(o.DisplayMode);
        // If the pin has none, the layer's settings are used instead; the 'as' cast leaves disp
        // null when those settings are not BallPinDisplaySettings.
        if (disp == null)
            disp = collection.Layer.GetDisplaySettings(o.DisplayMode) as BallPinDisplaySettings;
        // Gets the drawable image path for the chosen settings and the pin's text from the cache.
        var text = MarkerImageCache.GetDrawableMarkerPath(disp, o.Text);
        // Sends the image path and the description, so both are refreshed together.
        collection.Layer.Source.ExecuteStringAsync("!jr.djm", new object[] { collection.Layer.Id, index, text, o.Description }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void RemoveMarker(this BallPinCollection collection, int index) { collection.Pins.RemoveAt(index);
        // Pins after the removed one move down one place; for example, removing index 2 of 5 turns
        // the old index 3 into 2.
        collection.Layer.Source.ExecuteStringAsync("!jr.djo", new object[] { collection.Layer.Id, index }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void SetMarkerZIndex(this BallPinCollection collection, int index, int value) { collection.Pins[index].ZIndex = value;
        // The same pattern follows here and below: the pin field is set, then the value is sent
        // under its own command string.
        collection.Layer.Source.ExecuteStringAsync("!jr.djq", new object[] { collection.Layer.Id, index, value }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void SetMarkerVisible(this BallPinCollection collection, int index, bool value) { collection.Pins[index].Visible = value;
        collection.Layer.Source.ExecuteStringAsync("!jr.djr", new object[] { collection.Layer.Id, index, value }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void SetMarkerClickable(this BallPinCollection collection, int index, bool value) { collection.Pins[index].Clickable = value;
        collection.Layer.Source.ExecuteStringAsync("!jr.djs", new object[] { collection.Layer.Id, index, value }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void SetMarkerDraggable(this BallPinCollection collection, int index, bool value) { collection.Pins[index].Draggable = value;
        collection.Layer.Source.ExecuteStringAsync("!jr.dju", new object[] { collection.Layer.Id, index, value }); }
    // Calvobex.GoogleMap.Features.Collections.MarkerCollections.BallPinCollection
    internal static void SetMarkerShowDescription(this BallPinCollection collection, int index, bool value) { collection.Pins[index].ShowDescription = value;
        collection.Layer.Source.ExecuteStringAsync("!jr.djv", new object[] { collection.Layer.Id, index, value }); }
}
