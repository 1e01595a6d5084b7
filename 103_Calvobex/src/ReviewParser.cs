/*
 * Parses reviews from segment-delimited text. A list is split at one depth, each review one depth
 * deeper into five fields, and the aspects field is parsed as an aspect rating list one further
 * depth down. Input equal to the literal text null, or with a field count other than five, yields
 * null.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Places;

internal static class ReviewParser {
    private static readonly int PropertyBagLength = Enum.GetValues(typeof(ItemOption)).Length;

    private enum ItemOption {
        Aspects = 0,
        AuthorName = 1,
        AuthorUrl = 2,
        Language = 3,
        Text = 4
    }

    internal static PlaceReview ParseReview(int propertyDepth, string jsonPropertyBag) {

        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values == null || values.Length != PropertyBagLength) return null;

        // Depths stack through the calls. For a review list at depth 0, each review splits at 1,
        // its aspect list at 2 and each single rating at 3, so every level must use its own
        // segment.
        return new PlaceReview {
            Aspects = AspectRatingParser.ParseAspectRatings(propertyDepth + 1,
                values[(int) ItemOption.Aspects]),
            AuthorName = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.AuthorName]),
            AuthorUrl = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.AuthorUrl]),
            Language = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.Language]),
            Text = SegmentHelper.NullIfPlaceholder(values[(int) ItemOption.Text])
        };
    }

    internal static List<PlaceReview> ParseReviews(int propertyDepth, string jsonPropertyBag) {
        if (jsonPropertyBag.Equals(@"null")) return null;

        var values = SegmentHelper.SplitBySegment(propertyDepth, jsonPropertyBag);

        if (values == null || values.Length == 0) return null;

        var list = new List<PlaceReview>();
        foreach (var propertyBag in values) {
            var initializedClass = ParseReview(propertyDepth + 1, propertyBag);
            if (initializedClass != null) list.Add(initializedClass);
        }

        return list;
    }
}
