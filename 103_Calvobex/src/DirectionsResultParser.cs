/*
 * Builds the top-level DirectionsResult from a string that must split into exactly two pieces at
 * the given level. The geocoded waypoints come first and the routes second, and each goes to its
 * own parser one level deeper. A match with the lookup string or any other piece count returns
 * null.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DirectionsResultParser
{
    private enum ItemOption
    {
        GeocodedWaypointsCollection,
        RouteCollection
    }
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    internal static DirectionsResult ParseResult(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 58570))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        DirectionsResult result = new DirectionsResult
        {
            GeocodedWaypointsCollection = DirectionsWaypointParser.ParseGeocodedWaypoints(segmentLevel + 1, itemValueArray[(int)ItemOption.GeocodedWaypointsCollection]),
            RouteCollection = DirectionsRouteParser.ParseRoutes(segmentLevel + 1, itemValueArray[(int)ItemOption.RouteCollection])
        };
        return result;
    }
}
