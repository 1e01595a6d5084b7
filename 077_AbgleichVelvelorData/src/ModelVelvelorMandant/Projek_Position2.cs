/*
 * Holds one Projek_Position2 record of a PrjNr with audit, numbering and quantity fields. PrjNr
 * and Schluessel are declared non-null but start as null until assigned, and every other property
 * apart from RecordNr is nullable.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Projek_Position2
{
    public int RecordNr { get; set; }

    public DateTime? BearbeitetAm { get; set; }

    public DateTime? ErstelltAm { get; set; }

    public string? BearbeitetVon { get; set; }

    public string? ErstelltVon { get; set; }

    public string PrjNr { get; set; } = null!;

    public int? Variante { get; set; }

    public string Schluessel { get; set; } = null!;

    public int? LfdNr { get; set; }

    public string? PosArt { get; set; }

    public int? UnterArt { get; set; }

    public string? PosNr { get; set; }

    public string? Nr { get; set; }

    public string? Bezeichnung { get; set; }

    /// <summary>
    /// SollMenge and IstMenge are nullable doubles, so a missing quantity is null rather than zero.
    /// </summary>
    public double? SollMenge { get; set; }

    public double? IstMenge { get; set; }

    public string? Mengeneinheit { get; set; }
}
