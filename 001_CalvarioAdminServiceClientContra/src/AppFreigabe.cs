/*
 * Links one AppCode to the employee identified by MitarbeiterGuid, keyed by AppFreigabeGuid.
 */
namespace Calvario.AdminServiceClient.Contract;

public class AppFreigabe
{
    public int Id { set; get; }
    public string? AppFreigabeGuid { set; get; }
    public string? MitarbeiterGuid { set; get; }
    public string? AppCode { set; get; }

}
