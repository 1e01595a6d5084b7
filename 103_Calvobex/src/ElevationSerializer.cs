/*
 * Builds query strings for location and path elevation requests, returning an empty string when
 * the request or its points are missing. A path query is the sample count text, then the segment
 * for GroupChosenOption, then the points formatted one level deeper.
 */
using System.Text;
using Calvobex.GoogleMap.Elevation;

internal class LocationElevationQueryBuilder
{
    internal static string BuildQuery(int GroupChosenOption, LocationElevationRequest request)
    {
        string result;

        if (request == null)
        {
            return string.Empty;
        }

        if ((request.LocationCollection == null) || (request.LocationCollection.Count <= 0))
        {
            return string.Empty;
        }

        result = CoordinateFormatter.PathToString(GroupChosenOption, request.LocationCollection);
        return result;
    }
}

internal class PathElevationQueryBuilder
{
    internal static string BuildQuery(int GroupChosenOption, PathElevationRequest request)
    {
        StringBuilder stringBuilder;
        string result;

        // A count below 2 gives an empty query instead of a request with too few samples.
        if((request == null) || (request.SampleCount < 2))
        {
            return string.Empty;
        }

        if ((request.PathCollection == null) || (request.PathCollection.Count <= 0))
        {
            return string.Empty;
        }

        stringBuilder = new StringBuilder();
        stringBuilder.Append(SegmentHelper.BoolToText(new int?(request.SampleCount)));
        // The segment for this level divides the count from the path; the points below use the
        // next level down.
        stringBuilder.Append(SegmentHelper.GetSegment(GroupChosenOption));
        stringBuilder.Append(CoordinateFormatter.PathToString(GroupChosenOption + 1, request.PathCollection));

        result = stringBuilder.ToString();
        return result;
    }
}
