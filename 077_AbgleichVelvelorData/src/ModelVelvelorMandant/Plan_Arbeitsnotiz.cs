/*
 * Holds one dated note for a PrjNr. PrjNr and NotizText are declared non-null but start as null
 * until assigned, while Reparatur and NotizTag default to false and DateTime.MinValue when not
 * set.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Plan_Arbeitsnotiz
{
    public int RecordNr { get; set; }

    public string PrjNr { get; set; } = null!;

    public bool Reparatur { get; set; }

    public DateTime NotizTag { get; set; }

    public string NotizText { get; set; } = null!;

    public DateTime? ErstelltAm { get; set; }

    public string? ErstelltDurch { get; set; }

    public DateTime? GeaendertAm { get; set; }

    public string? GeaendertDurch { get; set; }
}
