/*
 * Turns segment-encoded text into geocoded waypoint objects. The plural method splits a collection
 * string into items and passes each, one nesting level deeper, to the single-item method, which
 * splits it into fields matched by position to ItemOption. Empty input, a wrong field count, or a
 * collection with no usable waypoint yields null rather than an empty result.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Directions.Results;

/// <summary> Directions geocoded waypoint parser </summary>
internal class DirectionsWaypointParser
{
    #region . Parse .
    /// <summary> Parse </summary>
    internal static DirectionsGeocodedWaypoint ParseGeocodedWaypoint(int itemVersion, string item)
    {
        if (item.Equals(string.Empty)) return default;

        var itemList = SegmentHelper.SplitBySegment(itemVersion, item);
        // The required field count comes from ItemOption, so adding an enum member changes how
        // many fields an item must have; an item with two or four fields is dropped.
        if (itemList.Length != ITEM_OPTION_COUNT) return default;

        var result = new DirectionsGeocodedWaypoint()
        {
            PartialMatch = SegmentHelper.ParseNullableBool(itemList[(int)ItemOption.PartialMatch]),
            PlaceId = SegmentHelper.NullIfPlaceholder(itemList[(int)ItemOption.PlaceId]),
            TypeCollection = SegmentHelper.SplitToStringList(itemVersion + 1, itemList[(int)ItemOption.TypeCollection]),
        };

        return result;
    }

    /// <summary> Parse </summary>
    internal static List<DirectionsGeocodedWaypoint> ParseGeocodedWaypoints(int itemVersion, string itemCollection)
    {
        if (itemCollection.Equals(string.Empty)) return default;

        var itemList = SegmentHelper.SplitBySegment(itemVersion, itemCollection);
        if (itemList.Length == 0) return default;

        var result = new List<DirectionsGeocodedWaypoint>();
        for (var index = 0; index < itemList.Length; index++)
        {
            string item = itemList[index];
            // Items sit one level inside the collection's segments, hence itemVersion + 1;
            // malformed items return null and are skipped.
            var parseItem = ParseGeocodedWaypoint(itemVersion + 1, item);
            if (parseItem != null) result.Add(parseItem);
        }

        // When every item was malformed, null is returned instead of an empty list.
        return (result.Count > 0) ? result : default;
    }
    #endregion

    #region . ItemOption .
    /// <summary> Item option </summary>
    private enum ItemOption
    {
        /// <summary> Partial match </summary>
        PartialMatch = 0,

        /// <summary> Place id </summary>
        PlaceId = 1,

        /// <summary> Type </summary>
        TypeCollection = 2,
    }
    #endregion

    #region . ITEM_OPTION_COUNT .
    /// <summary> Item count </summary>
    private static readonly int ITEM_OPTION_COUNT = Enum.GetValues(typeof(ItemOption)).Length;
    #endregion
}
