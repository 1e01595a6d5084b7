/*
 * Converts a LatLngBounds to text and back. The south-west corner comes first and the north-east
 * corner second, and CoordinateFormatter writes each corner one level deeper. The corners are
 * joined by the separator SegmentHelper gives for the current level, and parsing splits on that
 * same separator.
 */
using System;
using System.Text;
using Calvobex.GoogleMap.GeoData;
using Calvobex.GoogleMap.GeoData.Extensions;

internal class BoundsFormatter
{
	/// <summary>
	/// This evaluates to 2, the number of enum members, so writing emits two corners and parsing
	/// demands exactly two parts.
	/// </summary>
	private static readonly int MaxCoordinates = Enum.GetValues(typeof(ItemOption)).Length;

	private enum ItemOption
	{
		SouthWest,
		NorthEast
	}

	internal static string BoundsToString(int level, LatLngBounds bounds)
	{
		if (bounds == null)
		{
			return string.Empty;
		}
		StringBuilder stringBuilder = new StringBuilder();
		int num = 0;
		while (num < MaxCoordinates)
		{
			// The separator goes before every part except the first, giving "sw, separator, ne"
			// with no trailing separator.
			if (num > 0)
			{
				stringBuilder.Append(SegmentHelper.GetSegment(level));
			}
			switch ((ItemOption)num)
			{
			case ItemOption.SouthWest:
				stringBuilder.Append(CoordinateFormatter.LatLngToString(level + 1, bounds.SwLatLng));
				break;
			case ItemOption.NorthEast:
				stringBuilder.Append(CoordinateFormatter.LatLngToString(level + 1, bounds.NeLatLng));
				break;
			}
			num++;
		}
		return stringBuilder.ToString();
	}

	internal static LatLngBounds ParseBounds(int level, string text)
	{
		if (text.Equals(string.Empty))
		{
			return null;
		}
		string[] array = SegmentHelper.SplitBySegment(level, text);
		// A failed split or any part count other than two yields null rather than a partial
		// bounds.
		if (array == null || array.Length != MaxCoordinates)
		{
			return null;
		}
		LatLngBounds latLngBounds = new LatLngBounds(0, 0, 0, 0);
		latLngBounds.SwLatLng.CopyFrom(CoordinateFormatter.ParseLatLng(level + 1, array[0]));
		latLngBounds.NeLatLng.CopyFrom(CoordinateFormatter.ParseLatLng(level + 1, array[1]));
		return latLngBounds;
	}
}
