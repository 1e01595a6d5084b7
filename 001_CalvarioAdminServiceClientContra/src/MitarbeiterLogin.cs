/*
 * Login record for an employee, tied to a customer, a device and an optional FirmenNr, with
 * BenutzerName, BenutzerPasswort and timestamps. GetUserByIDAsync returns it, and LoginResult
 * carries it.
 */
namespace Calvario.AdminServiceClient.Contract;

public class MitarbeiterLogin
{
    public int Id { set; get; }
    public string? MitarbeiterLoginGuid { set; get; }
    // Foreign Keys
    public string? MitarbeiterGuid { set; get; }
    public string? MobilGeraetGuid { set; get; }
    public string? CalvarioKundeGuid { set; get; }
    public int? FirmenNr { set; get; }
    public string? BenutzerName { set; get; }
    public string? BenutzerPasswort { set; get; }
    public DateTime? LetzerLoginDatum { set; get; }
    public DateTime? ErstellDatum { set; get; }
    public DateTime? AenderungsDatum { set; get; }
}
