/*
 * Chooses a label font size from the available width in fixed steps, then asks TextMeasurer for
 * the label offset using Arial at that size.
 */
using System;
using System.Drawing;

internal static class LabelLayout
{
    internal static readonly String FontFamilyName = "Arial";
    internal static readonly String FallbackText = "Arial";

    internal static Point ComputeLabelOffset(Int32 maxWidth, String text, out Int32 fontSize)
    {
        var titleHeight = ValueProvider.hyq(517);

        // The bounds are tested in order, so the first bound the width does not exceed picks the
        // size, and any width above the last bound gets the final size.
        if (maxWidth <= ValueProvider.hyq(47))
            fontSize = ValueProvider.hyq(33);
        else if (maxWidth <= ValueProvider.hyq(62))
            fontSize = ValueProvider.hyq(7);
        else if (maxWidth <= ValueProvider.hyq(78))
            fontSize = ValueProvider.hyq(10);
        else if (maxWidth <= ValueProvider.hyq(86))
            fontSize = ValueProvider.hyq(42);
        else if (maxWidth <= ValueProvider.hyq(120))
            fontSize = ValueProvider.hyq(47);
        else
            fontSize = ValueProvider.hyq(50);

        // The fixed title height and the chosen size are passed through, and the caller receives
        // the size through the out parameter.
        return TextMeasurer.MeasureTextOffset(FontFamilyName, fontSize, text, maxWidth, titleHeight);
    }
}
