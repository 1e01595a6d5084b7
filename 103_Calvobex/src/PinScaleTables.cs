/*
 * Returns per-size pin values from a table with one row per MarkerSizeOption integer value and
 * columns for scale, opacity, offset and level. BubblePinDisplaySettings.Draw reads the scale as
 * the inner circle radius and the opacity as the border width.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;

internal static class PinScaleTables
{
    private const int ScaleColumn = 0;
    private const int OpacityColumn = 1;
    private const int OffsetColumn = 2;
    private const int LevelColumn = 3;
    private static readonly double[,] pinTable;

    private static int GetRow(MarkerSizeOption option)
    {
        return (int)option;
    }

    internal static double GetPinScale(MarkerSizeOption option)
    {
        return pinTable[GetRow(option), ScaleColumn];
    }

    internal static double GetPinOpacity(MarkerSizeOption option)
    {
        return pinTable[GetRow(option), OpacityColumn];
    }

    internal static double GetPinOffset(MarkerSizeOption option)
    {
        return pinTable[GetRow(option), OffsetColumn];
    }

    internal static int GetPinLevel(MarkerSizeOption option)
    {
        // The stored double is cast to int, truncating toward zero, so 2.9 becomes 2.
        return (int)pinTable[GetRow(option), LevelColumn];
    }
}
