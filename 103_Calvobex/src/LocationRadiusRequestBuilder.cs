/*
 * Turns a RadarSearchLocationRadiusRequest into one string: Location, then Radius, then the shared
 * radar fields from RadarRequestBuilder. The parts are joined by the depth's separator, and nested
 * parts use depth + 1.
 */
using System.Text;
using Calvobex.GoogleMap.Places.Search.RadarSearch;

internal static class LocationRadiusRequestBuilder
{
    internal static string FormatLocationRadius(
        int depth, RadarSearchLocationRadiusRequest request)
    {
        // A null request returns an empty string instead of throwing.
        if (request != null)
        {
        }
        else
        {
            return "";
        }

        string separator = SegmentHelper.GetSegment(depth);

        StringBuilder sb = null;

        string output = null;

        sb = new StringBuilder();

        // The order of these appends fixes each field's position in the output string.
        sb.Append(CoordinateFormatter.LatLngToString(depth + 1, request.Location));
        sb.Append(separator);
        sb.Append(SegmentHelper.BoolToText(new System.Nullable<int>(request.Radius)));
        sb.Append(separator);
        sb.Append(RadarRequestBuilder.FormatRequest(depth + 1, request));

        output = sb.ToString();

        return output;
    }
}
