/*
 * Holds the settings tree for invoice recognition: regular-expression pattern strings for labels
 * and values, per-field search flags, an invoice-check flag, and the date format. A new Settings
 * already has one instance of each section. FillWithDefaults then puts a built-in pattern into
 * every RegExes property that is null or empty, and a date format into Formats. Values that are
 * already set, for example loaded from a stored configuration, are kept. FillWithDefaults must run
 * after such values are loaded, or the stored values would be missing when it checks and the
 * defaults would take their place.
 */
using Codex.Utils;

namespace ProfiBuchen.Settings;

using Codex.Utils;
using Calvario.Configuration;

/// <summary>
/// Patterns are kept as plain strings and nothing here compiles them, so a bad pattern only fails
/// where it is used. Properties ending in Label match the wording next to a value, and the others
/// match the value itself.
/// </summary>
public class RegExes
{
    public string ArtDerBuchungLabel1 { get; set; }
    public string RechNrLabel1 { get; set; }
    public string RechNrLabel2 { get; set; }
    public string KundenNrLabel1 { get; set; }
    public string KundenNrLabel2 { get; set; }

    public string DatumLabel1 { get; set; }

    public string DatumLabel2 { get; set; }

    public string DatumLabel3 { get; set; }

    public string DatumOrtLabel { get; set; }

    public string GesamtLabel { get; set; }

    public string GesamtLabel2 { get; set; }

    public string NettoLabel { get; set; }

    public string MwstLabel { get; set; }

    public string ProjektNrLabel1 { get; set; }

    public string ProjektNrLabel2 { get; set; }

    public string Betrag { get; set; }

    public string Datum { get; set; }

    public string Prozent { get; set; }

    public string SeparatorLabel { get; set; }

    public string Nummer { get; set; }
    public string SteuerID { get; set; }
    public string SteuerNr { get; set; }
    public string Name { get; set; }
    public string Strasse { get; set; }
    public string IBAN { get; set; }
    public string Mail { get; set; }
    public string Website { get; set; }


    public RegExes()
    {
    }

}

/// <summary>
/// Each flag is false until set, because that is the bool default and the constructor sets nothing.
/// </summary>
public class SearchOptions
{
    public bool SpaceAllowed_RechNr { get; set; }
    public bool SpaceAllowed_KundenNr { get; set; }
    public bool SpaceAllowed_Datum { get; set; }
    public bool SpaceAllowed_Gesamt { get; set; }
    public bool SpaceAllowed_Mwst { get; set; }
    public bool SpaceAllowed_ProjektNr { get; set; }

    public SearchOptions()
    {
    }

}

/// <summary>
/// The single flag defaults to false.
/// </summary>
public class RechnungsPruefungsSettings
{
    public bool DirektVerbuchenNachka { get; set; }

    public RechnungsPruefungsSettings()
    {
        
    }

}

