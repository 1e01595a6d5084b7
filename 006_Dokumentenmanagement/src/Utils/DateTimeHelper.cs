using System;

namespace Dokumentenmanagement.Utils
{
    class DateTimeHelper
    {
        /// <summary>
        /// Truncates the specified date time to the specified time span.
        /// </summary>
        /// <param name="dateTime">The date time.</param>
        /// <param name="timeSpan">The granularity we want to truncate to.</param>
        /// <returns>The truncated DateTime.</returns>
        private static DateTime Truncate(DateTime dateTime, TimeSpan timeSpan)
        {
            // A zero span is returned early, because modulo by zero ticks would throw.
            if (timeSpan == TimeSpan.Zero) return dateTime;
            // MinValue and MaxValue are returned unchanged, so these sentinel values survive
            // truncation.
            if (dateTime == DateTime.MinValue || dateTime == DateTime.MaxValue) return dateTime;
            // Removes the remainder of the ticks, e.g. 10:23:15.543 with one second subtracts
            // 0.543 seconds to give 10:23:15.000.
            return dateTime.AddTicks(-(dateTime.Ticks % timeSpan.Ticks));
        }

        /// <summary>
        /// Truncates the milliseconds.
        /// </summary>
        /// <param name="dateTime">The date time, ex. "08/22/2015 10:23:15.543"</param>
        /// <returns>A new DateTime truncated to the second only, ex. "08/22/2015 10:23:15.000"</returns>
        public static DateTime TruncateMilliseconds(DateTime dateTime)
        {
            return Truncate(dateTime, TimeSpan.FromSeconds(1));
        }

        /// <summary>
        /// Truncates the seconds.
        /// </summary>
        /// <param name="dateTime">The date time, ex. "08/22/2015 10:23:15.543"</param>
        /// <returns>A new DateTime truncated to the minute only, ex. "08/22/2015 10:23:00.000"</returns>
        public static DateTime TruncateSeconds(DateTime dateTime)
        {
            return Truncate(dateTime, TimeSpan.FromMinutes(1));
        }

    }
}
