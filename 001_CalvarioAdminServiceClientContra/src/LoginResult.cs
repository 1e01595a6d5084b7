/*
 * Outcome of an employee call: LoginOK, a description and the MitarbeiterLogin record.
 */
namespace Calvario.AdminServiceClient.Contract;

public class LoginResult
{
    public bool LoginOK { set; get; }
    public string? ErgebnisBeschreibung { set; get; }
    public MitarbeiterLogin? Mitarbeiter { set; get; }
}
