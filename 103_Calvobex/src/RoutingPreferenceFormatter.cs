/*
 * Writes a nullable TransitRoutePreferenceOption as its integer value through BoolToText, passing
 * null on as a null int.
 */
using Calvobex.GoogleMap.Directions.Request;

internal class RoutingPreferenceFormatter {
    internal static string FormatRoutingPreference(TransitRoutePreferenceOption? preference) {
        int? code = preference.HasValue ? (int)preference.Value : (int?)null;
        return SegmentHelper.BoolToText(code);
    }
}
