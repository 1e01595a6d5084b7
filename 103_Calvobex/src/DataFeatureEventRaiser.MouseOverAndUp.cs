/*
 * Turns mouse-over and mouse-up data from the map script into a feature through ToDataFeature and
 * searches Features for the first entry that matches it. Mouse-over reports the match to
 * LineDisplay and mouse-up to FillDisplay. Each call passes the matched feature, its index, and
 * pixel and geographic coordinates. AtStyleOptionsCheck reads local style options through the
 * script bridge.
 */
using Calvobex.GoogleMap.DataLayers;
using System.Threading.Tasks;

internal partial class DataFeatureEventRaiser
{
    internal void RaiseDataLayerFeatureMouseOverEvent(dynamic extendedGeometry, string id, dynamic properties,
        double x, double y, double lat, double lng)
    {
        dynamic feature = ToDataFeature(extendedGeometry, id, properties);

        // A null conversion result ends the handler without raising anything.
        if (feature == null)
        {
            return;
        }

        // Only the first match is reported, and a feature with no match raises nothing.
        for (int i = 0; i < Features.Count; i++)
        {
            if (Features[i].Matches(feature))
            {
                LineDisplay.Invoke(Features[i], i, x, y, lat, lng);
                return;
            }
        }
    }

    internal void RaiseDataLayerFeatureMouseUpEvent(dynamic extendedGeometry, string id, dynamic properties, double x, double y, double lat, double lng)
    {
        dynamic feature = ToDataFeature(extendedGeometry, id, properties);

        if (feature == null)
        {
            return;
        }

        // Same first-match search as mouse-over, but the result goes to FillDisplay.
        for (int i = 0; i < Features.Count; i++)
        {
            if (Features[i].Matches(feature))
            {
                FillDisplay.Invoke(Features[i], i, x, y, lat, lng);
                return;
            }
        }
    }

    private async Task<StyleOptions> AtStyleOptionsCheck()
    {
        string localStyleOptions = await Bridge.ExecuteScriptFunctionAsync("getLocalStyleOptions", null);
        StyleOptions styleOptions;

        // The script result "undefined" is treated as no stored options, and any other text is
        // deserialized as StyleOptions JSON.
        if (localStyleOptions != "undefined")
        {
            styleOptions = JsonHelper.DeserializeJson<StyleOptions>(localStyleOptions);
        }
        else
        {
            // Falls back to default options, so this branch never returns null.
            styleOptions = new StyleOptions();
        }

        return styleOptions;
    }
}
