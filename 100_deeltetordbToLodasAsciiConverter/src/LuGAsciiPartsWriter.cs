/*
 * Produces the text of a LuG import file into a StringBuilder that the caller supplies. The output
 * is one header line with the Berater number, the Mandant number and the accounting month,
 * followed by one semicolon-separated line per movement-data item. SetStringBuilder, SetAllgemein
 * and SetBewegungsdatenList must be called before writing. WriteHeader must come before
 * WriteBewegungsdaten, because both append to the same builder in call order.
 */
using System.Collections.Generic;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class LuGAsciiPartsWriter
    {
        private List<Bewegungsdaten> _listOfBewegungsdaten;
        private Allgemein _allgemein;
        private StringBuilder _stringBuilder;

        public void SetAllgemein(Allgemein allgemein)
        {
            _allgemein = allgemein;
        }

        public LuGAsciiPartsWriter SetBewegungsdatenList(List<Bewegungsdaten> listOfBewegungsdaten)
        {
            _listOfBewegungsdaten = listOfBewegungsdaten;
            return this;
        }

        /// <summary>
        /// Header format is Berater;Mandant;month/year, and the month is taken from the first list
        /// item only.
        /// </summary>
        public void WriteHeader()
        {
            
            
            var abrDatum = extractAbrDatumFromFirst();
            _stringBuilder.Append(_allgemein.GetBeraterNr());
            _stringBuilder.Append(";");
            _stringBuilder.Append(_allgemein.GetMandenNummer());
            _stringBuilder.Append(";");
            _stringBuilder.Append(abrDatum);
            _stringBuilder.AppendLine();
        }

        /// <summary>
        /// Returns the first item's accounting period as a zero-padded month, a slash and the year,
        /// so month 3 yields "03/" followed by the year. A null or empty list yields an empty
        /// string, which leaves the header line ending in a semicolon.
        /// </summary>
        private string extractAbrDatumFromFirst()
        {
            string abrDatum;
            if (_listOfBewegungsdaten != null && _listOfBewegungsdaten.Count>0)
            {
                var month = _listOfBewegungsdaten[0].AbrechnungZeitraum.Month;
                var year = _listOfBewegungsdaten[0].AbrechnungZeitraum.Year;
                var monthString = month.ToString() ;
                if (month < 10)
                {
                    monthString = "0" + month;
                }
                abrDatum = monthString + "/" + year;
                return abrDatum;
            }
            else
            { 
                return string.Empty;
            }
        }

        public StringBuilder WriteBewegungsdaten()
        {
            if (_stringBuilder == null)
            {
                throw new StreamwriterNotFoundException();
            }
            AppendBewegungsdaten20List();
 
            return _stringBuilder;
        }

      
        

        private void AppendBewegungsdaten20List()
        {
            foreach (var b in _listOfBewegungsdaten)
            {
                AppendBewegungsdaten20(b);
            }
        }

        /// <summary>
        /// Field order is: Personalnummer, the day of month of the Erfassung date without padding,
        /// Ausfallschluessel, Lohnart, hours, day count, an empty field, Kostenstelle and
        /// Kostentraeger. Unlike LODAS records, there is no record-type prefix and no trailing
        /// semicolon.
        /// </summary>
        private void AppendBewegungsdaten20(Bewegungsdaten bewegungsdaten)
        {
            _stringBuilder.Append(bewegungsdaten.PersonalNummer);
            _stringBuilder.Append(";");
            _stringBuilder.Append(bewegungsdaten.Erfassung.Day);
            _stringBuilder.Append(";");
            _stringBuilder.Append(bewegungsdaten.AsKal);
            _stringBuilder.Append(";");
            _stringBuilder.Append(bewegungsdaten.LaEigene);
            _stringBuilder.Append(";");
            _stringBuilder.Append(FormatStundenToString(bewegungsdaten.StundenProTag));
            _stringBuilder.Append(";");
            // The day count uses the same two-decimal comma format as the hours, so 1 becomes
            // "1,00".
            _stringBuilder.Append(FormatStundenToString(bewegungsdaten.Tagesanzahl));
            _stringBuilder.Append(";");
            // This second semicolon leaves the seventh field empty.
            _stringBuilder.Append(";");
            _stringBuilder.Append(bewegungsdaten.Kostenstelle);
            _stringBuilder.Append(";");
            _stringBuilder.Append(bewegungsdaten.Kostentraeger);
            _stringBuilder.AppendLine();
        }

        /// <summary>
        /// The French culture supplies the comma decimal separator, and "F" gives two decimals.
        /// </summary>
        private string FormatStundenToString(double stunden)
        {
            var cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR");
            return stunden.ToString("F",cultureInfo);
        }

        public void SetStringBuilder(StringBuilder builder)
        {
            _stringBuilder = builder;
        }
    }
}
