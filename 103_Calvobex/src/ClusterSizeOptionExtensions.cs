/*
 * Formats the option's integer value with at least two digits, so 3 becomes "03".
 */
using Calvobex.GoogleMap.DisplaySettings.Clusters;

internal static class ClusterSizeOptionExtensions
{
    internal static string GetDisplayName(this ClusterSizeOption option)
    {
        var result = (int)option;
        return result.ToString("00");
    }
}