public class Settings
{
    /// <summary>
    /// IsNullOrEmpty treats an empty string as unset, so it is replaced as well. A second call
    /// changes nothing. A null RegExes or Formats section, for instance from a deserializer, makes
    /// this throw NullReferenceException.
    /// </summary>
    public void FillWithDefaults()
    {
        if (string.IsNullOrEmpty(RegExes.ArtDerBuchungLabel1))
        {
            RegExes.ArtDerBuchungLabel1 = @"(?i)((Rechnung(s)?korrektur)|Korrektur[ \-.]?beleg|Gutschrift|((Retouren|Storno)[ \-.]?rechnung))";
        }
        if (string.IsNullOrEmpty(RegExes.Betrag))
        {
            // The lookbehind stops a match from starting inside a number, and exactly two decimals
            // are required. "1.234,56" matches whole, while "12,5" and "12" do not.
            RegExes.Betrag = @"(?<![,.\d])(\d+([.|,]\d{3})*([,|.]\d{2}))(?![,.])";
        }
        if (string.IsNullOrEmpty(RegExes.Datum))
        {
            // Day of one or two digits, a dot, then either a numeric month plus dot or a German
            // month name, then a four- or two-digit year. Both "3.12.2023" and "3. März 23" match.
            RegExes.Datum = @"(?i)(([0-9][0-9]|[0-9])[.]((([0-9]|0[0-9]|1[0-2])[.])|([ ]?(Jan(uar)?|Feb(r|ruar)?|März|April|Mai|Juni|Juli|Aug(ust)?|Sept(ember)?|Okt(ober)?|Nov(ember)?|Dez(ember)?)[ ]?))([0-9]{4}|([0-9]){2}))";
        }
        if (string.IsNullOrEmpty(RegExes.DatumLabel1))
        {
            RegExes.DatumLabel1 = @"(?i)((Rechnungs|Beleg|Gutschrift(s)?)datum)";
        }
        if (string.IsNullOrEmpty(RegExes.DatumLabel2))
        {
            RegExes.DatumLabel2 = @"(?i)(Lieferdatum)";
        }
        if (string.IsNullOrEmpty(RegExes.DatumLabel3))
        {
            RegExes.DatumLabel3 = @"(?i)(\bDatum\b)";
        }
        if (string.IsNullOrEmpty(RegExes.DatumOrtLabel))
        {
            RegExes.DatumOrtLabel = @"(, den )";
        }
        if (string.IsNullOrEmpty(RegExes.GesamtLabel))
        {
            // The lookbehind rejects "Zwischensumme" and "Nettosumme", but a bare "Summe" still
            // matches.
            RegExes.GesamtLabel = @"(?i)(Gesamt(betrag|preis|kosten|wert)|Endbetrag|Gesamt |Rechnungs(wert|betrag)|zu zahlender Betrag|Total|(?<!Zwischen|Netto)Summe|Brutto)";
        }
        if (string.IsNullOrEmpty(RegExes.GesamtLabel2))
        {
            // There is no enclosing group, so the lookbehind guards only the "Betrag" branch, and
            // "brutto" matches anywhere.
            RegExes.GesamtLabel2 = @"(?i)(?<!Zwischen|Netto)Betrag|brutto";
        }
        if (string.IsNullOrEmpty(RegExes.KundenNrLabel1))
        {
            RegExes.KundenNrLabel1 = @"(?i)((Kunden|Kd|Debitoren|Kontakt|Partner)[ .´\-]?n(umme)?r)";
        }
        if (string.IsNullOrEmpty(RegExes.KundenNrLabel2))
        {
            RegExes.KundenNrLabel2 = @"(?i)(Kunde|KD)";
        }
        if (string.IsNullOrEmpty(RegExes.MwstLabel))
        {
            RegExes.MwstLabel = @"(?i)(MWSt|Mehrwertsteuer|Steuer|Ust)";
        }
        if (string.IsNullOrEmpty(RegExes.NettoLabel))
        {
            RegExes.NettoLabel = @"(?i)netto|ohne|exkl.|Fracht";
        }
        if (string.IsNullOrEmpty(RegExes.ProjektNrLabel1))
        {
            RegExes.ProjektNrLabel1 = @"(?i)((Auftrags|Bestell)[ .´\-]?n(umme)?r|Kommission)";
        }
        if (string.IsNullOrEmpty(RegExes.ProjektNrLabel2))
        {
            RegExes.ProjektNrLabel2 = @"(?i)((Auftrag|Bestellung))";
        }
        if (string.IsNullOrEmpty(RegExes.Prozent))
        {
            // Group 1 is the number without the sign. "19 %" yields "19" and "7,5%" yields "7,5".
            RegExes.Prozent = @"(\d+([.]\d{3})*(\,\d+)*)[ ]?[%]";
        }
        if (string.IsNullOrEmpty(RegExes.RechNrLabel1))
        {
            RegExes.RechNrLabel1 = @"(?i)((Re(chnung(s)?)?|Beleg|Gutschrift(s)?)[ \-.]?N(umme)?r)";
        }
        if (string.IsNullOrEmpty(RegExes.RechNrLabel2))
        {
            RegExes.RechNrLabel2 = @"(?i)(\bRechnung[\s.:]|Zahlungsaufforderungsnummer|KSR|(?<![-\w])Nummer)";
        }
        if (string.IsNullOrEmpty(RegExes.SeparatorLabel))
        {
            // This can match zero characters, so it also succeeds where there is no separator at
            // all.
            RegExes.SeparatorLabel = @"([\s.:]*)";
        }
        if (string.IsNullOrEmpty(RegExes.Nummer))
        {
            // Each repetition of the group must contain a digit, so at least four digits are
            // needed. "RE-2023/0815" matches, and "AB-12" does not.
            RegExes.Nummer = @"([\w.\-\/]*\d[\w.\-\/]*){4,}";
        }
        if (string.IsNullOrEmpty(RegExes.SteuerID))
        {
            // Two uppercase letters followed by nine digits, between word boundaries, for example
            // "DE123456789".
            RegExes.SteuerID = @"\b([A-Z]){2}([0-9]){9}\b";
        }
        if (string.IsNullOrEmpty(RegExes.SteuerNr))
        {
            // "12/345/6789/0" and "12/345/67890" are the two accepted shapes.
            RegExes.SteuerNr = @"\b([0-9]){2}[/]([0-9]){3}([/]([0-9]){4}[/][0-9]|[/]([0-9]){5})\b";
        }
        if (string.IsNullOrEmpty(RegExes.Name))
        {
            // The trailing whitespace character is part of the match, so a name at the very end of
            // the text without following whitespace is not found.
            RegExes.Name = @"[A-ZÄÖÜ][a-zäöüß]+[ ]+[A-ZÄÖÜ][a-zäöüß]+([-][A-ZÄÖÜ][a-zäöüß]+)?[\s]";
        }
        if (string.IsNullOrEmpty(RegExes.Strasse))
        {
            RegExes.Strasse = @"[A-ZÄÖÜ][a-zäöüß]+( [A-ZÄÖÜ][a-zäöüß]+)*[.]?[ ]?[0-9]+";
        }
        if (string.IsNullOrEmpty(RegExes.IBAN))
        {
            // Country letters and check digits, four blocks of four digits and a final pair, each
            // optionally preceded by one space. Without spaces that is 22 characters.
            RegExes.IBAN = @"([A-Z]{2}[0-9]{2})( ?[0-9]{4}){4}( ?[0-9]{2})";
        }
        if (string.IsNullOrEmpty(RegExes.Mail))
        {
            RegExes.Mail = @"[a-zA-Z0-9._%+\-]+@[a-zA-Z0-9.\-]+\.[a-zA-Z]{2,}";
        }
        if (string.IsNullOrEmpty(RegExes.Website))
        {
            // There is no (?i), so domain letters must be lowercase.
            RegExes.Website = @"(https?://)?www.([a-z0-9]+(-[a-z0-9]+)*\.)+[a-z]{2,}";
        }

        if (string.IsNullOrEmpty(Formats.DateFormat))
        {
            Formats.DateFormat = @"dd.MM.yyyy";
        }
    }

    /// <summary>
    /// These initialisers give a fresh Settings non-null sections, which FillWithDefaults relies
    /// on.
    /// </summary>
    public Formats Formats { get; set; } = new Formats();

    public RegExes RegExes { get; set; } = new RegExes();

    public SearchOptions SearchOptions { get; set; } = new SearchOptions();

    public RechnungsPruefungsSettings RechnungsPruefungsSettings { get; set; } = new RechnungsPruefungsSettings();
}
