/*
 * Holds one set of working-time settings in which every value apart from RecordNr is nullable, so
 * an unset value stays null rather than taking a default.
 */
using System;

namespace AbgleichVelvelor.Data.ModelVelvelorMandant;

public partial class XEVDAVEL_ArbeitszeitKonfig
{
    public int RecordNr { get; set; }

    public bool? ZeitLock { get; set; }

    public int? GPSTrackingInterval { get; set; }

    /// <summary>
    /// Pause slots 1 to 4 each use three parallel properties: the string Pause_n, the int
    /// Pause_n_Dauer and the bool Pause_n_Abwaehlbar. Code handling a slot must use the same n for
    /// all three.
    /// </summary>
    public string? Pause_1 { get; set; }

    public string? Pause_2 { get; set; }

    public string? Pause_3 { get; set; }

    public string? Pause_4 { get; set; }

    public int? Pause_1_Dauer { get; set; }

    public int? Pause_2_Dauer { get; set; }

    public int? Pause_3_Dauer { get; set; }

    public int? Pause_4_Dauer { get; set; }

    public bool? PauseAuto { get; set; }

    /// <summary>
    /// The per-day values come as six Sommer and six Winter doubles running from Mo to Sa, with no
    /// So property in either set.
    /// </summary>
    public double? ArbeitszeitSommerMo { get; set; }

    public double? ArbeitszeitSommerDi { get; set; }

    public double? ArbeitszeitSommerMi { get; set; }

    public double? ArbeitszeitSommerDo { get; set; }

    public double? ArbeitszeitSommerFr { get; set; }

    public double? ArbeitszeitSommerSa { get; set; }

    public double? ArbeitszeitWinterMo { get; set; }

    public double? ArbeitszeitWinterDi { get; set; }

    public double? ArbeitszeitWinterMi { get; set; }

    public double? ArbeitszeitWinterDo { get; set; }

    public double? ArbeitszeitWinterFr { get; set; }

    public double? ArbeitszeitWinterSa { get; set; }

    /// <summary>
    /// SommerStart and SommerEnde are DateOnly values, which carry a date with no time of day,
    /// unlike the DateTime fields of the other classes.
    /// </summary>
    public DateOnly? SommerStart { get; set; }

    public DateOnly? SommerEnde { get; set; }

    public string? AdresseGPS { get; set; }

    public bool? ProjektDelete { get; set; }

    public string? UeberstundenLohnartNr { get; set; }

    /// <summary>
    /// Each Abwaehlbar flag belongs to the Pause slot with the same number above.
    /// </summary>
    public bool? Pause_1_Abwaehlbar { get; set; }

    public bool? Pause_2_Abwaehlbar { get; set; }

    public bool? Pause_3_Abwaehlbar { get; set; }

    public bool? Pause_4_Abwaehlbar { get; set; }
}
