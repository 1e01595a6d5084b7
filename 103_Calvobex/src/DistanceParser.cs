/*
 * Reads a Distance from a string that must split into exactly two pieces at the given level. Text
 * goes through NullIfPlaceholder and Value is read as a nullable double. A wrong piece count or a
 * match with the lookup string returns null instead.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DistanceParser
{
    private enum ItemOption
    {
        Text,
        Value
    }
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    internal static Distance ParseDistance(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 58761))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // A one-piece or three-piece string is rejected whole, so Text and Value are never read
        // from shifted positions.
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        Distance distance = new Distance
        {
            Text = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.Text]),
            Value = SegmentHelper.ParseNullableDouble(itemValueArray[(int)ItemOption.Value])
        };
        return distance;
    }
}
