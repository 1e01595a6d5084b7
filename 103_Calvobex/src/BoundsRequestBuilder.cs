/*
 * Turns a RadarSearchBoundsRequest into one string: the formatted Bounds, then the depth's
 * separator, then the request's shared radar fields from RadarRequestBuilder. Nested parts are
 * formatted one depth deeper.
 */
using System.Text;
using Calvobex.GoogleMap.Places.Search.RadarSearch;

internal static class BoundsRequestBuilder
{
    internal static string FormatBounds(
        int depth, RadarSearchBoundsRequest request)
    {
        // A null request returns an empty string, with no separator and no exception.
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

        sb.Append(BoundsFormatter.BoundsToString(depth + 1, request.Bounds));
        sb.Append(separator);
        sb.Append(RadarRequestBuilder.FormatRequest(depth + 1, request));

        output = sb.ToString();

        return output;
    }
}
