/*
 * Turns a nested segment string into transit result objects (details, lines, stops, fares,
 * agencies and vehicles) and reads travel mode and vehicle type enums. Each object parser first
 * splits its text with SegmentHelper.SplitBySegment at the given level. It then checks the part
 * count against its ItemOption enum, reads each part by that enum's position, and hands nested
 * parts to another parser at level + 1. TransitDetails reaches TransitStop, TransitLine, its
 * agencies and its vehicle this way, so the split level deepens with the tree. The object parsers
 * return null on the StringLookup value or on a wrong part count.
 */
using System;
using System.Collections.Generic;
using Calvobex.GoogleMap.Directions;
using Calvobex.GoogleMap.Directions.Results;

internal class TransitAgencyParser
{
    /// <summary>
    /// Member order is the order of the parts in the text: Name at index 0, Url at 1, Phone at 2.
    /// Reordering or adding a member changes which part each field reads.
    /// </summary>
    private enum ItemOption
    {
        Name,
        Url,
        Phone
    }

    /// <summary>
    /// Counts the enum members, so the text here must split into exactly three parts; adding a
    /// member raises the required count.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
/// <summary>
/// text must not be null, since Equals is called on it. Returns null when text equals the
/// StringLookup value or doesn't split into ItemCount parts; otherwise each part goes through
/// NullIfPlaceholder.
/// </summary>
internal static TransitAgency ParseTransitAgency(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 61008)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        var result = new TransitAgency
        {
            Name = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Name]),
            Url = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Url]),
            Phone = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Phone])
        };
        return result;
    }

/// <summary>
/// Parses each part at this level as one agency one level deeper and skips the parts that fail. For
/// example, three parts where one has the wrong field count give a two-item list. An empty outcome
/// gives null rather than an empty list.
/// </summary>
internal static List<TransitAgency> ParseTransitAgencies(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 63384)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length == 0)
            return null;
        var result = new List<TransitAgency>();
        foreach (var part in parts)
        {
            var agency = ParseTransitAgency(level + 1, part);
            if (agency != null)
                result.Add(agency);
        }
        return result.Count > 0 ? result : null;
    }
}

internal class TransitDetailsParser
{
    private enum ItemOption
    {
        ArrivalStop,
        DepartureStop,
        ArrivalTime,
        DepartureTime,
        HeadSign,
        HeadWay,
        Line,
        NumberOfStops
    }

    /// <summary>
    /// Eight members, so the text must split into exactly eight parts, read by these positions.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
/// <summary>
/// Stops, times and the line are nested values parsed at level + 1. HeadSign, HeadWay and
/// NumberOfStops are plain parts from this level's split, and the two counts are null when
/// ParseNullableInt gives null.
/// </summary>
internal static TransitDetails ParseTransitDetails(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 58405)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        var result = new TransitDetails
        {
            ArrivalStop = TransitStopParser.ParseTransitStop(level + 1, parts[(int) ItemOption.ArrivalStop]),
            DepartureStop = TransitStopParser.ParseTransitStop(level + 1, parts[(int) ItemOption.DepartureStop]),
            ArrivalTime = DirectionsDateTimeFactory.ParseDateTime(level + 1, parts[(int) ItemOption.ArrivalTime]),
            DepartureTime = DirectionsDateTimeFactory.ParseDateTime(level + 1, parts[(int) ItemOption.DepartureTime]),
            HeadSign = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.HeadSign]),
            HeadWay = SegmentHelper.ParseNullableInt(parts[(int) ItemOption.HeadWay]),
            Line = TransitLineParser.ParseTransitLine(level + 1, parts[(int) ItemOption.Line]),
            NumberOfStops = SegmentHelper.ParseNullableInt(parts[(int) ItemOption.NumberOfStops])
        };
        return result;
    }
}

internal class TransitFareParser
{
    private enum ItemOption
    {
        Currency,
        Value
    }

