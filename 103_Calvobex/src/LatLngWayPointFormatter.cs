/*
 * Writes a LatLngWayPoint as latitude, longitude and stopover flag, in that order, so a non-null
 * waypoint gives three values with two separators; a null waypoint gives a StringLookup.hyy
 * result.
 */
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class LatLngWayPointFormatter {
    internal static string FormatLatLngWayPoint(int level, LatLngWayPoint wayPoint) {
        if (wayPoint == null) {
            return StringLookup.hyy("", 60893);
        }
        // Fetched once and reused for both joins, so all three values share the same level's
        // segment.
        string separator = SegmentHelper.GetSegment(level);
        StringBuilder builder = new StringBuilder();
        builder.Append(SegmentHelper.BoolToText(new double?(wayPoint.Lat)));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(new double?(wayPoint.Lng)));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(new bool?(wayPoint.Stopover)));
        return builder.ToString();
    }
}
