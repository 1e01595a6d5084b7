/*
 * Sends cluster settings for a pin collection's layer to that layer's source as commands named by
 * lookup, with the layer id always first. The setters start their command without awaiting it. The
 * getter awaits an integer reply. SyncClusterSizeOptions sends one image path per size option
 * along with the size index table.
 */
using System;
using System.Threading.Tasks;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;

internal static class ClusterPinExtensions {
    /// <summary>
    /// The arguments go in the order layer id, detail level, flag; the method returns before the
    /// source replies.
    /// </summary>
    internal static void SendClusterFlag(this ClusterableFoamPinClusterCollection cluster, int detailLevel, bool v) {
        ((FeatureLayer)cluster.PinLayer).Source.ExecuteStringAsync(StringLookup.GetString("", 61168), new object[] { cluster.PinLayer.Id, detailLevel, v });
    }
    /// <summary>
    /// The reply is cast to ClusterSizeOption without a range check, so an out-of-range integer
    /// becomes an undefined enum value instead of an error.
    /// </summary>
    internal static async Task<ClusterSizeOption> GetClusterSizeOptionAsync(this ClusterableFoamPinClusterCollection cluster, int detailLevel) {
        int sizeOption = await ((FeatureLayer)cluster.PinLayer).Source.ExecuteIntAsync(StringLookup.GetString("", 59697), new object[] { cluster.PinLayer.Id, detailLevel });
        return (ClusterSizeOption)sizeOption;
    }
    internal static void SendClusterDisplay(this ClusterableFoamPinClusterCollection cluster, int detailLevel, string color, int opacity, int modifier) {
        ((FeatureLayer)cluster.PinLayer).Source.ExecuteStringAsync(StringLookup.GetString("", 57811), new object[] { cluster.PinLayer.Id, detailLevel, color, opacity, modifier });
    }
    internal static void SendClusterVisibility(this ClusterableFoamPinClusterCollection cluster, bool v) {
        ((FeatureLayer)cluster.PinLayer).Source.ExecuteStringAsync(StringLookup.GetString("", 62815), new object[] { cluster.PinLayer.Id, v });
    }
    internal static void SendClusterEnabled(this ClusterableFoamPinClusterCollection cluster, bool v) {
        ((FeatureLayer)cluster.PinLayer).Source.ExecuteStringAsync(StringLookup.GetString("", 58118), new object[] { cluster.PinLayer.Id, v });
    }
    internal static void SyncClusterSizeOptions(this ClusterableFoamPinClusterCollection cluster) {
        var clusterSizeOptions = Enum.GetValues(typeof(ClusterSizeOption));
        var data = new string[clusterSizeOptions.Length];
        foreach (var obj in clusterSizeOptions) {
            var clusterSizeOption = (ClusterSizeOption)obj;
            var color = new ClusterColorEntry {
                SizeOption = clusterSizeOption,
                Color = cluster.PinLayer.ClusterDisplaySettings.GetClusterColor(clusterSizeOption)
            };
            // The slot is the enum's numeric value, so the values must be exactly 0 to Length-1.
            // With values 0, 1 and 2, each of three slots is filled once; a gap would throw
            // IndexOutOfRangeException.
            data[(int)clusterSizeOption] = MarkerImageCache.GetSymbolImagePath(color);
        }
        // An empty collection sends nothing even though its paths were built. Each '#' in the
        // serialized array is replaced with a fixed token first.
        if (cluster.Count > 0) {
            ((FeatureLayer)cluster.PinLayer).Source.ExecuteStringAsync(StringLookup.GetString("", 59046), new object[] { cluster.PinLayer.Id, JsonHelper.SerializeJson<string[]>(data).Replace("#", "FoamyDownloadLLC"), JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices) });
        }
    }
}
