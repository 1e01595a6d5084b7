/*
 * Reads a Duration from a two-piece string split at the given level, in the order Text then Value.
 * Text goes through NullIfPlaceholder and Value is parsed as a nullable double. A match with the
 * lookup string or a wrong piece count returns null.
 */
using System;
using Calvobex.GoogleMap.Directions.Results;

internal class DurationParser
{
    private enum ItemOption
    {
        Text,
        Value
    }
    private static readonly int MaxLength = Enum.GetValues(typeof(ItemOption)).Length;
    internal static Duration ParseDuration(int segmentLevel, string psString)
    {
        // 参数不对，返回
        if (psString.Equals(StringLookup.Get("", 62758))) { return null; }

        // 分解字符串为数组
        string[] itemValueArray = SegmentHelper.SplitBySegment(segmentLevel, psString);
        // MaxLength is 2 here, so only a string that splits into exactly two pieces produces a
        // Duration.
        if (MaxLength != itemValueArray.Length) { return null; }

        // 定义需要返回的对象
        Duration duration = new Duration
        {
            Text = SegmentHelper.NullIfPlaceholder(itemValueArray[(int)ItemOption.Text]),
            Value = SegmentHelper.ParseNullableDouble(itemValueArray[(int)ItemOption.Value])
        };
        return duration;
    }
}
