/*
 * Writes a DrivingChoice as its departure time, then this level's segment, then its traffic model
 * code. A null choice gives a fixed StringLookup.hyy result instead.
 */
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class DrivingChoiceFormatter {
    internal static string BuildDrivingParams(int level, DrivingChoice choice) {
        if (choice == null) {
            return StringLookup.hyy("", 59143);
        }
        StringBuilder builder = new StringBuilder();
        // The date is formatted one level deeper, so any joins inside it use the segment for level
        // + 1.
        builder.Append(DateTimeFormatter.FormatDate(level + 1, choice.DepartureTime));
        builder.Append(SegmentHelper.GetSegment(level));
        builder.Append(TrafficModelFormatter.FormatTrafficModel(choice.TrafficModel));
        return builder.ToString();
    }
}
