/*
 * Returns the ISO 8601 week number of a date.
 */
using System;
using System.Globalization;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public static class ISOWeek
    {
        public static int GetWeekOfYear(DateTime date)
        {
            var calendar = CultureInfo.InvariantCulture.Calendar;
            var day = calendar.GetDayOfWeek(date);
            var dateTime = date;
            // Moving Monday to Wednesday forward to that week's Thursday makes the four-day rule
            // count the week by its Thursday's year. A late-December Monday whose Thursday lies in
            // January therefore gets week 1.
            if (day >= DayOfWeek.Monday && day <= DayOfWeek.Wednesday)
            {
                dateTime = dateTime.AddDays(3.0);
            }

            return calendar.GetWeekOfYear(dateTime, CalendarWeekRule.FirstFourDayWeek, DayOfWeek.Monday);
        }
    }
}
