/*
 * Builds aspect ratings from segment-delimited text. A list bag is split at the given depth, and
 * each piece is split one level deeper into a rating and a type. Input equal to the literal text
 * null, or a piece with the wrong field count, yields null instead of an object.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Places;

internal static class AspectRatingParser {
    /// <summary>
    /// Field count a single rating bag must split into, taken from the enum so it follows its
    /// members; here 2.
    /// </summary>
    private static readonly int PropertyBagLength = Enum.GetValues(typeof(ItemOption)).Length;

    private enum ItemOption {
        Rating = 0,
        Type = 1
    }

    internal static PlaceAspectRating ParseAspectRating(int propertyDepth, string jsonPropertyBag) {

        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values == null || values.Length != PropertyBagLength) return null;

        return new PlaceAspectRating {
            Rating = SegmentHelper.ParseNullableInt(values[(int) ItemOption.Rating]),
            Type = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.Type])
        };
    }

    internal static List<PlaceAspectRating> ParseAspectRatings(int propertyDepth, string jsonPropertyBag) {
        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values.Length == 0) return null;

        var list = new List<PlaceAspectRating>();
        foreach (var propertyBag in values) {
            // Each element is parsed one depth deeper, and elements that do not split into exactly
            // two fields are dropped, so the list can be shorter than the input.
            var initializedClass = ParseAspectRating(propertyDepth + 1, propertyBag);
            if (initializedClass != null) list.Add(initializedClass);
        }

        return list;
    }
}
