/*
 * Converts the trimmed text fields of one fixed-width line into typed movement data.
 * Personalnummer and Lohnart become integers, dates are read from yyyyMMdd, and hours and day
 * count become doubles. Parsing failures throw and are not caught here.
 */
using System;
using System.Globalization;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.converter
{
    public class BewegungsdatenRohDataRohDataConverter : IBewegungsdatenRohDataConverter
    {
        public Bewegungsdaten ToBewegungsdaten(BewegungsdatenRohData rohData)
        {
            if (rohData == null)
            {
                return null;
            }

            var bewegungsdaten = new Bewegungsdaten
            {
                PersonalNummer = int.Parse(rohData.PersonalNummer)
            };
            bewegungsdaten.SetAbrechnungsdatum(ToDateTime(rohData.Abrechnung));
            bewegungsdaten.Erfassung = ToDateTime(rohData.Erfassung);
            bewegungsdaten.AsKal = rohData.Ausfallschluessel;
            bewegungsdaten.LaEigene = int.Parse(rohData.LohnArt);
            bewegungsdaten.StundenProTag = ToDouble(rohData.Stunden);
            bewegungsdaten.Kostenstelle = rohData.Kostenstelle;
            bewegungsdaten.Kostentraeger = rohData.Kostentraeger;
            bewegungsdaten.Tagesanzahl = ToDouble(rohData.Tagesanzahl);
            return bewegungsdaten;



        }

        /// <summary>
        /// The format is exact, so the eight-character fields cut by LineConverter must hold year,
        /// month and day with no separators.
        /// </summary>
        public DateTime ToDateTime(string datum)
        {
            return DateTime.ParseExact(datum,
                "yyyyMMdd", CultureInfo.InvariantCulture);
        }
        
        public double ToDouble(string doubleAsstring)
        {
            // NumberStyles.Any with the invariant culture reads a dot as the decimal point and a
            // comma as a group separator. So "7.5" gives 7.5, but "1,5" gives 15.
            return double.Parse(doubleAsstring, NumberStyles.Any, CultureInfo.InvariantCulture);
        }
    }
}
