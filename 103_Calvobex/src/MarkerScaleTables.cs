/*
 * Returns per-size marker values from a table whose row is a MarkerSizeOption's integer value and
 * whose column is chosen by the named constants.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;

internal static class MarkerScaleTables
{
    private const int ScaleColumn = 0;
    private const int OpacityColumn = 1;
    private const int SizeColumn = 2;
    private static readonly double[,] markerTable;

    private static int GetRow(MarkerSizeOption option)
    {
        // An option outside the table's rows makes the lookup throw IndexOutOfRangeException.
        return (int)option;
    }

    internal static double GetMarkerScale(MarkerSizeOption option)
    {
        return markerTable[GetRow(option), ScaleColumn];
    }

    internal static double GetMarkerOpacity(MarkerSizeOption option)
    {
        return markerTable[GetRow(option), OpacityColumn];
    }
}
