/*
 * Holds one Projek_Vormaske record keyed by PrjNr, with H-prefixed contact fields, a B pair and
 * four address strings. PrjNr, Status, HNr and the four address strings are declared non-null yet
 * start as null until assigned, and the rest may be null.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Projek_Vormaske
{
    public int RecordNr { get; set; }

    public string PrjNr { get; set; } = null!;

    public string? PrjSuchbegriff { get; set; }

    public string? PrjBezeichnung { get; set; }

    public DateTime? PrjEDatum { get; set; }

    public string? PrjEName { get; set; }

    public DateTime? PrjBDatum { get; set; }

    public string? PrjBName { get; set; }

    public string Status { get; set; } = null!;

    public string HNr { get; set; } = null!;

    public string? HAnrede { get; set; }

    public string? HName1 { get; set; }

    public string? HName2 { get; set; }

    public string? HName3 { get; set; }

    public string? HName4 { get; set; }

    public string? HStraße { get; set; }

    /// <summary>
    /// HNKZ, HTelefon2 and HMobil have no counterpart in Repara_Vormaske, which otherwise repeats
    /// these H fields.
    /// </summary>
    public string? HNKZ { get; set; }

    public string? HPLZ { get; set; }

    public string? HOrt { get; set; }

    public string? HTelefon { get; set; }

    public string? HTelefon2 { get; set; }

    public string? HFax { get; set; }

    public string? HMobil { get; set; }

    public string? BNr { get; set; }

    public string? BAdresse { get; set; }

    /// <summary>
    /// These four address strings exist only here, so filling this type from a Repara_Vormaske
    /// leaves them without a source value.
    /// </summary>
    public string AngebotAdresse { get; set; } = null!;

    public string RechnungsAdresse { get; set; } = null!;

    public string ArchAdresse { get; set; } = null!;

    public string AufbestAdresse { get; set; } = null!;
}
