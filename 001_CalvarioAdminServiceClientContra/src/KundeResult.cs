namespace Calvario.AdminServiceClient.Contract;

/// <summary>
/// Single lookups fill CalvarioKunde; the all-customers call fills CalvarioKundes.
/// </summary>
public class KundeResult
{
    public bool KundeOK { set; get; }
    public string? ErgebnisBeschreibung { set; get; }
    public CalvarioKunde? CalvarioKunde { set; get; }
    public List<CalvarioKunde>? CalvarioKundes { set; get; }
}
