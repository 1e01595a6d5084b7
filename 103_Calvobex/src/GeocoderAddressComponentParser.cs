/*
 * Turns a level-delimited string back into address component objects. The list parser splits the
 * text at its level and hands each piece to the single-component parser one level deeper, which
 * splits it into exactly three fields. A fixed lookup string at either level means null.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Geocoding;

internal class GeocoderAddressComponentParser
{
    /// <summary>
    /// Taken from the enum, so adding a member to ItemOption changes how many fields a piece must
    /// have.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof(GeocoderAddressComponentParser.ItemOption)).Length;

    internal static GeocoderAddressComponent ParseAddressComponent (int level, string text)
    {
        if (text.Equals (StringLookup.hyy ("", 57899)))
          return null;
        string[] strArray = SegmentHelper.SplitBySegment(level, text);
        // A piece with any other field count, for example two or four, yields null rather than a
        // partial component.
        if (strArray == null || strArray.Length != GeocoderAddressComponentParser.ItemCount)
          return null;
        return new GeocoderAddressComponent() { LongName = SegmentHelper.NullIfPlaceholder(strArray[(int) GeocoderAddressComponentParser.ItemOption.LongName]), ShortName = SegmentHelper.NullIfPlaceholder(strArray[(int) GeocoderAddressComponentParser.ItemOption.ShortName]), Types = SegmentHelper.SplitToStringList(level + 1, strArray[(int) GeocoderAddressComponentParser.ItemOption.Types]) };
    }

    internal static List<GeocoderAddressComponent> ParseAddressComponents (int level, string text)
    {
        if (text.Equals (StringLookup.hyy ("", 58297)))
          return null;
        string[] strArray = SegmentHelper.SplitBySegment(level, text);
        if (strArray == null || strArray.Length == 0)
          return null;
        List<GeocoderAddressComponent> geocoderAddressComponentList = new List<GeocoderAddressComponent>();
        int index = 0;
        for (; index < strArray.Length; ++index)
        {
          GeocoderAddressComponent geocoderAddressComponent = GeocoderAddressComponentParser.ParseAddressComponent(level + 1, strArray[index]);
          // Malformed pieces are dropped silently, so the list can be shorter than the number of
          // pieces, or even empty.
          if (geocoderAddressComponent != null)
            geocoderAddressComponentList.Add(geocoderAddressComponent);
        }
        return geocoderAddressComponentList;
    }

    private enum ItemOption
    {
      LongName,
      ShortName,
      Types,
    }
}
