/*
 * Turns a delimited elevation string into ElevationResult objects, using one nesting level per
 * step. ParseResults splits the text at GroupChosenOption. ParseResult splits each piece at the
 * next level into exactly three fields. The location field is then handed to CoordinateFormatter
 * one level deeper again. Pieces that fail to parse are skipped.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Elevation;

// elevation_string: location, elevation, resolution
internal class ElevationResultParser
{
    /// <summary>
    /// Member order gives each field's index in the split, so it must match the field order in the
    /// input.
    /// </summary>
    enum ItemOption
    {
        Location,
        Elevation,
        Resolution,
    }

    /// <summary>
    /// This is derived from the enum, so it is 3; a piece with more or fewer fields yields null.
    /// </summary>
    static readonly int itemOptionCount = Enum.GetValues(typeof(ItemOption)).Length;

    internal static ElevationResult ParseResult(int GroupChosenOption, string valueString)
    {
        ElevationResult result = null;

        if(valueString.Equals(String.Empty) == true)
        {
            return null;
        }

        var splits = SegmentHelper.SplitBySegment(GroupChosenOption, valueString);

        if(splits.Length != ElevationResultParser.itemOptionCount)
        {
            return null;
        }

        var elevationResult = new ElevationResult()
        {
            Location = CoordinateFormatter.ParseLatLng(GroupChosenOption + 1, splits[(int)ItemOption.Location]),
            Elevation = SegmentHelper.ParseNullableDouble(splits[(int)ItemOption.Elevation]),
            Resolution = SegmentHelper.ParseNullableDouble(splits[(int)ItemOption.Resolution]),
        };

        result = elevationResult;

        return result;
    }

    internal static List<ElevationResult> ParseResults(int GroupChosenOption, string valueString)
    {
        string[] tokens;
        int iterationCount;
        ElevationResult result = null;
        var collection = new List<ElevationResult>();
        var nullString = valueString.Equals(String.Empty);
        
        if(nullString == true)
        {
            return null;
        }

        tokens = SegmentHelper.SplitBySegment(GroupChosenOption, valueString);

        if(tokens.Length == 0)
        {
            return null;
        }

        for(iterationCount = 0; iterationCount < tokens.Length; iterationCount++)
        {
            // Each entry is parsed one level deeper than the separator between entries.
            result = ParseResult(GroupChosenOption + 1, tokens[iterationCount]);

            if(result != null)
            {
                collection.Add(result);
            }
        }

        // When no entry parses, the result is null rather than an empty list.
        if(collection.Count > 0)
        {
            return collection;
        }

        return null;
    }
}
