/*
 * Checks whether a time lies within the given hours of UtcNow, past or future.
 */
using System;

internal static class DateTimeExtensions {
    internal static bool IsWithinHours(this DateTime d, double hours) {
        var h = Math.Abs((DateTime.UtcNow - d).TotalHours);
        return h <= hours;
    }
}
