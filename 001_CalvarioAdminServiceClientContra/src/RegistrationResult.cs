/*
 * Outcome of registration or login-table setup: RegistrierungOK and a description plus employee,
 * customer and server details. RegistrationResultExt adds PasswortHash, and it is the type the
 * client's registration methods return.
 */
namespace Calvario.AdminServiceClient.Contract;

public class RegistrationResult
{
    public bool RegistrierungOK { set; get; }
    public string? ErgebnisBeschreibung { set; get; }
    public string? MitarbeiterName { set; get; }
    public string? BenutzerName { set; get; }
    public string? MitarbeiterGUID { set; get; }
    public string? KundeNr { set; get; }
    public string? KundeName { set; get; }
    public string? Firma { set; get; }
    public string? ServerIpAdresse { set; get; }
}

public class RegistrationResultExt : RegistrationResult
{
    public string? PasswortHash { set; get; }
}
