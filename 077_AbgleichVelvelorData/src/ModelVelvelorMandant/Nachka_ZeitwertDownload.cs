/*
 * Carries one Nachka_ZeitwertDownload record in which every property except the integer RecordNr
 * is nullable. The type itself therefore requires no field, and code reading it must handle null
 * in each one.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Nachka_ZeitwertDownload
{
    public int RecordNr { get; set; }

    public bool? Import { get; set; }

    public string? PrjNr { get; set; }

    public bool? Reparatur { get; set; }

    public string? MitarbeiterNr { get; set; }

    public string? LohnartNr { get; set; }

    /// <summary>
    /// Beginn and Ende are separate nullable values, and nothing here requires both to be set or
    /// puts them in order.
    /// </summary>
    public DateTime? Beginn { get; set; }

    public DateTime? Ende { get; set; }

    public string? Tätigkeit { get; set; }

    public string? Bemerkung { get; set; }

    public string? Quelle { get; set; }

    public string? Hinweis_Fehler { get; set; }

    public string? Hinweis_Warnung { get; set; }

    public string? Hinweis_Zeit { get; set; }

    public string? Hinweis_Info { get; set; }

    /// <summary>
    /// Each Am and Von pair is two independent properties, so a date can be set without a name and
    /// the other way round.
    /// </summary>
    public DateTime? GeprüftAm { get; set; }

    public string? GeprüftVon { get; set; }

    public DateTime? DownloadAm { get; set; }

    public string? DownloadVon { get; set; }

    public DateTime? ImportiertAm { get; set; }

    public string? ImportiertVon { get; set; }

    public int? ID_Zeitwert { get; set; }

    public string? PosSchluessel { get; set; }

    public DateTime? ErstelltAm { get; set; }

    public string? ErstelltVon { get; set; }
}
