/*
 * Keeps a layer's icon markers in step between a local Icons list and a script run through the
 * layer's connection source. Each method casts the collection's layer to FeatureLayer to reach its
 * Source, fills a parameter array headed by the layer Id, and passes it with a script to
 * ExecuteStringAsync. Methods that change the list apply the change locally only after that script
 * call. Every method except AddMarker and ClearMarkers names a marker by list index, so both sides
 * must keep icons in the same order.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.MarkerCollections;
using Calvobex.GoogleMap.Features.Markers;

internal static class IconCollectionExtensions
{
	/// <summary>
	/// Sends the new icon's position, image path, description and the layer's flags and z-index,
	/// then appends the icon, so its index is the old count.
	/// </summary>
	internal static void AddMarker(this IconCollection collection, Icon icon)
	{
		// The icon's own settings for its display mode win; the layer's settings are used only
		// when the icon has none, and the 'as' cast leaves null if the layer's settings are not
		// IconDisplaySettings.
		IconDisplaySettings iconDisplaySettings = icon.GetDisplaySettings(icon.DisplayMode);
		if (iconDisplaySettings == null)
		{
			iconDisplaySettings = collection.Layer.GetDisplaySettings(icon.DisplayMode) as IconDisplaySettings;
		}
		string imagePath = MarkerImageCache.GetIconMarkerPath(iconDisplaySettings, icon.Text);
		// The explicit cast throws InvalidCastException when the layer is some other non-null
		// type.
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("MCMjVU5VOjolZy5XdSU2VjU0ITE0ZiU4fXB+InEhZi8kVDc=", 60619);
		object[] parameters = new object[ValueProvider.hyq(31)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = icon.Lat;
		parameters[ValueProvider.hyq(3)] = icon.Lng;
		parameters[ValueProvider.hyq(5)] = imagePath;
		parameters[ValueProvider.hyq(4)] = icon.Description;
		// Interaction and visibility flags come from the layer, not the icon, so a new marker
		// starts with the layer's values.
		parameters[ValueProvider.hyq(13)] = collection.Layer.ShowDescription;
		parameters[ValueProvider.hyq(12)] = collection.Layer.Inspectable;
		parameters[ValueProvider.hyq(15)] = collection.Layer.Clickable;
		parameters[ValueProvider.hyq(28)] = collection.Layer.DoubleClickable;
		parameters[ValueProvider.hyq(29)] = collection.Layer.Visible;
		parameters[ValueProvider.hyq(30)] = collection.Layer.ZIndex;
		parameters[ValueProvider.hyq(23)] = collection.Layer.Draggable;
		source.ExecuteStringAsync(script, parameters);
		// Appending last keeps the local index equal to the position the script was given.
		collection.Icons.Add(icon);
	}

	/// <summary>
	/// Changes nothing locally; it re-reads the icon's current text, display mode and description,
	/// so callers change those on the icon first and then call this.
	/// </summary>
	internal static void UpdateMarkerLabel(this IconCollection collection, int index)
	{
		Icon icon = collection.Icons[index];
		IconDisplaySettings iconDisplaySettings = icon.GetDisplaySettings(icon.DisplayMode);
		if (iconDisplaySettings == null)
		{
			iconDisplaySettings = collection.Layer.GetDisplaySettings(icon.DisplayMode) as IconDisplaySettings;
		}
		string imagePath = MarkerImageCache.GetIconMarkerPath(iconDisplaySettings, icon.Text);
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("{<zr<U5oLH{e,r]j*=sTf`0^wPMd7cAk(m,y-BE@P`Xz5y%UPjn!;Arz!OnB:PpSe'`5r-VS}>M|2M", 63306);
		object[] parameters = new object[ValueProvider.hyq(4)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = index;
		parameters[ValueProvider.hyq(3)] = imagePath;
		parameters[ValueProvider.hyq(5)] = icon.Description;
		source.ExecuteStringAsync(script, parameters);
	}

	/// <summary>
	/// The setters send the value for one index, then copy it onto the local icon, so both sides
	/// report the same flag afterwards.
	/// </summary>
	internal static void SetMarkerInspectable(this IconCollection collection, int index, bool value)
	{
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("", 60459);
		object[] parameters = new object[ValueProvider.hyq(5)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = index;
		parameters[ValueProvider.hyq(3)] = value;
		source.ExecuteStringAsync(script, parameters);
		collection.Icons[index].Inspectable = value;
	}

	internal static void SetMarkerClickable(this IconCollection collection, int index, bool value)
	{
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("", 63180);
		object[] parameters = new object[ValueProvider.hyq(5)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = index;
		parameters[ValueProvider.hyq(3)] = value;
		source.ExecuteStringAsync(script, parameters);
		collection.Icons[index].Clickable = value;
	}

	internal static void SetMarkerShowDescription(this IconCollection collection, int index, bool value)
	{
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy(")rR&#CHe[<K$gM2e8#dCRDuL%JvY1n$CE4uFU6", 57649);
		object[] parameters = new object[ValueProvider.hyq(5)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = index;
		parameters[ValueProvider.hyq(3)] = value;
		source.ExecuteStringAsync(script, parameters);
		collection.Icons[index].ShowDescription = value;
	}

	/// <summary>
	/// After RemoveAt, each later icon's index drops by one, so indices held from before the
	/// removal point one icon further on.
	/// </summary>
	internal static void RemoveMarker(this IconCollection collection, int index)
	{
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("", 59033);
		object[] parameters = new object[ValueProvider.hyq(3)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		parameters[ValueProvider.hyq(0)] = index;
		source.ExecuteStringAsync(script, parameters);
		collection.Icons.RemoveAt(index);
	}

	/// <summary>
	/// Only the layer Id is sent; every icon is then dropped from the local list.
	/// </summary>
	internal static void ClearMarkers(this IconCollection collection)
	{
		ConnectivityMonitorBase source = ((FeatureLayer)collection.Layer).Source;
		string script = StringLookup.hyy("", 57454);
		object[] parameters = new object[ValueProvider.hyq(0)];
		parameters[ValueProvider.hyq(1)] = collection.Layer.Id;
		source.ExecuteStringAsync(script, parameters);
		collection.Icons.Clear();
	}
}
