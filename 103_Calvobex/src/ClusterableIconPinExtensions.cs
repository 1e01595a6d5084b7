using Calvobex.GoogleMap.DisplaySettings.Clusters;
using Calvobex.GoogleMap.FeatureLayers;
using Calvobex.GoogleMap.Features.Collections.ClusterCollections;
using System.Threading.Tasks;

/// <summary>
/// <see cref="ClusterableIconPinClusterCollection"/> extension
/// </summary>
internal static class ClusterableIconPinExtensions
{
    /// <summary>
    /// Gets the cluster size option for the specified value from the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableIconPinClusterCollection"/> instance.</param>
    /// <param name="numCharsInt">The value passed to the map script.</param>
    /// <returns>The cluster size option returned by the map script.</returns>
    internal static async Task<ClusterSizeOption> GetClusterSizeAsync(this ClusterableIconPinClusterCollection p, int numCharsInt) =>
        (ClusterSizeOption)(int)await ((FeatureLayer)p.PinLayer).Source.ExecuteIntAsync("getClusterSize", new object[] {
            p.PinLayer.Id,
            numCharsInt });
    /// <summary>
    /// Sends a flag for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableIconPinClusterCollection"/> instance.</param>
    /// <param name="isEmphasized">The flag value.</param>
    internal static void SendIconClusterFlag(this ClusterableIconPinClusterCollection p, bool isEmphasized) =>
           ((FeatureLayer)p.PinLayer).Source.ExecuteStringAsync("emphasizeOn", new object[] {
               p.PinLayer.Id,
               isEmphasized });
    /// <summary>
    /// Sends a toggle for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableIconPinClusterCollection"/> instance.</param>
    /// <param name="isMouseOvered">The toggle value.</param>
    internal static void SendIconClusterToggle(this ClusterableIconPinClusterCollection p, bool isMouseOvered) =>
           ((FeatureLayer)p.PinLayer).Source.ExecuteStringAsync("mouseOverOn", new object[] {
               p.PinLayer.Id,
               isMouseOvered });
    /// <summary>
    /// Sends a style change for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableIconPinClusterCollection"/> instance.</param>
    /// <param name="clusterSizeOption">The cluster size option.</param>
    /// <param name="clusterSizeTextPinColor">The text value.</param>
    /// <param name="textPinCountCharColor">The first integer value.</param>
    /// <param name="textPinHaloColor">The second integer value.</param>
    internal static void SendIconClusterStyleChange(this ClusterableIconPinClusterCollection p, int clusterSizeOption, string clusterSizeTextPinColor, int textPinCountCharColor, int textPinHaloColor) =>
           ((FeatureLayer)p.PinLayer).Source.ExecuteStringAsync("setRendering", new object[] {
               p.PinLayer.Id,
               clusterSizeOption,
               clusterSizeTextPinColor,
               textPinCountCharColor,
               textPinHaloColor });
    /// <summary>
    /// Sends a cluster size option and a flag for the specified collection to the map script.
    /// </summary>
    /// <param name="p">The <see cref="ClusterableIconPinClusterCollection"/> instance.</param>
    /// <param name="clusterSizeOption">The cluster size option.</param>
    /// <param name="isEmphasized">The flag value.</param>
    internal static void SendIconClusterSizeAndFlag(this ClusterableIconPinClusterCollection p, int clusterSizeOption, bool isEmphasized) =>
           ((FeatureLayer)p.PinLayer).Source.ExecuteStringAsync("setRendering", new object[] {
               p.PinLayer.Id,
               clusterSizeOption,
               isEmphasized });
}
