/*
 * Holds optional text fields for one PrjNr with a nullable Datum; PrjNr is declared non-null but
 * is null until set.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Plan_Zusatz_Info
{
    public int RecordNr { get; set; }

    public DateTime? Datum { get; set; }

    public string PrjNr { get; set; } = null!;

    public string? Wetter { get; set; }

    public string? Notizen { get; set; }

    public string? ZusatzInfoboard { get; set; }
}
