/*
 * Outcome of a device call: GeraetOK, a description and the device, if any.
 */
namespace Calvario.AdminServiceClient.Contract;

public class GeraeteResult
{
    public bool GeraetOK { set; get; }
    public string? ErgebnisBeschreibung { set; get; }
    public MobilGeraet? MobilGeraet { set; get; }
}
