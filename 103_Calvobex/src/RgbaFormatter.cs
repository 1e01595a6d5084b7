/*
 * Turns Rgba values into text. FormatRgba writes red, green, blue and alpha between prefix,
 * separator and suffix constants, and JoinRgbaList formats each item and joins them with a segment
 * looked up by index.
 */
using System.Collections.Generic;
using System.Globalization;
using Mapping.GoogleMap.GoogleData;


internal class RgbaFormatter
{
    private const string MissingRgbaText = "";
    private const string RgbaPrefix = "";
    private const string RgbaSeparator = "";
    private const string RgbaSuffix = "";

    internal static string FormatRgba(Rgba rgba){
        string value = MissingRgbaText;
        if (rgba != null){
            var sb = new System.Text.StringBuilder ();
            sb.Append(RgbaPrefix);
            sb.Append(rgba.Red);
            sb.Append(RgbaSeparator);
            sb.Append(rgba.Green);
            sb.Append(RgbaSeparator);
            sb.Append(rgba.Blue);
            sb.Append(RgbaSeparator);
            // Alpha alone uses the invariant culture, so its text does not depend on the machine's
            // locale.
            sb.Append(rgba.Alpha.ToString(CultureInfo.InvariantCulture));
            sb.Append(RgbaSuffix);
            value = sb.ToString();
        }
        return value;
    }

    internal static string JoinRgbaList(int separatorIndex, List<Rgba> items)
    {
        // A null or empty list yields the literal "null" without calling SegmentHelper.
        if (items == null || items.Count == 0){
            return "null";
        }
        var t = SegmentHelper.GetSegment (separatorIndex);
        var sb = new System.Text.StringBuilder ();
        for (int loop = 0; loop < items.Count; loop++) {
            // The separator goes only between items: three items give item, sep, item, sep, item.
            if (loop == items.Count - 1) {
                sb.Append (FormatRgba (items [loop]));
            } else {
                sb.Append (FormatRgba (items [loop]));
                sb.Append (t);
            }
        }
        return sb.ToString();
    }

}
