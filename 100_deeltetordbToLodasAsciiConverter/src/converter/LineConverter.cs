/*
 * Splits one fixed-width input line into the raw text fields of a movement-data record and trims
 * each field. Null or empty lines return null without any error entry. Lines shorter than the
 * required length return null and add an ErrorItem. Error items accumulate across calls until
 * ClearErrorItems is called.
 */
using System;
using System.Collections.Generic;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.converter
{
    public class LineConverter : ILineConverter
    {
        /// <summary>
        /// Equals the sum of all field lengths (6+8+8+4+2+6+8+12+3+1 = 58), which keeps every
        /// Substring below within the line. Characters past position 58 are ignored.
        /// </summary>
        private static readonly int MinLength = 58;
        private static readonly int LengthPersonalnummer = 6;
        private static readonly int LengthErfassung = 8;
        private static readonly int LengthAbrechnung = 8;
        private static readonly int LengthLohnart = 4;
        private static readonly int LengthTag = 2;
        private static readonly int LengthStunden = 6;
        private static readonly int LengthKostenstelle = 8;
        private static readonly int LengthKostentraeger = 12;
        private static readonly int LengthAusfallschlüssel = 3;
        private static readonly int LengthTagesanzahl = 1;

        /// <summary>
        /// Read position within the current line. It is reset to zero at the start of each
        /// conversion and advanced by each field read.
        /// </summary>
        private int _actPosition;
        private List<ErrorItem> _errorItems = new List<ErrorItem>();

        /// <summary>
        /// Returns the live list, not a copy, so ClearErrorItems also empties any list a caller is
        /// holding.
        /// </summary>
        public List<ErrorItem> GetErrorItems()
        {
            return _errorItems;
        }

        public void ClearErrorItems()
        {
            _errorItems.Clear();
        }

        public BewegungsdatenRohData ToBewegungsdatenRohData(string line)
        {
            var bewegungsdaten = new BewegungsdatenRohData();
            if (string.IsNullOrEmpty(line))
            {
                return null;
            }
            if (line.Length < MinLength)
            {
                _errorItems.Add(new ErrorItem{Line = line, Errormessage = "Line to Short Exception"});
                return null;
            }
            
            _actPosition = 0;
            // Fields are read in this fixed order, and their offsets follow from it. For example,
            // Personalnummer is at 0 to 5, Erfassung at 6 to 13 and Abrechnung at 14 to 21, and
            // Tagesanzahl is the single character at 57.
            bewegungsdaten.PersonalNummer = GetSubstringAndIncreasePosition(line, LengthPersonalnummer);
            bewegungsdaten.Erfassung = GetSubstringAndIncreasePosition(line, LengthErfassung);
            bewegungsdaten.Abrechnung = GetSubstringAndIncreasePosition(line, LengthAbrechnung);
            bewegungsdaten.LohnArt = GetSubstringAndIncreasePosition(line, LengthLohnart);
            bewegungsdaten.Tag = GetSubstringAndIncreasePosition(line, LengthTag);
            bewegungsdaten.Stunden = GetSubstringAndIncreasePosition(line, LengthStunden);
            bewegungsdaten.Kostenstelle = GetSubstringAndIncreasePosition(line, LengthKostenstelle);
            bewegungsdaten.Kostentraeger = GetSubstringAndIncreasePosition(line, LengthKostentraeger);
            bewegungsdaten.Ausfallschluessel = GetSubstringAndIncreasePosition(line, LengthAusfallschlüssel);
            bewegungsdaten.Tagesanzahl = GetSubstringAndIncreasePosition(line, LengthTagesanzahl);
            _actPosition +=( LengthErfassung-1);
            return bewegungsdaten;
        }
        
      

        /// <summary>
        /// Takes lengthSubstring characters from the current position and trims surrounding spaces.
        /// It then moves the position forward by the untrimmed length, so the next field starts at
        /// the right offset.
        /// </summary>
        private string GetSubstringAndIncreasePosition(string line, int lengthSubstring)
        {
            var substring = line.Substring(_actPosition, lengthSubstring).Trim();

            _actPosition += lengthSubstring;
            return substring;
        }
    }
}
