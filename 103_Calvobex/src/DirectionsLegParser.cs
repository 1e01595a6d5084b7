/*
 * Turns one segment-delimited string into a DirectionsLeg, or a list of legs, by splitting it at
 * the given segment level and passing each piece to the parser for that field one level deeper.
 * The order of the ItemOption members fixes which piece feeds which field. ParseLegs calls
 * ParseLeg for each item, so the leg list, each leg and each leg's fields are split at three
 * successive levels.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DirectionsLegParser
{
    /// <summary>
    /// Declaration order is the piece order, because each member's integer value is used as an
    /// array index: ArrivalTime reads piece 0 and ViaWayPointCollection reads piece 10, so
    /// reordering or inserting members remaps fields.
    /// </summary>
    private enum ItemOption
    {
        ArrivalTime,
        DepartureTime,
        Distance,
        Duration,
        DurationInTraffic,
        EndAddress,
        EndLocation,
        StartAddress,
        StartLocation,
        StepCollection,
        ViaWayPointCollection
    }
    /// <summary>
    /// This holds the number of ItemOption members, 11 here, and a leg string must split into
    /// exactly that many pieces.
    /// </summary>
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    /// <summary>
    /// psString must not be null, since Equals is called on it before any other check, and input
    /// equal to the StringLookup value returns null at once.
    /// </summary>
    internal static DirectionsLeg ParseLeg(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 62960))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // A split into 10 or 12 pieces rejects the whole leg with null instead of reading fields
        // from the wrong positions.
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        DirectionsLeg leg = new DirectionsLeg
        {
            ArrivalTime = DirectionsDateTimeFactory.ParseDateTime(segmentLevel + 1, itemValueArray[(int)ItemOption.ArrivalTime]),
            DepartureTime = DirectionsDateTimeFactory.ParseDateTime(segmentLevel + 1, itemValueArray[(int)ItemOption.DepartureTime]),
            Distance = DistanceParser.ParseDistance(segmentLevel + 1, itemValueArray[(int)ItemOption.Distance]),
            Duration = DurationParser.ParseDuration(segmentLevel + 1, itemValueArray[(int)ItemOption.Duration]),
            DurationInTraffic = DurationParser.ParseDuration(segmentLevel + 1, itemValueArray[(int)ItemOption.DurationInTraffic]),
            EndAddress = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.EndAddress]),
            EndLocation = CoordinateFormatter.ParseLatLng(segmentLevel + 1, itemValueArray[(int)ItemOption.EndLocation]),
            StartAddress = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.StartAddress]),
            StartLocation = CoordinateFormatter.ParseLatLng(segmentLevel + 1, itemValueArray[(int)ItemOption.StartLocation]),
            StepCollection = DirectionsStepParser.ParseSteps(segmentLevel + 1, itemValueArray[(int)ItemOption.StepCollection]),
            ViaWayPointCollection = CoordinateFormatter.ParseLatLngList(segmentLevel + 1, itemValueArray[(int)ItemOption.ViaWayPointCollection])
        };
        return leg;
    }
    internal static System.Collections.Generic.List<DirectionsLeg> ParseLegs(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 59556))) { return null; }

        // 分解字符串为数组
        string[] itemArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // An empty split gives null, the same result as a list whose every item fails to parse.
        if (0 == itemArray.Length) { return null; }

        // 定义需要返回的集合
        System.Collections.Generic.List<DirectionsLeg> tempCollection = new System.Collections.Generic.List<DirectionsLeg>();

        // 以数组的长度为循环体
        for (int i = 0; i < itemArray.Length; i++)
        {
            // Each item is parsed one level deeper than the list, so a list split at level 2
            // yields legs split at level 3 and leg fields at level 4.
            DirectionsLeg currentItem = ParseLeg(segmentLevel + 1, itemArray[i]);
            // 不允许空项
            if (currentItem != null)
            {
                // Legs that ParseLeg rejects are dropped, so the result can be shorter than the
                // split array and its indexes need not match the input positions.
                tempCollection.Add(currentItem);
            }
        }
        // Callers get null, never an empty list, when no leg survives.
        if (tempCollection.Count > 0) { return tempCollection; }
        return null;
    }
}
