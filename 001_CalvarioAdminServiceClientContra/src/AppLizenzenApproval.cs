/*
 * Holds a requested licence count, NeueAnzahl, for the AppLizenzen row named by AppLizenzenGuid,
 * plus an int Approved value and timestamps.
 */
namespace Calvario.AdminServiceClient.Contract;

public class AppLizenzenApproval
{
    public int Id { set; get; }
    public string? AppLizenzenApprovalGuid { set; get; }
    public string? AppLizenzenGuid { set; get; }
    public int NeueAnzahl { set; get; } 
    public int Approved { set; get; } 
    public DateTime? ErstellDatum { set; get; }
    public DateTime? AenderungsDatum { set; get; }
}
