/*
 * Maps a DayOfWeek to the two-letter German weekday abbreviation written in LODAS type 20 records.
 */
using System;

namespace de.eltetor.dbToLodasAsciiConverter.controller.converter
{
    public static class DayOfWeekConverter
    {
        public static string ToShortString(DayOfWeek dayOfWeek)
        {
            string retWeek;
            switch (dayOfWeek)
            {
                case DayOfWeek.Monday:
                    retWeek = "Mo";
                    break;
                case DayOfWeek.Tuesday:

                    retWeek = "Di";
                    break;
                case DayOfWeek.Wednesday:
                    retWeek = "Mi";
                    break;
                case DayOfWeek.Thursday:
                    retWeek = "Do";
                    break;
                case DayOfWeek.Friday:
                    retWeek = "Fr";
                    break;
                case DayOfWeek.Saturday:
                    retWeek = "Sa";
                    break;
                // Sunday falls to this default, as would any value outside the named days, so the
                // result is never null.
                default:
                    retWeek ="So";
                    break;

            }

            return retWeek;
        }
    }
}
