using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using System;
using System.Threading.Tasks;

/// <summary>
/// Sends the cluster display settings of a char pin cluster collection to the map view
/// </summary>
internal static class CharPinClusterExtensions
{
    /// <summary>
    /// Sets a state flag for the cluster at the given index
    /// </summary>
    /// <param name="index">The index of the cluster</param>
    /// <param name="enabled">The state to send</param>
    internal static void NotifyCharClusterState(this ClusterableCharPinClusterCollection collection, int index, bool enabled)
    {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("evt_ClusterCol_SetClusterState", new object[] { collection.PinLayer.Id, index, enabled });
    }

    /// <summary>
    /// Async version
    /// </summary>
    internal static async Task<ClusterSizeOption> GetCharClusterSizeOptionAsync(this ClusterableCharPinClusterCollection collection, int index)
    {
        return (ClusterSizeOption)(await ((FeatureLayer)collection.PinLayer).Source.ExecuteIntAsync("evt_ClusterCol_SetIfDoesNotExistClusterSizeOption", new object[] { collection.PinLayer.Id, index }));
    }

    /// <summary>
    /// Set the console display back color for a cluster
    /// </summary>
    /// <param name="index">The index of the cluster's display back color</param>
    /// <param name="color">The color to use</param>
    internal static void NotifyCharClusterStyleUpdated(this ClusterableCharPinClusterCollection collection, int index, string color, int primaryValue, int secondaryValue)
    {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("evt_ClusterCol_SetClusterCustomBackColor", new object[] { collection.PinLayer.Id, index, color, primaryValue, secondaryValue });
    }

    /// <summary>
    /// Sets whether the cluster should be clickable
    /// </summary>
    internal static void NotifyCharClusterFlagChanged(this ClusterableCharPinClusterCollection collection, bool isClickable)
    {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("evt_ClusterCol_ClusterIsClickable", new object[] { collection.PinLayer.Id, isClickable });
    }

    /// <summary>
    /// Sets whether or not to display the text on "clusters".  Applies to all clusters in this layer
    /// </summary>
    /// <param name="showText">If true, text will be displayed on the clusters</param>
    internal static void NotifyCharClusterEnabledChanged(this ClusterableCharPinClusterCollection collection, bool showText)
    {
        ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync("evt_ClusterCol_SetShowClusterText", new object[] { collection.PinLayer.Id, showText });
    }

    /// <summary>
    /// Sends the cluster's display settings to the console
    /// </summary>
    internal static void PushCharClusterSizeOptionNames(this ClusterableCharPinClusterCollection collection)
    {
        Array clusterStates = Enum.GetValues(typeof(ClusterSizeOption));
        string[] colors = new string[clusterStates.Length];
        foreach (ClusterSizeOption state in clusterStates)
        {
            ClusterColorEntry color = new ClusterColorEntry
            {
                SizeOption = state,
                Color = collection.PinLayer.ClusterDisplaySettings.GetClusterColor(state)
            };
            colors[(int)state] = MarkerImageCache.GetSymbolImagePath(color);
        }

        if (collection.Count > 0)
        {
            ((FeatureLayer)collection.PinLayer).Source.ExecuteStringAsync(
                "evt_ClusterCol_SetClusterBackColorAndTextColor",
                new object[]
                {
                    collection.PinLayer.Id,
                    JsonHelper.SerializeJson<string[]>(colors).Replace("\n", "<br />"),
                    JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices)
                });
        }
    }
}
