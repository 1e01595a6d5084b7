/*
 * Flattens a whole DirectionsRequest into one string of thirteen fields in a fixed order, joined
 * by the segment for the given level. Nested parts (origin, destination, transit type, driving
 * choice and waypoints) are formatted at level + 1, so their inner joins use the next level's
 * segment. Enum fields go to their own formatters, and flags go straight to BoolToText. A null
 * request gives a StringLookup.hyy result.
 */
using System.Text;
using Calvobex.GoogleMap.Directions.Request;

internal class RequestQueryBuilder {
    internal static string BuildRequestQuery(int level, DirectionsRequest request) {
        if (request == null) {
            return StringLookup.hyy("", 59444);
        }
        string separator = SegmentHelper.GetSegment(level);
        StringBuilder builder = new StringBuilder();
        // Every field and separator is appended unconditionally, so each field keeps its position:
        // 13 fields with 12 separators between them. Reordering these lines moves every later
        // field.
        builder.Append(LocationFormatter.FormatLocation(level + 1, request.Origin));
        builder.Append(separator);
        builder.Append(LocationFormatter.FormatLocation(level + 1, request.Destination));
        builder.Append(separator);
        builder.Append(TravelModeFormatter.FormatTravelMode(request.TravelMode));
        builder.Append(separator);
        builder.Append(TransitTypeFormatter.FormatTransitType(level + 1, request.TransitType));
        builder.Append(separator);
        builder.Append(DrivingChoiceFormatter.BuildDrivingParams(level + 1, request.DrivingChoice));
        builder.Append(separator);
        builder.Append(UnitSystemFormatter.FormatUnitSystem(request.UnitSystem));
        builder.Append(separator);
        builder.Append(WayPointListFormatter.FormatWayPoints(level + 1, request.WayPointCollection));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(request.OptimizeWaypoints));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(request.ProvideRouteAlternatives));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(request.AvoidHighways));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(request.AvoidTolls));
        builder.Append(separator);
        builder.Append(SegmentHelper.BoolToText(request.AvoidFerries));
        builder.Append(separator);
        // Region is the last field, so no separator follows it.
        builder.Append(SegmentHelper.DefaultIfEmpty(request.Region));
        return builder.ToString();
    }
}
