using Ardalis.Result;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BauAppServices.Client.Contract;

public interface IBauAppServicesClient
{
    /// <summary>
    /// The result wraps a nullable list, so callers must handle a successful result whose value is
    /// null.
    /// </summary>
    Task<Ardalis.Result.Result<List<VelvelorMitarbeiter>?>> GetMitarbeiterByKundeAsync(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD,string appCode,string secret);

    Task<Ardalis.Result.Result<List<XVELVELORGlobal_Sichten>?>> GetFirmenByKundeAsync(string kundeNr, string mitarbeiterNr, string mitarbeiterPWD, string appCode, string secret);
}
