/*
 * Link row between MitarbeiterGuid and MobilGeraetGuid, holding the last login time and the
 * creation and change timestamps for that pairing.
 */
namespace Calvario.AdminServiceClient.Contract;

public class MitarbeiterGeraet
{
    public int Id { set; get; }
    public string? MitarbeiterGeraetGuid { set; get; }
    // Foreign Keys
    public string? MitarbeiterGuid { set; get; }
    public string? MobilGeraetGuid  { set; get; }
    public DateTime? LetzterLoginDatum { set; get; }      
    public DateTime? ErstellDatum { set; get; }
    public DateTime? AenderungsDatum { set; get; }
}
