/*
 * Writes a TransitType as departure time, arrival time, transit modes and routing preference, in
 * that order, joined by the segment for the given level. A null TransitType gives a
 * StringLookup.hyy result.
 */
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class TransitTypeFormatter {
    internal static string FormatTransitType(int level, TransitType transitType) {
        if (transitType == null) {
            return StringLookup.hyy("", 61894);
        }
        string separator = SegmentHelper.GetSegment(level);
        StringBuilder builder = new StringBuilder();
        // Both dates and the mode list are formatted at level + 1, so their own joins use the next
        // level's segment. The routing preference takes no level.
        builder.Append(DateTimeFormatter.FormatDate(level + 1, transitType.DepartureTime));
        builder.Append(separator);
        builder.Append(DateTimeFormatter.FormatDate(level + 1, transitType.ArrivalTime));
        builder.Append(separator);
        builder.Append(TransitModeFormatter.FormatTransitModes(level + 1, transitType.ModeCollection));
        builder.Append(separator);
        builder.Append(RoutingPreferenceFormatter.FormatRoutingPreference(transitType.RoutingPreference));
        return builder.ToString();
    }
}
