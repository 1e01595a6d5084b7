/*
 * Turns a nullable rank option into text through its integer value, and a null option is passed on
 * as null.
 */
using System;
using Calvobex.GoogleMap.Places;

internal static class RankByFormatter {
    internal static string FormatRankBy(this RankByOption? rankByOption) {
        var rankByOptionValue = rankByOption == null ? null : (int?) Convert.ToInt32(rankByOption.GetValueOrDefault());

        return SegmentHelper.BoolToText(rankByOptionValue);
    }
}
