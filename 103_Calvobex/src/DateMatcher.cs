/*
 * Tests whether a date falls on 1 January, year 1, ignoring time.
 */
using System;

#region Classes

internal class DateMatcher
{
    #region Methods
    internal static bool IsMatchingDate(DateTime date)
    {
        return date.Year == 1 && date.Month == 1 && date.Day == 1;
    }
    #endregion
}

#endregion Classes
