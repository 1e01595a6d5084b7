using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using System;
using System.Threading.Tasks;

/// <summary>
/// Sends the cluster display settings of a dot pin cluster collection to the map view
/// </summary>
internal static class DotPinClusterExtensions
{
    /// <summary>
    /// Sets a state flag for the cluster at the given index
    /// </summary>
    /// <param name="index">The index of the cluster</param>
    /// <param name="enabled">The state to send</param>
    internal static void NotifyDotClusterState(this ClusterableDotPinClusterCollection collection, int index, bool enabled)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("evt_ClusterCol_SetClusterState", new object[] { collection.Layer.Id, index, enabled });
    }

    /// <summary>
    /// Async version
    /// </summary>
    internal static async Task<ClusterSizeOption> GetDotClusterSizeOptionAsync(this ClusterableDotPinClusterCollection collection, int index)
    {
        return (ClusterSizeOption)(await ((FeatureLayer)collection.Layer).Source.ExecuteIntAsync("evt_ClusterCol_SetIfDoesNotExistClusterSizeOption", new object[] { collection.Layer.Id, index }));
    }

    /// <summary>
    /// Set the console display back color for a cluster
    /// </summary>
    /// <param name="index">The index of the cluster's display back color</param>
    /// <param name="color">The color to use</param>
    internal static void NotifyDotClusterStyleUpdated(this ClusterableDotPinClusterCollection collection, int index, string color, int primaryValue, int secondaryValue)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("evt_ClusterCol_SetClusterCustomBackColor", new object[] { collection.Layer.Id, index, color, primaryValue, secondaryValue });
    }

    /// <summary>
    /// Sets whether the cluster should be clickable
    /// </summary>
    internal static void NotifyDotClusterFlagChanged(this ClusterableDotPinClusterCollection collection, bool isClickable)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("evt_ClusterCol_ClusterIsClickable", new object[] { collection.Layer.Id, isClickable });
    }

    /// <summary>
    /// Sets whether or not to display the text on "clusters".  Applies to all clusters in this layer
    /// </summary>
    /// <param name="showText">If true, text will be displayed on the clusters</param>
    internal static void NotifyDotClusterEnabledChanged(this ClusterableDotPinClusterCollection collection, bool showText)
    {
        ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync("evt_ClusterCol_SetShowClusterText", new object[] { collection.Layer.Id, showText });
    }

    /// <summary>
    /// Sends the cluster's display settings to the console
    /// </summary>
    internal static void PushDotClusterSizeOptionNames(this ClusterableDotPinClusterCollection collection)
    {
        Array clusterStates = Enum.GetValues(typeof(ClusterSizeOption));
        string[] colors = new string[clusterStates.Length];
        foreach (ClusterSizeOption state in clusterStates)
        {
            ClusterColorEntry color = new ClusterColorEntry
            {
                SizeOption = state,
                Color = collection.Layer.ClusterDisplaySettings.GetClusterColor(state)
            };
            colors[(int)state] = MarkerImageCache.GetSymbolImagePath(color);
        }

        if (collection.Count > 0)
        {
            ((FeatureLayer)collection.Layer).Source.ExecuteStringAsync(
                "evt_ClusterCol_SetClusterBackColorAndTextColor",
                new object[]
                {
                    collection.Layer.Id,
                    JsonHelper.SerializeJson<string[]>(colors).Replace("\n", "<br />"),
                    JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices)
                });
        }
    }
}
