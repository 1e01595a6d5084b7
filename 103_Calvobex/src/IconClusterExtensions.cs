/*
 * Mirrors the pin-collection commands for icon cluster collections, addressing cluster.Layer and
 * sending different lookup command names. Only SyncIconClusterSizeOptions does local work: it maps
 * each size option's configured colour to a marker image path, then sends the paths and size
 * indices in one call.
 */
using System;
using System.Threading.Tasks;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;

internal static class IconClusterExtensions {
    /// <summary>
    /// This is fire-and-forget: the task from ExecuteStringAsync is dropped, so the caller does not
    /// wait for the flag to reach the source.
    /// </summary>
    internal static void SendIconClusterFlag(this ClusterableIconClusterCollection cluster, int detailLevel, bool v) {
        ((FeatureLayer)cluster.Layer).Source.ExecuteStringAsync(StringLookup.GetString("", 58914), new object[] { cluster.Layer.Id, detailLevel, v });
    }
    /// <summary>
    /// This is the only awaited call in the class, and its numeric reply is cast directly to the
    /// enum.
    /// </summary>
    internal static async Task<ClusterSizeOption> GetIconSizeOptionAsync(this ClusterableIconClusterCollection cluster, int detailLevel) {
        int sizeOption = await ((FeatureLayer)cluster.Layer).Source.ExecuteIntAsync(StringLookup.GetString("", 59017), new object[] { cluster.Layer.Id, detailLevel });
        return (ClusterSizeOption)sizeOption;
    }
    /// <summary>
    /// The five arguments are layer id, detail level, colour string, opacity and modifier, passed
    /// through unchanged.
    /// </summary>
    internal static void SendIconClusterDisplay(this ClusterableIconClusterCollection cluster, int detailLevel, string color, int opacity, int modifier) {
        ((FeatureLayer)cluster.Layer).Source.ExecuteStringAsync(StringLookup.GetString("", 61535), new object[] { cluster.Layer.Id, detailLevel, color, opacity, modifier });
    }
    internal static void SendIconClusterVisibility(this ClusterableIconClusterCollection cluster, bool v) {
        ((FeatureLayer)cluster.Layer).Source.ExecuteStringAsync(StringLookup.GetString("", 63644), new object[] { cluster.Layer.Id, v });
    }
    internal static void SendIconClusterEnabled(this ClusterableIconClusterCollection cluster, bool v) {
        ((FeatureLayer)cluster.Layer).Source.ExecuteStringAsync(StringLookup.GetString("", 63117), new object[] { cluster.Layer.Id, v });
    }
    internal static void SyncIconClusterSizeOptions(this ClusterableIconClusterCollection cluster) {
        var clusterSizeOptions = Enum.GetValues(typeof(ClusterSizeOption));
        var data = new string[clusterSizeOptions.Length];
        foreach (var obj in clusterSizeOptions) {
            var clusterSizeOption = (ClusterSizeOption)obj;
            var color = new ClusterColorEntry {
                SizeOption = clusterSizeOption,
                Color = cluster.Layer.ClusterDisplaySettings.GetClusterColor(clusterSizeOption)
            };
            // The array is indexed by enum value, so the size options need contiguous values
            // starting at zero for every slot to be filled.
            data[(int)clusterSizeOption] = MarkerImageCache.GetSymbolImagePath(color);
        }
        // When Count is zero the image paths are computed and then discarded. The serialized paths
        // go through a text replacement whose strings both come from the lookup.
        if (cluster.Count > 0) {
            ((FeatureLayer)cluster.Layer).Source.ExecuteStringAsync(StringLookup.GetString("", 60970), new object[] { cluster.Layer.Id, JsonHelper.SerializeJson<string[]>(data).Replace(StringLookup.GetString("", 60433), StringLookup.GetString("", 59810)), JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices) });
        }
    }
}
