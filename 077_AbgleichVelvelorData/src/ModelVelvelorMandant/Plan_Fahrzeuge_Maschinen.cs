/*
 * Holds one Plan_Fahrzeuge_Maschinen record in which only RecordNr is non-nullable, so every other
 * property, the dates included, may be null.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Plan_Fahrzeuge_Maschinen
{
    public int RecordNr { get; set; }

    /// <summary>
    /// FM_Index is an int here but a long in Plan_Projektdaten, so code matching the two must
    /// convert between the types.
    /// </summary>
    public int? FM_Index { get; set; }

    public string? Bezeichnung { get; set; }

    public string? FahrerNummer { get; set; }

    public string? TomTomID { get; set; }

    public bool? Anzeigen { get; set; }

    public int? Nummer { get; set; }

    public string? Notizen { get; set; }

    public bool? Defekt { get; set; }

    public DateTime? Erinnerung { get; set; }

    public string? BildPfad { get; set; }

    public DateTime? Anschaffungsdatum { get; set; }

    public string? SerienNr { get; set; }

    public string? BezugsQuelle { get; set; }

    public DateTime? GarantieEnde { get; set; }

    public string? Zubehör { get; set; }
}
