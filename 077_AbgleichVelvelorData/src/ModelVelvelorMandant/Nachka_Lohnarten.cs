/*
 * Holds one Nachka_Lohnarten record as a plain mutable class. Its only non-nullable property is
 * the integer RecordNr, so every other value, Faktor and Festbetrag included, may be null and must
 * be checked before use. Because the class is partial, another declaration of it can add members.
 */
namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Nachka_Lohnarten
{
    public int RecordNr { get; set; }

    public string? Nummer { get; set; }

    public string? Bezeichnung { get; set; }

    public double? Faktor { get; set; }

    public double? Festbetrag { get; set; }

    public bool? ExportLohn { get; set; }

    public bool? StundenNichtRechnen { get; set; }

    public int? LohnartTyp { get; set; }

    public int? Reihenfolge { get; set; }

    public bool? IsDefault { get; set; }

    public string? BRZSymbol { get; set; }

    public string? BRZLohnart { get; set; }

    public bool? BRZSymbolBezahlt { get; set; }

    public bool? BRZSymbolMitStunden { get; set; }

    public string? BeschreibungZeitApp { get; set; }

    public string? DatevAusfallschluessel { get; set; }

    public string? DatevLohnart { get; set; }
}
