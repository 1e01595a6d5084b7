/*
 * Has the same properties, with the same names and types, as Plan_Arbeitsnotiz, so values can be
 * copied one to one. PrjNr and NotizText start as null until set.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class XEVDAVEL_Arbeitsnotiz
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
