/*
 * Reads the project numbers from the "firma" database in a unit of work disposed on return,
 * leaving out null and empty ones; repeated numbers are kept.
 */
using Codex.Data.Contract;
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Data;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;

namespace MailAnhangImport.Core.Services;

public class ProjektService([FromKeyedServices("firma")] IUnitOfWorkFactory unitOfWorkFactory) : IProjektService
{
    public async Task<List<string>> GetPrjNrnAsync()
    {
        using var uow = unitOfWorkFactory.Create();
        return await uow.Repository<ProjekVormaske>().Query().Where(x => x.PrjNr != null && x.PrjNr != "").Select(x => x.PrjNr!).ToListAsync();
    }
}
