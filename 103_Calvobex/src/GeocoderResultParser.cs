/*
 * Rebuilds geocoder results from a level-delimited string, in the same way as the address
 * component parser. ParseResults splits at its level and parses each piece at level + 1, and
 * ParseResult splits that piece into exactly seven fields. Nested fields go one level deeper to
 * GeocoderAddressComponentParser, GeometryParser2 and SplitToStringList. Plain text fields pass
 * through NullIfPlaceholder, and PartialMatch passes through ParseNullableBool.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Geocoding;
using Calvobex.GoogleMap.Geocoding.Results;

internal class GeocoderResultParser
{
    /// <summary>
    /// Seven, one per ItemOption member. The enum order is the field order in the text, so
    /// reordering the members changes which field lands where.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof(GeocoderResultParser.ItemOption)).Length;

    internal static GeocoderResult ParseResult(int level, string text)
    {
        if (text == StringLookup.hyy("", 60437))
          return null;
        string[] strArray = SegmentHelper.SplitBySegment(level, text);
        // Any other field count gives null for the whole result.
        if (strArray == null || strArray.Length != GeocoderResultParser.ItemCount)
          return null;
        return new GeocoderResult() { AddressComponentCollection = GeocoderAddressComponentParser.ParseAddressComponents(level + 1, strArray[(int) GeocoderResultParser.ItemOption.AddressComponentCollection]), FormattedAddress = SegmentHelper.NullIfPlaceholder(strArray[(int) GeocoderResultParser.ItemOption.FormattedAddress]), Geometry = GeometryParser2.ParseGeometry(level + 1, strArray[(int) GeocoderResultParser.ItemOption.Geometry]), PartialMatch = SegmentHelper.ParseNullableBool(strArray[(int) GeocoderResultParser.ItemOption.PartialMatch]), PlaceId = SegmentHelper.NullIfPlaceholder(strArray[(int) GeocoderResultParser.ItemOption.PlaceId]), PostcodeLocalityCollection = SegmentHelper.SplitToStringList(level + 1, strArray[(int) GeocoderResultParser.ItemOption.PostcodelocalityCollection]), TypeCollection = SegmentHelper.SplitToStringList(level + 1, strArray[(int) GeocoderResultParser.ItemOption.TypeCollection]) };
    }

    internal static List<GeocoderResult> ParseResults(int level, string text)
    {
        if (text == StringLookup.hyy("", 63231))
          return null;
        string[] strArray = SegmentHelper.SplitBySegment(level, text);
        if (strArray == null || strArray.Length == 0)
          return null;
        List<GeocoderResult> geocoderResultList = new List<GeocoderResult>();
        int index = 0;
        for (; index < strArray.Length; ++index)
        {
          GeocoderResult geocoderResult = GeocoderResultParser.ParseResult(level + 1, strArray[index]);
          // Unparseable pieces are skipped, so text whose pieces are all bad gives an empty list
          // rather than null.
          if (geocoderResult != null)
            geocoderResultList.Add(geocoderResult);
        }
        return geocoderResultList;
    }

    private enum ItemOption
    {
      AddressComponentCollection,
      FormattedAddress,
      Geometry,
      PartialMatch,
      PlaceId,
      PostcodelocalityCollection,
      TypeCollection,
    }
}
