/*
 * Rebuilds a geocoder geometry from a string split by the segment that Salt selects. The bounds,
 * location and viewport parts are parsed with Salt + 1, and the location type part is parsed as a
 * nullable number.
 */
using System;
using Calvobex.GoogleMap.Geocoding;

internal class GeometryParser2
{

    private enum ItemOption
    {
        Bounds,
        Location,
        LocationType,
        Viewport
    }
    private static readonly int OptionsLength = Enum.GetValues(typeof(ItemOption)).Length;


    internal static GeocoderGeometry ParseGeometry(int Salt, string Item)
    {
        GeocoderGeometry csharp = null;
        if (Item == StringLookup.hyy("", 57909))
            return csharp;
        var array = SegmentHelper.SplitBySegment(Salt, Item);
        // A null split, or any part count other than four, gives null.
        if ((array == null) || (array.Length != OptionsLength))
            return csharp;
        // An enum's hash code is its underlying value, so the LocationType and Viewport indexes
        // are 2 and 3.
        csharp = new GeocoderGeometry
        {
            Bounds = BoundsFormatter.ParseBounds(Salt + 1, array[0]),
            Location = CoordinateFormatter.ParseLatLng(Salt + 1, array[1]),
            LocationType = LocationTypeParser.ParseLocationType(array[ItemOption.LocationType.GetHashCode()]),
            Viewport = BoundsFormatter.ParseBounds(Salt + 1, array[ItemOption.Viewport.GetHashCode()])
        };
        return csharp;
    }
}
