/*
 * Extension methods that round a DateTime down to whole seconds or whole minutes by removing the
 * remainder of its ticks.
 */
using System;

namespace AbgleichVelvelor.Lib.Utils
{
    internal static class DateTimeExtension
    {
        /// <summary>
        /// Abschneiden
        /// </summary>
        private static DateTime Truncate(this DateTime dateTime, TimeSpan timeSpan)
        {
            if (timeSpan == TimeSpan.Zero) return dateTime;
            if (dateTime == DateTime.MinValue || dateTime == DateTime.MaxValue)
                return dateTime; // do not modify "guard" values

            // e.g. 10:15:42.750 with one second: Ticks % 10,000,000 is the 0.75 s part, which
            // leaves 10:15:42; AddTicks keeps the Kind.
            return dateTime.AddTicks(-(dateTime.Ticks % timeSpan.Ticks));
        }

        /// <summary>
        /// Truncate Milliseconds
        /// </summary>
        public static DateTime TruncateMilliseconds(this DateTime dateTime)
        {
            return Truncate(dateTime, TimeSpan.FromSeconds(1));
        }

        public static DateTime TruncateSeconds(this DateTime dateTime)
        {
            return Truncate(dateTime, TimeSpan.FromMinutes(1));
        }
    }
}
