/*
 * Builds the text of a LODAS ASCII import file, section by section, into a StringBuilder that the
 * caller supplies. SetStringBuilder must be called first, and SetAllgemein as well before the
 * header is written. Each Write method appends to that same builder and returns it, so the section
 * order in the file is the order in which the caller invokes WriteAllgemein,
 * WriteSatzbeschreibungen and WriteBewegungsdaten. The Satzbeschreibung section declares the field
 * layout of record types 20 and 21. Each movement-data item is then written as a
 * semicolon-separated type 20 record in the declared order.
 */
using System.Collections.Generic;
using System.Text;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class LodasAsciiPartsWriter
    {
        /// <summary>
        /// Holds the header values, which only WriteAllgemein and its Append helpers read.
        /// </summary>
        private Allgemein _allgemein;
        /// <summary>
        /// Shared output target that stays null until SetStringBuilder is called; while it is null,
        /// every Write method throws StreamwriterNotFoundException.
        /// </summary>
        private StringBuilder _builder;

        public void SetAllgemein(Allgemein allgemein)
        {
            _allgemein = allgemein;
        }

        public StringBuilder WriteAllgemein()
        {
            if (_allgemein == null)
            {
                throw new AllgemeinNotFoundException();
            }
            
            if (_builder == null)
            {
                throw new StreamwriterNotFoundException();
            }
            _builder.AppendLine("[Allgemein]");
            // Ziel is always written, even when its value is empty. Each following key is written
            // only when its value is non-null and non-empty, so a missing setting leaves no line
            // at all.
            AppendTarget();
            AppendVersionSst();
            AppendBeraterNummer();
            AppendMandantenNummer();
            AppendDatumsFormat();
            Appendstringbegrenzer();
            // A blank line separates the header from the next section.
            _builder.AppendLine("");
            return _builder;
        }

        private void Appendstringbegrenzer()
        {
            if (!string.IsNullOrEmpty(_allgemein.GetStringbegrenzer()))
            {
                _builder.Append("stringbegrenzer=");
                _builder.Append(_allgemein.GetStringbegrenzer());
                _builder.AppendLine();
            }
        }

        private void AppendDatumsFormat()
        {
            if (!string.IsNullOrEmpty(_allgemein.GetDatumsFormat()))
            {
                _builder.Append("Datumsformat=");
                _builder.Append(_allgemein.GetDatumsFormat());
                _builder.AppendLine();
            }
        }

        private void AppendMandantenNummer()
        {
            if (!string.IsNullOrEmpty(_allgemein.GetMandenNummer()))
            {
                _builder.Append("MandantenNr=");
                _builder.Append(_allgemein.GetMandenNummer());
                _builder.AppendLine();
               
            }
        }

        private void AppendBeraterNummer()
        {
            if (!string.IsNullOrEmpty(_allgemein.GetBeraterNr()))
            {
                _builder.Append("BeraterNr=");
                _builder.Append(_allgemein.GetBeraterNr());
                _builder.AppendLine();
                
            }
        }

        private void AppendVersionSst()
        {
            if (!string.IsNullOrEmpty(_allgemein.getVersion_SST()))
            {
                _builder.Append("Version_SST=");
                _builder.Append(_allgemein.getVersion_SST());
                _builder.AppendLine();
                
            }
        }

        private void AppendTarget()
        {
            _builder.Append("Ziel=");
            _builder.Append(_allgemein.GetTarget());
            _builder.AppendLine();
        }

        public StringBuilder WriteSatzbeschreibungen()
        {
            if (_builder == null)
            {
                throw new StreamwriterNotFoundException();
            }
            _builder.AppendLine("[Satzbeschreibung]");
            AppendDescription();
            // The type 20 layout declared here must match the field order that
            // AppendBewegungsdaten20 writes, so changing one means changing the other.
            // WriteBewegungsdaten emits only type 20 records.
            AppendDescriptionFor20();
            AppendDescriptionFor21();
            return _builder;
        }

        private void AppendDescriptionFor21()
        {
            _builder.AppendLine("21; u_lod_bwd_buchung_standard; pnr#bwd;abrechnung_zeitraum#bwd;bs_wert_butab#bwd;bs_nr#bwd;la_eigene#bwd;");
        }

        private void AppendDescriptionFor20()
        {
            _builder.AppendLine("20; u_lod_bwd_buchung_kalendarium; pnr#bwd;abrechnung_zeitraum#bwd;kalendertag#bwd;kalenderwoche#bwd;wochentag#kal;stunden_pro_tag#bwd;as_kal#bwd;la_eigene#bwd;kostenstelle#bwd;kostentraeger#bwd;");
        }

        private void AppendDescription()
        {
            _builder.AppendLine("*Satzbeschreibungen für die Erfassung von Bewegungsdaten (Kalendarium- und Standard-Tabellen)");
        }

        public StringBuilder WriteBewegungsdaten(List<Bewegungsdaten> listBewegungsdaten)
        {
            if (_builder == null)
            {
                throw new StreamwriterNotFoundException();
            }
            _builder.AppendLine("[Bewegungsdaten]");
            _builder.AppendLine();
            AppendBewegungsdaten20Description();
            // A null list makes the foreach throw. An empty list yields the section heading and
            // the comment line with no records.
            AppendBewegungsdaten20List(listBewegungsdaten);
            return _builder;
        }
        

        private  void AppendBewegungsdaten20List(List<Bewegungsdaten> listBewegungsdaten)
        {
            foreach (var b in listBewegungsdaten)
            {
                AppendBewegungsdaten20(b);
            }
        }

        /// <summary>
        /// Writes one type 20 record: the record type, then the ten fields in the order the type 20
        /// Satzbeschreibung declares. Each field is followed by a semicolon, including the last
        /// one.
        /// </summary>
        private void AppendBewegungsdaten20(Bewegungsdaten bewegungsdaten)
        {
            _builder.Append("20");
            _builder.Append(";");
            _builder.Append(bewegungsdaten.PersonalNummer);
            _builder.Append(";");
            // Formats with the invariant culture so the separators are literal slashes on any
            // machine: a two-digit day, a two-digit month and a four-digit year.
            var datum = bewegungsdaten.AbrechnungZeitraum.ToString("dd/MM/yyyy",
                System.Globalization.CultureInfo.InvariantCulture);
            _builder.Append(datum);
            _builder.Append(";");
            _builder.Append(bewegungsdaten.Kalendertag);
            _builder.Append(";");
            _builder.Append(bewegungsdaten.Kalenderwoche);
            _builder.Append(";");
            // The weekday is written as a two-letter German abbreviation taken from
            // DayOfWeekConverter.
            _builder.Append(converter.DayOfWeekConverter.ToShortString(bewegungsdaten.Wochentag));
            _builder.Append(";");
            _builder.Append(formatStundenToString(bewegungsdaten.StundenProTag));
            _builder.Append(";");
            _builder.Append(bewegungsdaten.AsKal);
            _builder.Append(";");
            _builder.Append(bewegungsdaten.LaEigene);
            _builder.Append(";");
            _builder.Append(bewegungsdaten.Kostenstelle);
            _builder.Append(";");
            _builder.Append(bewegungsdaten.Kostentraeger);
            _builder.AppendLine(";");
        }

        /// <summary>
        /// The French culture gives a comma as the decimal separator, and the "F" format gives two
        /// decimals, so 7.5 hours becomes "7,50".
        /// </summary>
        private string formatStundenToString(double stunden)
        {
            var cultureInfo = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR");
            return stunden.ToString("F",cultureInfo);
        }

        private void AppendBewegungsdaten20Description()
        {
            _builder.AppendLine("*Bewegungsdaten zur Weitergabe von Kalendariumsdaten");
        }

        public void SetStringBuilder(StringBuilder builder)
        {
            _builder = builder;
        }
    }
}
