/*
 * Holds one row of Velvelor_Firma: an int record number plus text columns, each a non-nullable
 * string with no initializer. Lengths and unique indexes are set in the context's OnModelCreating
 * rather than by attributes here.
 */
namespace WinMailPro.Data.Entities.VelvelorGlobal;

/// <summary>
/// One row of table Velvelor_Firma; it has no key, and RecordNr is unique by index.
/// </summary>
public class Velvelor_Firma
{
    /// <summary>
    /// RecordNr is the only non-string column and the only value FirmenRepository reads.
    /// </summary>
    public int RecordNr { get; set; }

    public string Firmenname { get; set; }

    public string Firmen { get; set; }

    public string SAdres { get; set; }

    public string SArchi { get; set; }

    public string SInter { get; set; }

    public string SKunde { get; set; }

    public string SLiefe { get; set; }

    public string SArtik { get; set; }

    public string SLeist { get; set; }

    public string Projek { get; set; }

    public string Repara { get; set; }

    public string Nachka { get; set; }

    public string Statis { get; set; }

    public string Lagerd { get; set; }

    public string Mitarb { get; set; }

    public string GeändertWer { get; set; }

    public string GeändertWann { get; set; }

    public string AngelegtWer { get; set; }

    public string AngelegtWann { get; set; }
}
