/*
 * Raw movement record with every field still held as an unparsed string. ToString prints one
 * labelled line per field. CompareTo reports whether two records match on all ten fields.
 */
using System;

namespace de.eltetor.dbToLodasAsciiConverter.entity
{
    public class BewegungsdatenRohData : IComparable<BewegungsdatenRohData>
    {
        public string PersonalNummer { get; set; }
        public string Erfassung { get; set; }
        public string Abrechnung { get; set; }
        public string LohnArt { get; set; }
        public string Tag { get; set; }
        public string Stunden { get; set; }
        public string Kostenstelle { get; set; }
        public string Kostentraeger { get; set; }
        public string Ausfallschluessel { get; set; }
        public string Tagesanzahl { get; set; }

        public override string ToString()
        {
            // Each field is written as "Label: value" followed by a newline, so a null field
            // appears as an empty value.
            return "BewegungsdatenRohData\n" +
                "Personalnummer: "+PersonalNummer+"\n" +
                "Erfassung: "+Erfassung+"\n" +
                "Abrechnung: "+Abrechnung+"\n" +
                "LohnArt: "+LohnArt+"\n" +
                "Tag: "+Tag+"\n" +
                "Stunden: "+Stunden+"\n" +
                "Kostenstelle: "+Kostenstelle+"\n" +
                "Kostentraeger: "+Kostentraeger+"\n" +
                "Ausfallschluessel: "+Ausfallschluessel+"\n" +
                "Tagesanzahl: "+Tagesanzahl+"\n";
        }

        public int CompareTo(BewegungsdatenRohData other)
        {
            // string.Equals compares ordinally and case-sensitively, so " 8" and "8" differ. A
            // null field on this instance throws NullReferenceException, while a null on other
            // only makes the match fail.
            if (PersonalNummer.Equals(other.PersonalNummer) &&
                Erfassung.Equals(other.Erfassung) &&
                Abrechnung.Equals(other.Abrechnung) &&
                LohnArt.Equals(other.LohnArt) &&
                Tag.Equals(other.Tag) &&
                Stunden.Equals(other.Stunden) &&
                Kostenstelle.Equals(other.Kostenstelle) &&
                Kostentraeger.Equals(other.Kostentraeger) &&
                Ausfallschluessel.Equals(other.Ausfallschluessel) &&
                Tagesanzahl.Equals(other.Tagesanzahl)
            ) return 0;
            // Any mismatch gives -1 and no result is ever positive, so the method can only detect
            // exact duplicates and cannot order records.
            return -1;
        }
    }
}
