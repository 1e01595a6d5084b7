/*
 * Parses routes the same way as legs. ParseRoute splits one string into eight ordered pieces and
 * fills each DirectionsRoute field from the parser for that piece. ParseRoutes splits a list and
 * keeps only the routes that ParseRoute accepts. Legs are read through
 * DirectionsLegParser.ParseLegs, so one route string carries its legs, their steps and deeper data
 * at rising segment levels.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DirectionsRouteParser
{
    /// <summary>
    /// Member order sets the piece index: Bounds is 0, LegCollection is 3 and
    /// WaypointOrderCollection is 7, so reordering members changes which piece feeds which field.
    /// </summary>
    private enum ItemOption
    {
        Bounds,
        Copyrights,
        Fare,
        LegCollection,
        OverviewPathCollection,
        OverviewPolyline,
        WarningCollection,
        WaypointOrderCollection
    }
    /// <summary>
    /// The count is 8 and must match the number of pieces a route string splits into.
    /// </summary>
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    internal static DirectionsRoute ParseRoute(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 60281))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // Any count other than 8 makes the whole route null, so no field is read from a shifted
        // position.
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        DirectionsRoute route = new DirectionsRoute
        {
            Bounds = BoundsFormatter.ParseBounds(segmentLevel + 1, itemValueArray[(int)ItemOption.Bounds]),
            Copyrights = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.Copyrights]),
            Fare = TransitFareParser.ParseTransitFare(segmentLevel + 1, itemValueArray[(int)ItemOption.Fare]),
            LegCollection = DirectionsLegParser.ParseLegs(segmentLevel + 1, itemValueArray[(int)ItemOption.LegCollection]),
            OverviewPathCollection = CoordinateFormatter.ParseLatLngList(segmentLevel + 1, itemValueArray[(int)ItemOption.OverviewPathCollection]),
            OverviewPolyline = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.OverviewPolyline]),
            WarningCollection = SegmentHelper.SplitToStringList(segmentLevel + 1, itemValueArray[(int)ItemOption.WarningCollection]),
            WaypointOrderCollection = SegmentHelper.ParseIntList(segmentLevel + 1, itemValueArray[(int)ItemOption.WaypointOrderCollection])
        };
        return route;
    }
    internal static System.Collections.Generic.List<DirectionsRoute> ParseRoutes(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 58267))) { return null; }

        // 分解字符串为数组
        string[] itemArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // An empty split returns null before any list is allocated.
        if (0 == itemArray.Length) { return null; }

        // 定义需要返回的集合
        System.Collections.Generic.List<DirectionsRoute> tempCollection = new System.Collections.Generic.List<DirectionsRoute>();

        // 以数组的长度为循环体
        for (int i = 0; i < itemArray.Length; i++)
        {
            // Routes are split one level below the list, and their fields, legs included, one
            // level below that.
            DirectionsRoute currentItem = ParseRoute(segmentLevel + 1, itemArray[i]);
            // 不允许空项
            if (currentItem != null)
            {
                tempCollection.Add(currentItem);
            }
        }
        // A list in which every route was rejected comes back as null, not as an empty list.
        if (tempCollection.Count > 0) { return tempCollection; }
        return null;
    }
}
