namespace Calvario.AdminServiceClient.Contract;

/// <summary>
/// CalvarioKundeGuid links customers to devices, licences and discounts; KundenNr is the number
/// used in registration and lookups.
/// </summary>
public class CalvarioKunde
{
    public int Id { set; get; }
    public string? CalvarioKundeGuid { set; get; }
    public string? KundenNr { set; get; }
    public string? KundenName { set; get; }
}
