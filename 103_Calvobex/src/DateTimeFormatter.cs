/*
 * Writes a DateTime as its seven parts, year through millisecond, joined by a separator chosen by
 * the segment number, and parses that text back. Dates that DateMatcher matches are written as a
 * fixed marker. ParseDate returns DateMatcher.cfe() for that marker and for malformed text. Both
 * sides must use the same segment so that the split yields exactly seven parts.
 */
using System;
using System.Text;

internal class DateTimeFormatter
{
	private enum ItemOption
	{
		Year,
		Month,
		Day,
		Hour,
		Minute,
		Second,
		Millisecond
	}

	/// <summary>
	/// There are seven enum members, which is the number of parts ParseDate requires after
	/// splitting.
	/// </summary>
	private static readonly int ItemCount = Enum.GetValues(typeof(ItemOption)).Length;

	internal static string FormatDate(int segment, DateTime date)
	{
		if (DateMatcher.IsMatchingDate(date))
		{
			return (char)255 + "ख";
		}
		StringBuilder stringBuilder = new StringBuilder();
		string separator = SegmentHelper.GetSegment(segment);
		// Parts are written without zero padding, e.g. month 3 and minute 7 appear as 3 and 7.
		stringBuilder.Append(date.Year);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Month);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Day);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Hour);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Minute);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Second);
		stringBuilder.Append(separator);
		stringBuilder.Append(date.Millisecond);
		return stringBuilder.ToString();
	}

	internal static DateTime ParseDate(int segment, string text)
	{
		if (text.Equals((char)255 + "ख"))
		{
			return DateMatcher.cfe();
		}
		string[] array = SegmentHelper.SplitBySegment(segment, text);
		if (array.Length != ItemCount)
		{
			return DateMatcher.cfe();
		}
		int? year = SegmentHelper.ParseNullableInt(array[0]);
		int? month = SegmentHelper.ParseNullableInt(array[1]);
		int? day = SegmentHelper.ParseNullableInt(array[2]);
		int? hour = SegmentHelper.ParseNullableInt(array[3]);
		int? minute = SegmentHelper.ParseNullableInt(array[4]);
		int? second = SegmentHelper.ParseNullableInt(array[5]);
		int? millisecond = SegmentHelper.ParseNullableInt(array[6]);
		if (!year.HasValue || !month.HasValue || !day.HasValue || !hour.HasValue || !minute.HasValue || !second.HasValue || !millisecond.HasValue)
		{
			return DateMatcher.cfe();
		}
		// Numbers that parse but are out of range, such as month 13, reach the DateTime
		// constructor, which throws ArgumentOutOfRangeException.
		return new DateTime(year.Value, month.Value, day.Value, hour.Value, minute.Value, second.Value, millisecond.Value);
	}
}
