/*
 * Measures a title with a shared Graphics object and turns its height into a vertical offset, with
 * the horizontal offset set at half the maximum width.
 */
using System;
using System.Drawing;

internal static class TextMeasurer
{
    private static readonly Graphics graphics;
    private static readonly Double fontDiff;

    internal static Point MeasureTextOffset(String titleFontFamily, Int32 titleFontSize, String title, Int32 maxWidth, Int32 titleHeight)
    {
        var result = new Point();
        using (var titleFont = new Font(titleFontFamily, titleFontSize))
        {
            var titleSize = graphics.MeasureString(title, titleFont);
            // Y is minus half the measured height divided by fontDiff, truncated and then shifted
            // by titleHeight. X uses integer division, so odd widths round down.
            result.Y = (Int32)(-titleSize.Height / fontDiff / 2) + titleHeight;
            result.X = maxWidth / 2;
        }
        return result;
    }

}
