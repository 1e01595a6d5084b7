/*
 * Holds one Repara_Vormaske record keyed by a RepNr string. It repeats Projek_Vormaske field by
 * field up to BAdresse, with Rep in place of the Prj prefix, but has no HNKZ, HTelefon2, HMobil or
 * the four address strings.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Repara_Vormaske
{
    public int RecordNr { get; set; }

    public string RepNr { get; set; } = null!;

    public string? RepSuchbegriff { get; set; }

    public string? RepBezeichnung { get; set; }

    public DateTime? RepEDatum { get; set; }

    public string? RepEName { get; set; }

    public DateTime? RepBDatum { get; set; }

    public string? RepBName { get; set; }

    /// <summary>
    /// Status and HNr, like RepNr, are declared non-null but hold null until assigned.
    /// </summary>
    public string Status { get; set; } = null!;

    public string HNr { get; set; } = null!;

    public string? HAnrede { get; set; }

    public string? HName1 { get; set; }

    public string? HName2 { get; set; }

    public string? HName3 { get; set; }

    public string? HName4 { get; set; }

    public string? HStraße { get; set; }

    public string? HPLZ { get; set; }

    public string? HOrt { get; set; }

    public string? HTelefon { get; set; }

    public string? HFax { get; set; }

    public string? BNr { get; set; }

    public string? BAdresse { get; set; }
}
