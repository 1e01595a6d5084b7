/*
 * Payload of the licence calls: LicenseOK and a description, plus single-item and list slots for
 * licences and their approvals.
 */
namespace Calvario.AdminServiceClient.Contract;

public class LicenseResult
{
    public bool LicenseOK { set; get; }
    public string? ErgebnisBeschreibung { set; get; }
    public AppLizenzen? AppLizenz { set; get; }
    public AppLizenzenApproval? AppLizenzApproval { set; get; }
    public List<AppLizenzen>? AppLizenzs { set; get; }
    public List<AppLizenzenApproval>? AppLizenzApprovals { set; get; }

}
