/*
 * Parsed movement record for one personnel number and day, holding hours, wage type, day count and
 * cost assignment. SetAbrechnungsdatum splits one date into month, day, ISO week and weekday
 * fields. CompareTo serves only as an equality test over most fields.
 */
using System;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class Bewegungsdaten : IComparable<Bewegungsdaten>
    {
        public int PersonalNummer { get; set; }
        public DateTime Erfassung { get; set; }
        public DateTime AbrechnungZeitraum { get; set; }
        public int Kalendertag { get; set; }
        public int Kalenderwoche { get; set; }
        public DayOfWeek Wochentag { get; set; }
        public double StundenProTag { get; set; }
        public string AsKal { get; set; }
        public int LaEigene { get; set; }
        public double Tagesanzahl { get; set; }
        public string Kostenstelle { get; set; }
        public string Kostentraeger { get; set; }

        public void SetAbrechnungsdatum(DateTime abrechnungsdatum)
        {
            // Normalises the date to the first of its month, so a date on the 17th stores day 1 of
            // that month here and 17 in Kalendertag.
            AbrechnungZeitraum = new DateTime(abrechnungsdatum.Year, abrechnungsdatum.Month, 1);
            Kalendertag = abrechnungsdatum.Day;
            Kalenderwoche = ISOWeek.GetWeekOfYear(abrechnungsdatum);
            Wochentag = abrechnungsdatum.DayOfWeek;
        }

        /// <summary>
        /// Returns 0 only when every compared field matches and -1 otherwise, never a positive
        /// value, so it gives no sort order. Kostenstelle and Kostentraeger are not compared, and a
        /// null AsKal on this instance throws.
        /// </summary>
        public int CompareTo(Bewegungsdaten other)
        {
            if (PersonalNummer == other.PersonalNummer && Kalenderwoche == other.Kalenderwoche && Kalendertag == other.Kalendertag)
            {
                if (StundenProTag.Equals(other.StundenProTag) && LaEigene == other.LaEigene && Erfassung == other.Erfassung && AbrechnungZeitraum == other.AbrechnungZeitraum)
                {
                    if (Wochentag.Equals(other.Wochentag) && AsKal.Equals(other.AsKal) && Tagesanzahl.Equals(other.Tagesanzahl))
                    {
                        return 0;
                    }
                }
            }

            return -1;
        }
    }
}