    /// <summary>
    /// With two members, parts[0] is the currency and parts[1] the value, which is read by
    /// ParseNullableDouble.
    /// </summary>
    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
internal static TransitFare ParseTransitFare(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 59863)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        var result = new TransitFare
        {
            Currency = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Currency]),
            Value = SegmentHelper.ParseNullableDouble(parts[(int) ItemOption.Value])
        };
        return result;
    }
}

internal class TransitLineParser
{
    private enum ItemOption
    {
        Name,
        ShortName,
        TransitAgencyCollection,
        Url,
        Icon,
        Color,
        TextColor,
        Vehicle
    }

    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
/// <summary>
/// The agency collection splits at level + 1 and each agency inside it at level + 2; the vehicle is
/// also parsed at level + 1. Color and TextColor come from ColorParser.Resolve rather than being
/// kept as strings.
/// </summary>
internal static TransitLine ParseTransitLine(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 62613)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        var result = new TransitLine
        {
            Name = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Name]),
            ShortName = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.ShortName]),
            TransitAgencyCollection = TransitAgencyParser.ParseTransitAgencies(level + 1, parts[(int) ItemOption.TransitAgencyCollection]),
            Url = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Url]),
            Icon = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Icon]),
            Color = ColorParser.Resolve(parts[(int) ItemOption.Color]),
            TextColor = ColorParser.Resolve(parts[(int) ItemOption.TextColor]),
            Vehicle = TransitVehicleParser.ParseTransitVehicle(level + 1, parts[(int) ItemOption.Vehicle])
        };
        return result;
    }
}

internal class TransitStopParser
{
    private enum ItemOption
    {
        Name,
        Location
    }

    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
/// <summary>
/// The stop's Location part is handed to CoordinateFormatter.ParseLatLng one level deeper than the
/// name.
/// </summary>
internal static TransitStop ParseTransitStop(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 63526)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        var result = new TransitStop
        {
            Name = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Name]),
            Location = CoordinateFormatter.ParseLatLng(level + 1, parts[(int) ItemOption.Location])
        };
        return result;
    }
}

internal class TransitVehicleParser
{
    private enum ItemOption
    {
        Name,
        Type,
        Icon,
        LocalIcon
    }

    private static readonly int ItemCount = Enum.GetValues(typeof (ItemOption)).Length;
internal static TransitVehicle ParseTransitVehicle(int level, string text)
    {
        if (text.Equals(StringLookup.hyy("", 60849)))
            return null;

        var parts = SegmentHelper.SplitBySegment(level, text);
        if (parts.Length != ItemCount)
            return null;
        // Type is read as an integer and converted by VehicleTypeParser; the other three parts
        // stay strings.
        var result = new TransitVehicle
        {
            Name = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Name]),
            Type = VehicleTypeParser.ParseVehicleType(parts[(int) ItemOption.Type]),
            Icon = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.Icon]),
            LocalIcon = SegmentHelper.NullIfPlaceholder(parts[(int) ItemOption.LocalIcon])
        };
        return result;
    }
}

internal class TravelModeParser
{
/// <summary>
/// Reads the text as an integer and casts it straight to the enum, so the text carries the member's
/// numeric value. When ParseNullableInt gives null, the result is null.
/// </summary>
internal static TravelModeOption? ParseTravelMode(string text)
    {
        var value = SegmentHelper.ParseNullableInt(text);
        return value.HasValue ? (TravelModeOption) value.Value : (TravelModeOption?) null;
    }
}

internal class VehicleTypeParser
{
/// <summary>
/// Works like ParseTravelMode, but for VehicleTypeOption.
/// </summary>
internal static VehicleTypeOption? ParseVehicleType(string text)
    {
        var value = SegmentHelper.ParseNullableInt(text);
        return value.HasValue ? (VehicleTypeOption) value.Value : (VehicleTypeOption?) null;
    }
}
