/*
 * Maps a cluster size option to a row of an object table, using the option's integer value as the
 * row index, and GetSizeFactor reads column 0 of that row.
 */
using Calvobex.GoogleMap.DisplaySettings;
using Calvobex.GoogleMap.DisplaySettings.Clusters;

internal static partial class ClusterSizeLookup
{
    private const int minSize = 0;
    private const int middleSize = 1;

    internal static readonly int[] SizeIndices;

    private static readonly object[,] optionAndSizeMapping;

    internal static CalvobexColor DefaultColor;

    private static int ToInt(ClusterSizeOption item)
    {
        return (int)item;
    }

    internal static double GetSizeFactor(ClusterSizeOption clusterSizeOption)
    {
        // The cell must hold a boxed double, because unboxing any other type throws
        // InvalidCastException.
        return (double)optionAndSizeMapping[ToInt(clusterSizeOption), 0];
    }
}
