/*
 * Writes transit mode options as their integer enum values: a single option goes through
 * BoolToText, and a list is joined by the segment for the given level.
 */
using System.Collections.Generic;
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class TransitModeFormatter {
    internal static string FormatTransitMode(TransitModeOption? transitMode) {
        // Casting to int writes the numeric value rather than the member name, and a missing value
        // stays null.
        int? code = transitMode.HasValue ? (int)transitMode.Value : (int?)null;
        return SegmentHelper.BoolToText(code);
    }

    internal static string FormatTransitModes(int level, List<TransitModeOption> transitModes) {
        // A null list and an empty list give the same StringLookup.hyy result.
        if (transitModes == null || transitModes.Count == 0) {
            return StringLookup.hyy("", 58465);
        }
        string separator = SegmentHelper.GetSegment(level);
        StringBuilder builder = new StringBuilder();
        for (int index = 0; index < transitModes.Count; index++) {
            builder.Append(FormatTransitMode(transitModes[index]));
            // The separator goes only between items, so two modes give one separator.
            if (index < transitModes.Count - 1) {
                builder.Append(separator);
            }
        }
        return builder.ToString();
    }
}
