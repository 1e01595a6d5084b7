/*
 * Writes a LatLngLocation as latitude, then the segment for the given level, then longitude, each
 * passed to BoolToText as a nullable double; a null location gives a StringLookup.hyy result.
 */
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class LatLngLocationFormatter {
    internal static string FormatLatLngLocation(int level, LatLngLocation location) {
        if (location == null) {
            return StringLookup.hyy("", 58331);
        }
        StringBuilder builder = new StringBuilder();
        builder.Append(SegmentHelper.BoolToText(new double?(location.Lat)));
        builder.Append(SegmentHelper.GetSegment(level));
        builder.Append(SegmentHelper.BoolToText(new double?(location.Lng)));
        return builder.ToString();
    }
}
