/*
 * Writes traffic model options as their integer enum values: a single option goes through
 * BoolToText, and a list is joined by the segment for the given level.
 */
using System.Collections.Generic;
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class TrafficModelFormatter {
    internal static string FormatTrafficModel(TrafficModelOption? trafficModel) {
        // Casting to int writes the numeric value rather than the member name, and a missing value
        // stays null.
        int? code = trafficModel.HasValue ? (int)trafficModel.Value : (int?)null;
        return SegmentHelper.BoolToText(code);
    }

    internal static string FormatTrafficModels(int level, List<TrafficModelOption> trafficModels) {
        // A null list and an empty list give the same StringLookup.hyy result.
        if (trafficModels == null || trafficModels.Count == 0) {
            return StringLookup.hyy("", 58876);
        }
        string separator = SegmentHelper.GetSegment(level);
        StringBuilder builder = new StringBuilder();
        for (int index = 0; index < trafficModels.Count; index++) {
            builder.Append(FormatTrafficModel(trafficModels[index]));
            // The separator goes only between items: three options give two separators and nothing
            // trailing.
            if (index < trafficModels.Count - 1) {
                builder.Append(separator);
            }
        }
        return builder.ToString();
    }
}
