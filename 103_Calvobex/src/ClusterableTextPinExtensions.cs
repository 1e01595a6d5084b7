using System;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using Calvobex.GoogleMap.DisplaySettings.Clusters;
using System.Threading.Tasks;

/// <summary>
/// <see cref="ClusterableTextPinClusterCollection"/> extension
/// </summary>
internal static class ClusterableTextPinExtensions
{
    /// <summary>
    /// Gets the cluster size option for the specified value from the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    /// <param name="numCharsInt">The value passed to the map script.</param>
    /// <returns>The cluster size option returned by the map script.</returns>
    internal static async Task<ClusterSizeOption> GetClusterSize(this ClusterableTextPinClusterCollection p, int numCharsInt) =>
        (ClusterSizeOption)(int)await ((FeatureLayer)p.Layer).Source.ExecuteIntAsync("getClusterSize", new object[] {
            p.Layer.Id,
            numCharsInt});
    /// <summary>
    /// Sends a flag for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    /// <param name="isEmphasized">The flag value.</param>
    internal static void SendTextClusterFlag(this ClusterableTextPinClusterCollection p, bool isEmphasized) =>
           ((FeatureLayer)p.Layer).Source.ExecuteStringAsync("emphasizeOn", new object[] {
               p.Layer.Id,
               isEmphasized });

    /// <summary>
    /// Sends a toggle for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    /// <param name="isMouseOvered">The toggle value.</param>
    internal static void SendTextClusterToggle(this ClusterableTextPinClusterCollection p, bool isMouseOvered) =>
           ((FeatureLayer)p.Layer).Source.ExecuteStringAsync("mouseOverOn", new object[] {
               p.Layer.Id,
               isMouseOvered });

    /// <summary>
    /// Sends a cluster size option and a flag for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    /// <param name="clusterSizeOption">The cluster size option.</param>
    /// <param name="isEmphasized">The flag value.</param>
    internal static void SendTextClusterSizeAndFlag(this ClusterableTextPinClusterCollection p, int clusterSizeOption, bool isEmphasized) =>
           ((FeatureLayer)p.Layer).Source.ExecuteStringAsync("setRendering", new object[] {
               p.Layer.Id,
               clusterSizeOption,
               isEmphasized });

    /// <summary>
    /// Sends a style change for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    /// <param name="clusterSizeOption">The cluster size option.</param>
    /// <param name="clusterSizeTextPinColor">The text value.</param>
    /// <param name="textPinCountCharColor">The first integer value.</param>
    /// <param name="textPinHaloColor">The second integer value.</param>
    internal static void SendTextClusterStyleChange(this ClusterableTextPinClusterCollection p, int clusterSizeOption, string clusterSizeTextPinColor, int textPinCountCharColor, int textPinHaloColor) =>
           ((FeatureLayer)p.Layer).Source.ExecuteStringAsync("setRendering", new object[] {
               p.Layer.Id,
               clusterSizeOption,
               clusterSizeTextPinColor,
               textPinCountCharColor,
               textPinHaloColor });

    /// <summary>
    /// Sends the symbol image of each cluster size option and the size indices to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableTextPinClusterCollection"/> instance.</param>
    internal static void SendTextClusterColorTable(this ClusterableTextPinClusterCollection p)
    {
        var clusterSizeOptions = (Enum.GetValues(typeof(ClusterSizeOption)));
        string[] clusterTextPinColors = new string[clusterSizeOptions.Length];
        foreach (ClusterSizeOption clusterSizeOption in clusterSizeOptions)
        {
            var colorEntry = new ClusterColorEntry { SizeOption = clusterSizeOption, Color = p.Layer.ClusterDisplaySettings.GetClusterColor(clusterSizeOption) };
            clusterTextPinColors[(int)clusterSizeOption] = MarkerImageCache.GetSymbolImagePath(colorEntry);
        }
        if (p.Count > 0) ((FeatureLayer)p.Layer).Source.ExecuteStringAsync("setRendering", new object[] {
            p.Layer.Id,
            JsonHelper.SerializeJson<string[]>(clusterTextPinColors).Replace("\"", "'"),
            JsonHelper.SerializeJson<int[]>(ClusterSizeLookup.SizeIndices)});
    }
}
