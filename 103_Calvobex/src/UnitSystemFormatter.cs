/*
 * Casts an optional unit-system option to int?, with null staying null, and formats it with
 * SegmentHelper.BoolToText.
 */
using Calvobex.GoogleMap;

internal class UnitSystemFormatter
{
    internal static string FormatUnitSystem(UnitSystemOption? option) => SegmentHelper.BoolToText((int?)option);
}
