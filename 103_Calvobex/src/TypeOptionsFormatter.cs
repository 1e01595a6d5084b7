/*
 * Joins place type options into one string, each written by its query-string value and separated
 * by the segment for the given depth; null or an empty list gives an empty string.
 */
using System.Collections.Generic;
using System.Text;
using Calvobex.GoogleMap.Places;

internal static class TypeOptionsFormatter {
    internal static string JoinTypeOptions(int propertyDepth,
        List<PlaceTypeOption> placeTypeOptions) {
        var append = placeTypeOptions != null && placeTypeOptions.Count > 0;

        if (!append) return string.Empty;

        var sb = new StringBuilder();
        for (var i = 0; i < placeTypeOptions.Count; i++) {
            // The separator is left off after the last item, so options a, b and c give a,
            // segment, b, segment, c.
            var appendSeparator = i < placeTypeOptions.Count - 1;

            sb.Append(placeTypeOptions[i].ToStringByQueryStringValue());
            if (appendSeparator) sb.Append(SegmentHelper.GetSegment(propertyDepth));
        }

        return sb.ToString();
    }
}
