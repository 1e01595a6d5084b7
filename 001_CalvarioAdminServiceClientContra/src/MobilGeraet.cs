namespace Calvario.AdminServiceClient.Contract;

/// <summary>
/// Belongs to one customer via CalvarioKundeGuid; DeviceId is the hardware identifier reported by
/// the device.
/// </summary>
public class MobilGeraet
{
    public int Id { set; get; }
    public string? MobilGeraetGuid { set; get; }
    // Foreign Keys
    public string? CalvarioKundeGuid { set; get; }
    public string? DeviceId { set; get; }
    public string? Bezeichnung { set; get; }
    public DateTime? ErstellDatum { set; get; }
    public DateTime? AenderungsDatum { set; get; }
}
