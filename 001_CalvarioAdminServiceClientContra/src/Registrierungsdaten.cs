/*
 * Registration entry that links a customer and an employee to a RegCode with an optional expiry
 * date and a suggested user name.
 */
namespace Calvario.AdminServiceClient.Contract;

public class Registrierungsdaten
{
    public int Id { set; get; }
    public string? RegistierungsdatenGuid { set; get; }
    public string? CalvarioKundeGuid { set; get; }    
    /// <summary>
    /// FirmenNr is a non-nullable int here, unlike MitarbeiterLogin.FirmenNr, so it defaults to
    /// zero when unset.
    /// </summary>
    public int FirmenNr { set; get; }
    public string? MitarbeiterGuid { set; get; }
    public string? MitarbeiterName { set; get; }
    public string? RegCode { set; get; }
    public DateTime? RegCodeAblaufdatum { set; get; }
    public string? BenutzerNameVorschlag { set; get; }
    public DateTime? ErstellDatum { set; get; }
}
