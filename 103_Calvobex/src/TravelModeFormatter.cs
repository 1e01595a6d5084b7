/*
 * Writes a nullable TravelModeOption as its integer value through BoolToText, with null passed on
 * as a null int.
 */
using Calvobex.GoogleMap.Directions;

internal class TravelModeFormatter {
    internal static string FormatTravelMode(TravelModeOption? travelMode) {
        int? code = travelMode.HasValue ? (int)travelMode.Value : (int?)null;
        return SegmentHelper.BoolToText(code);
    }
}
