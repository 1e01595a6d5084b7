/*
 * Records a message reported from a mobile device, keyed by customer and device. GemeldetAm is a
 * DateTimeOffset, so the reporting offset is kept.
 */
namespace Calvario.AdminServiceClient.Contract;

public class Errorlog
{
    public int Id { set; get; }
    public string? KundenNr { set; get; }
    public string? CalvarioKundeGuid { set; get; }
    public string? MobilGeraetGuid { set; get; }
    public string? DeviceId { set; get; }
    public string? GerateArt { set; get; }
    public string? Meldungen { set; get; }
    public DateTimeOffset? GemeldetAm { set; get; }
}
