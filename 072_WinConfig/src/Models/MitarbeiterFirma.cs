using BauAppServices.Client.Contract;

namespace WinConfig.Models;

/// <summary>A cloud employee of the customer with the company (mandant) he belongs to.</summary>
public class MitarbeiterFirma(string kundeNr, VelvelorMitarbeiter mitarbeiter, XVELVELORGlobal_Sichten firma)
{
    public string KundeNr { get; } = kundeNr;
    public VelvelorMitarbeiter Mitarbeiter { get; } = mitarbeiter;
    public XVELVELORGlobal_Sichten Firma { get; } = firma;
}
