/*
 * Encodes weighted points as delimited text and decodes them back, with a nesting level choosing
 * the separator through SegmentHelper. A point is its Lat, Lng and Weight joined by its level's
 * segment. A list joins its points with its own level's segment and formats each point one level
 * deeper, so inner and outer separators come from different levels. Parsing mirrors this layout
 * and drops points it cannot read.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Calvobex.GoogleMap.GeoData;

internal class WeightedLatLngCodec
{
    private enum ItemOption
    {
        Lat,
        Lng,
        Weight
    }

    /// <summary>
    /// Counts the enum members, three here, which is the exact number of fields a point string must
    /// split into.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof(ItemOption)).Length;

    internal static string FormatPoint(int level, WeightedLatLng point)
    {
        if (point != null)
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(SegmentHelper.BoolToText(point.Lat));
            sb.Append(SegmentHelper.GetSegment(level));
            sb.Append(SegmentHelper.BoolToText(point.Lng));
            sb.Append(SegmentHelper.GetSegment(level));
            sb.Append(SegmentHelper.BoolToText(point.Weight));
            return sb.ToString();
        }
        return string.Empty;
    }

    internal static WeightedLatLng ParsePoint(int level, string text)
    {
        if (text.Equals(string.Empty)) return null;
        string[] results = SegmentHelper.SplitBySegment(level, text);
        if (results == null || results.Length != ItemCount) return null;
        double? lat = SegmentHelper.ParseNullableDouble(results[(int)ItemOption.Lat]);
        double? lng = SegmentHelper.ParseNullableDouble(results[(int)ItemOption.Lng]);
        double? weight = SegmentHelper.ParseNullableDouble(results[(int)ItemOption.Weight]);
        // Any field that parses to no value rejects the whole point rather than defaulting it.
        if (!lat.HasValue || !lng.HasValue || !weight.HasValue) return null;
        WeightedLatLng data = new WeightedLatLng(lat.Value, lng.Value, weight.Value);
        return data;
    }

    internal static string FormatPoints(int level, List<WeightedLatLng> points)
    {
        if (points != null && points.Count > 0)
        {
            StringBuilder sb = new StringBuilder();
            for (int i = 0; i < points.Count; i++)
            {
                sb.Append(FormatPoint(level + 1, points[i]));
                // The separator goes only between items, so three points get two outer separators
                // and no trailing one.
                if (i < points.Count - 1) sb.Append(SegmentHelper.GetSegment(level));
            }
            return sb.ToString();
        }
        return string.Empty;
    }

    internal static List<WeightedLatLng> ParsePoints(int level, string text)
    {
        // Null text throws here, while empty text returns null, unlike formatting, which returns
        // an empty string.
        if (text.Equals(string.Empty)) return null;
        string[] results = SegmentHelper.SplitBySegment(level, text);
        if (results == null || results.Length < 1) return null;
        List<WeightedLatLng> data = new List<WeightedLatLng>();
        for (int i = 0; i < results.Length; i++)
        {
            WeightedLatLng item = ParsePoint(level + 1, results[i]);
            // Unreadable points are skipped, so the list can be shorter than the split count or
            // even empty.
            if (item != null)
            {
                data.Add(item);
            }
        }
        return data;
    }
}
