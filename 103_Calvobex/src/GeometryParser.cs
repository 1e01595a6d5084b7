/*
 * Parses a geometry bag by splitting it at the given depth into exactly two parts, a location and
 * a viewport, and hands each part to its own parser one depth deeper; the literal text null or any
 * other part count returns null.
 */
using System;
using Calvobex.GoogleMap.Places;

internal static class GeometryParser {
    private static readonly int PropertyBagLength = Enum.GetValues(typeof(ItemOption)).Length;

    private enum ItemOption {
        Location = 0,
        Viewport = 1
    }

    internal static PlaceGeometry ParseGeometry(int propertyDepth, string jsonPropertyBag) {

        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values == null || values.Length != PropertyBagLength) return null;

        return new PlaceGeometry {
            Location = CoordinateFormatter.ParseLatLng(propertyDepth + 1,
                values[(int) ItemOption.Location]),
            Viewport = BoundsFormatter.ParseBounds(propertyDepth + 1,
                values[(int) ItemOption.Viewport])
        };
    }
}
