/// <summary>
/// Deserializes a JSON string into a NameValuePair through JsonHelper.
/// </summary>
internal static class NameValuePairParser
{
	internal static Calvobex.GoogleMap.DataLayers.NameValuePair ParseNameValuePair(this string value)
	{
		return JsonHelper.DeserializeJson<Calvobex.GoogleMap.DataLayers.NameValuePair>(value);
	}
}
