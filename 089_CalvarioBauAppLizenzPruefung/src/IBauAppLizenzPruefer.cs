using System.Collections.Generic;
using System.Threading.Tasks;
using Ardalis.Result;

namespace Calvario.BauAppLizenzPruefung.Contract;

/// <summary>
/// BauApp licence check of a Calvario customer through the admin web service.
/// </summary>
public interface IBauAppLizenzPruefer
{
    Task<Result<bool>> BauAppLizenzPruefenAsync(string calvarioKundeGuid, IEnumerable<string>? appCodes = null);

    Task<Result<bool>> BauAppErkennung(string calvarioKundeGuid, string appCode);
}
