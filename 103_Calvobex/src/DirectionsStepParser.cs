/*
 * Parses directions steps, which can nest. ParseStep splits one string into nine ordered pieces
 * and builds a DirectionsStep, and its StepCollection piece goes back through ParseSteps one level
 * deeper, which calls ParseStep again. Recursion ends on a branch when a StepCollection piece
 * matches the lookup string, splits into nothing or yields no valid step, and each of these leaves
 * that step's StepCollection null.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DirectionsStepParser
{
    /// <summary>
    /// Each member's integer value is its piece index, so Distance is piece 0, StepCollection is
    /// piece 6 and TravelMode is piece 8.
    /// </summary>
    private enum ItemOption
    {
        Distance,
        Duration,
        EndLocation,
        Instructions,
        Path,
        StartLocation,
        StepCollection,
        Transit,
        TravelMode
    }
    /// <summary>
    /// With nine members, a step string must split into exactly nine pieces.
    /// </summary>
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    internal static DirectionsStep ParseStep(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 60834))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // Once nine pieces match, each field goes to its parser at segmentLevel + 1, except
        // TravelMode, whose parser receives only the raw piece and no level.
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        DirectionsStep step = new DirectionsStep
        {
            Distance = DistanceParser.ParseDistance(segmentLevel + 1, itemValueArray[(int)ItemOption.Distance]),
            Duration = DurationParser.ParseDuration(segmentLevel + 1, itemValueArray[(int)ItemOption.Duration]),
            EndLocation = CoordinateFormatter.ParseLatLng(segmentLevel + 1, itemValueArray[(int)ItemOption.EndLocation]),
            Instructions = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.Instructions]),
            Path = CoordinateFormatter.ParseLatLngList(segmentLevel + 1, itemValueArray[(int)ItemOption.Path]),
            StartLocation = CoordinateFormatter.ParseLatLng(segmentLevel + 1, itemValueArray[(int)ItemOption.StartLocation]),
            StepCollection = ParseSteps(segmentLevel + 1, itemValueArray[(int)ItemOption.StepCollection]),
            Transit = TransitDetailsParser.ParseTransitDetails(segmentLevel + 1, itemValueArray[(int)ItemOption.Transit]),
            TravelMode = TravelModeParser.ParseTravelMode(itemValueArray[(int)ItemOption.TravelMode])
        };
        return step;
    }
    internal static System.Collections.Generic.List<DirectionsStep> ParseSteps(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 59283))) { return null; }

        // 分解字符串为数组
        string[] itemArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        if (0 == itemArray.Length) { return null; }

        // 定义需要返回的集合
        System.Collections.Generic.List<DirectionsStep> tempCollection = new System.Collections.Generic.List<DirectionsStep>();

        // 以数组的长度为循环体
        for (int i = 0; i < itemArray.Length; i++)
        {
            // Each nesting adds two levels: a step list at level 3 gives steps at 4 and their
            // fields at 5, so a sub-step list is split at 5 and its steps at 6.
            DirectionsStep currentItem = ParseStep(segmentLevel + 1, itemArray[i]);
            // 不允许空项
            if (currentItem != null)
            {
                // Only steps that ParseStep accepts are kept, so malformed sub-steps vanish
                // silently instead of failing the parent step.
                tempCollection.Add(currentItem);
            }
        }
        // Null, not an empty list, signals that no step survived.
        if (tempCollection.Count > 0) { return tempCollection; }
        return null;
    }
}
