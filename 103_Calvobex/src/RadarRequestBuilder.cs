/*
 * Formats the fields common to every RadarSearchRequest (Keyword, Name, then Types) into one
 * string joined by the depth's separator. The bounds and location-radius builders append this
 * result after their own fields.
 */
using System.Text;
using Calvobex.GoogleMap.Places.Search.RadarSearch;

internal static class RadarRequestBuilder
{
    internal static string FormatRequest(
        int depth, RadarSearchRequest request)
    {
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

        // Separators are appended even when Keyword or Name is null or empty, so each field keeps
        // a fixed position.
        sb.Append(SegmentHelper.DefaultIfEmpty(request.Keyword));
        sb.Append(separator);
        sb.Append(SegmentHelper.DefaultIfEmpty(request.Name));
        sb.Append(separator);
        sb.Append(TypeOptionsFormatter.JoinTypeOptions(depth + 1, request.Types));

        output = sb.ToString();

        return output;
    }
}
