/*
 * Looks up time zones in a cached list of the system's zones, finding a zone's position by Id,
 * display name or standard name and returning the zone at that position. Each lookup runs a linear
 * scan with case-sensitive ordinal matching and throws a plain Exception when nothing matches.
 */
using System;
using System.Collections.Concurrent;
using System.Linq;

internal class TimeZoneLookup

{
    /// <summary>
    /// The static constructor fills this once, and every lookup indexes into the same snapshot.
    /// </summary>
    private static readonly System.Collections.ObjectModel.ReadOnlyCollection<TimeZoneInfo> timezones;

    static TimeZoneLookup()
    {
        timezones = TimeZoneInfo.GetSystemTimeZones();
    }

    internal static Int32 FindCurrentZoneIndex()
    {
        // Matches the local zone by its standard name only, so this throws if no cached zone has
        // that name.
        Int32 tz_id = FindIndexByStandardName(TimeZone.CurrentTimeZone.StandardName);

        return tz_id;
    }

    internal static Int32 FindIndexById(string windowsId)
    {
        Int32 i = 1;
        for (; i < timezones.Count; ++i)            
            if (timezones[i].Id.Equals(windowsId))
                break;            

        // i reaches Count only when no zone matched, which tells a hit from a miss.
        if (i < timezones.Count)
            return i;
        else
            throw new Exception();
    }

    internal static System.TimeZoneInfo FindZoneById(string windowsId)
    {
        TimeZoneInfo timezoneinfo;
        timezoneinfo = timezones[FindIndexById(windowsId)];

        return timezoneinfo;
    }

    internal static System.TimeZoneInfo FindZoneByDisplayName(string displayName)
    {
        TimeZoneInfo timezoneinfo;
        timezoneinfo = timezones[FindIndexByDisplayName(displayName)];

        return timezoneinfo;
    }

    internal static System.TimeZoneInfo FindZoneByStandardName(string standardName)
    {
        TimeZoneInfo timezoneinfo;
        timezoneinfo = timezones[FindIndexByStandardName(standardName)];

        return timezoneinfo;
    }

    internal static Int32 FindIndexByDisplayName(string tmname)
    {
        Int32 i = 1;
        for (;
            i < timezones.Count;
            ++i)
            if (timezones[i].DisplayName.Equals(tmname))
                break;
            else
                continue;

        if (i < timezones.Count)
            return i;
        else
            throw new Exception();
    }

    internal static Int32 FindIndexByStandardName(string tmname)
    {
        Int32 i = 1;
        for (;
            i < timezones.Count;
            ++i)
            if (timezones[i].StandardName.Equals(tmname))
                break;
            else
                continue;

        if (i < timezones.Count)
            return i;
        else
            throw new Exception();
    }
}
