/*
 * Holds one Plan_Projektdaten record tied to a PrjNr. PrjNr and BZPGUID are declared non-null yet
 * start as null until assigned, whereas GUID and the remaining fields are nullable.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class Plan_Projektdaten
{
    public int RecordNr { get; set; }

    public string? GUID { get; set; }

    public string PrjNr { get; set; } = null!;

    public DateTime? Datum { get; set; }

    /// <summary>
    /// FM_Index and StdPrjIndex are long, unlike the int FM_Index of Plan_Fahrzeuge_Maschinen, and
    /// an unchecked narrowing to int can overflow.
    /// </summary>
    public long? FM_Index { get; set; }

    public string? Nummer { get; set; }

    public int? Dauer { get; set; }

    public bool? BL { get; set; }

    public bool? TL { get; set; }

    public bool? VM { get; set; }

    public bool? NM { get; set; }

    public string? Typ { get; set; }

    public string BZPGUID { get; set; } = null!;

    public string? Bezeichnung { get; set; }

    public bool? Reparatur { get; set; }

    public DateTime? PlanerEdit { get; set; }

    public long? StdPrjIndex { get; set; }
}
