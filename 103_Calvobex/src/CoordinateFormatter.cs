/*
 * Writes and reads single points and paths as nested text. A point is Lat then Lng, joined by the
 * separator for its level. A path is its points, each written one level deeper, joined by the
 * separator for the path's level. Parsing uses SegmentHelper.SplitBySegment at the same levels, so
 * a writer and a reader must start from the same level.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Calvobex.GoogleMap.GeoData;

internal class CoordinateFormatter
{
	/// <summary>
	/// There are two members, so a point always has exactly two parts.
	/// </summary>
	private static readonly int MaxCoordinates = Enum.GetValues(typeof(ItemOption)).Length;

	private enum ItemOption
	{
		Lat,
		Lng
	}

	internal static string LatLngToString(int level, LatLng latLng)
	{
		if (latLng == null)
		{
			return string.Empty;
		}
		StringBuilder stringBuilder = new StringBuilder();
		int num = 0;
		while (num < MaxCoordinates)
		{
			switch ((ItemOption)num)
			{
			case ItemOption.Lat:
				stringBuilder.Append(SegmentHelper.BoolToText(latLng.Lat));
				break;
			case ItemOption.Lng:
				stringBuilder.Append(SegmentHelper.BoolToText(latLng.Lng));
				break;
			}
			// A separator follows every part except the last, giving "lat, separator, lng".
			if (num < MaxCoordinates - 1)
			{
				stringBuilder.Append(SegmentHelper.GetSegment(level));
			}
			num++;
		}
		return stringBuilder.ToString();
	}

	internal static LatLng ParseLatLng(int level, string text)
	{
		if (text.Equals(string.Empty))
		{
			return null;
		}
		string[] array = SegmentHelper.SplitBySegment(level, text);
		if (array == null || array.Length != MaxCoordinates)
		{
			return null;
		}
		double? num = SegmentHelper.ParseNullableDouble(array[0]);
		double? num2 = SegmentHelper.ParseNullableDouble(array[1]);
		// A point comes back only when both parts parse as numbers; otherwise the result is null.
		if (!num.HasValue || !num2.HasValue)
		{
			return null;
		}
		return new LatLng(num.Value, num2.Value);
	}

	internal static string PathToString(int level, List<LatLng> path)
	{
		// A null or empty path gives an empty string, which ParseLatLngList turns back into null,
		// not an empty list.
		if (path == null || path.Count == 0)
		{
			return string.Empty;
		}
		StringBuilder stringBuilder = new StringBuilder();
		int num = 0;
		while (num < path.Count)
		{
			bool flag = num < path.Count - 1;
			stringBuilder.Append(LatLngToString(level + 1, path[num]));
			if (flag)
			{
				stringBuilder.Append(SegmentHelper.GetSegment(level));
			}
			num++;
		}
		return stringBuilder.ToString();
	}

	internal static List<LatLng> ParseLatLngList(int level, string text)
	{
		if (text.Equals(string.Empty))
		{
			return null;
		}
		string[] array = SegmentHelper.SplitBySegment(level, text);
		if (array == null || array.Length == 0)
		{
			return null;
		}
		List<LatLng> list = new List<LatLng>();
		int i = 0;
		while (i < array.Length)
		{
			string text2 = array[i];
			// Entries that fail to parse are skipped, so a path of three entries with one bad
			// entry returns two points.
			LatLng latLng = ParseLatLng(level + 1, text2);
			if (latLng != null)
			{
				list.Add(latLng);
			}
			i++;
		}
		// When no entry parses, the result is null rather than an empty list.
		if (list.Count <= 0)
		{
			return null;
		}
		return list;
	}
}
