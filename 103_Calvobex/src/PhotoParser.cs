/*
 * Builds photos from segment-delimited text. A list bag is split at one depth, each photo one
 * depth deeper into four fields, and the attributions field one depth deeper again into strings.
 * Input equal to the literal text null, or with the wrong field count, gives null.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Places;

internal static class PhotoParser {
    private static readonly int PropertyBagLength = Enum.GetValues(typeof(ItemOption)).Length;

    /// <summary>
    /// Member order is the field order in the split bag, so reordering members changes which piece
    /// each property reads.
    /// </summary>
    private enum ItemOption {
        Url = 0,
        Height = 1,
        Width = 2,
        HtmlAttributions = 3
    }

    internal static PlacePhoto ParsePhoto(int propertyDepth, string jsonPropertyBag) {

        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values == null || values.Length != PropertyBagLength) return null;

        return new PlacePhoto {
            Url = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.Url]),
            Height = SegmentHelper.ParseNullableInt(values[(int) ItemOption.Height]),
            Width = SegmentHelper.ParseNullableInt(values[(int) ItemOption.Width]),
            HtmlAttributions = SegmentHelper.SplitToStringList(propertyDepth + 1,
                values[(int) ItemOption.HtmlAttributions])
        };
    }

    internal static List<PlacePhoto> ParsePhotos(int propertyDepth, string jsonPropertyBag) {
        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        // No segments returns null rather than an empty list, while a list whose every element
        // fails to parse comes back empty.
        if (values == null || values.Length == 0) return null;

        var list = new List<PlacePhoto>();
        foreach (var propertyBag in values) {
            var initializedClass = ParsePhoto(propertyDepth + 1, propertyBag);
            if (initializedClass != null) list.Add(initializedClass);
        }

        return list;
    }
}
