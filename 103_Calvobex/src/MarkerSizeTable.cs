/*
 * Looks up per-size marker values (radius, icon scale, pixel width and image path) in a table
 * whose rows are indexed by the integer value of MarkerSizeOption.
 */
using Calvobex.GoogleMap.DisplaySettings.Markers;

internal static class MarkerSizeTable
{
    private const int RadiusColumn = 0;
    private const int IconScaleColumn = 1;
    private const int WidthColumn = 2;
    private const int FileColumn = 3;

    /// <summary>
    /// Row position must equal the enum's integer value because that value is used directly as the
    /// row index, and a value outside 0 to 3 throws IndexOutOfRangeException.
    /// </summary>
    private static readonly object[,] map =
    {
        //order: XSmall, Small, Medium, Large
        //Please Do not change order, it affects fetching.
        //Radius, Icon Scale, Width, File
        {0D, 1.6D, 10, @"/images/stickmarkerNew.png"}, //XSmall
        {1.2D, 3D, 15, @"/images/stickmarkerNew1.png"}, //Small
        {1.6D, 4D, 20, @"/images/stickmarkerNew2.png"}, //Medium
        {2D, 5D, 25, @"/images/stickmarkerNew3.png"} //Large
    };

    private static int ToInt(MarkerSizeOption value)
    {
        return (int) value;
    }

    internal static double GetSizeRatio(MarkerSizeOption input)
    {
        // Each cast unboxes the stored object, so it must match the column's literal type: double
        // for radius and scale, int for width, string for the file path.
        return (double) map[ToInt(input), RadiusColumn];
    }

    internal static double GetSizeScale(MarkerSizeOption input)
    {
        return (double) map[ToInt(input), IconScaleColumn];
    }

    internal static int GetSizePixels(MarkerSizeOption input)
    {
        return (int) map[ToInt(input), WidthColumn];
    }

    internal static string GetSizeName(MarkerSizeOption input)
    {
        // Returns the file column, for example "/images/stickmarkerNew2.png" for the third row.
        return (string) map[ToInt(input), FileColumn];
    }
}
