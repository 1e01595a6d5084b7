/*
 * Turns text search requests into single strings. Fields are joined by a separator that
 * SegmentHelper.GetSegment derives from maxconcurr. The bounds and location-radius formatters
 * write their area fields first, then append the query and types segment built by
 * TextSearchRequestFormatter. A null request gives Message.GoogleMapNoHttpRequest rather than an
 * exception.
 */
using System.Text;
using Calvobex.Communications.Http;
using Calvobex.GoogleMap;
using Calvobex.GoogleMap.Places.Search.TextSearch;

internal class TextSearchBoundsRequestFormatter
{
    internal static string FormatBoundsRequest(int maxconcurr, TextSearchBoundsRequest request)
    {
        string result;
        // A null request returns the message text as the result, so callers receive a string in
        // both cases.
        if (request == null)
            result = Message.GoogleMapNoHttpRequest;
        else
        {
            var key = SegmentHelper.GetSegment(maxconcurr);
            var sb = new StringBuilder();

            sb.Append(BoundsFormatter.BoundsToString(maxconcurr, request.Bounds));
            sb.Append(key);
            // The request is passed as a TextSearchRequest, so only its query and types are added
            // after the bounds.
            sb.Append(TextSearchRequestFormatter.FormatRequest(maxconcurr, request));

            result = sb.ToString();
        }
        return result;
    }
}


internal class TextSearchLocationRadiusRequestFormatter
{
    internal static string FormatLocationRadiusRequest(int maxconcurr, TextSearchLocationRadiusRequest request)
    {
        string result;
        if (request == null)
            result = Message.GoogleMapNoHttpRequest;
        else
        {
            var key = SegmentHelper.GetSegment(maxconcurr);
            var sb = new StringBuilder();

            sb.Append(CoordinateFormatter.LatLngToString(maxconcurr, request.Location));
            sb.Append(key);
            // The radius is wrapped as a nullable int before being passed to
            // SegmentHelper.BoolToText. If Radius was assigned, its value is already within
            // 1..50000.
            sb.Append(SegmentHelper.BoolToText(new int?(request.Radius)));
            sb.Append(key);
            // Output order is location, separator, radius, separator, then query, separator,
            // types.
            sb.Append(TextSearchRequestFormatter.FormatRequest(maxconcurr, request));

            result = sb.ToString();
        }
        return result;
    }
}


internal class TextSearchRequestFormatter
{
    internal static string FormatRequest(int maxconcurr, TextSearchRequest request)
    {
        string result;
        if (request == null)
            result = Message.GoogleMapNoHttpRequest;
        else
        {
            var key = SegmentHelper.GetSegment(maxconcurr);
            var sb = new StringBuilder();

            // DefaultIfEmpty replaces an empty query, so this segment is still written when the
            // query is missing.
            sb.Append(SegmentHelper.DefaultIfEmpty(request.Query));
            sb.Append(key);
            sb.Append(TypeOptionsFormatter.JoinTypeOptions(maxconcurr, request.Types));

            result = sb.ToString();
        }
        return result;
    }
}
