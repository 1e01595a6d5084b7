/*
 * Converts a nullable price level to text through its integer value and back, with null passing
 * through in both directions.
 */
using System;
using Calvobex.GoogleMap.Places;

internal static class PriceLevelConverter {
    internal static string FormatPriceLevel(this PriceLevelOption? priceLevelOption) {
        int? priceLevelOptionValue = priceLevelOption == null ? null : (int?) Convert.ToInt32(priceLevelOption.GetValueOrDefault());

        return SegmentHelper.BoolToText(priceLevelOptionValue);
    }

    internal static PriceLevelOption? ParsePriceLevel(string priceLevelOptionValue) {
        var priceLevelOption = SegmentHelper.ParseNullableInt(priceLevelOptionValue);
        if (priceLevelOption == null) return null;

        // The cast does not check that the number is a defined member, so any integer is kept as
        // it is.
        return (PriceLevelOption) priceLevelOption.Value;
    }
}
