/*
 * Each method opens its own unit of work from the "global" factory and disposes it on return, so
 * no tracked entity outlives a call. Reads query the MailAnhang repository. Writes go through
 * SaveAsync, which applies Add or Update to each item and then saves once.
 */
using Codex.Data.Contract;
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Core.Models;
using Microsoft.EntityFrameworkCore;
using Microsoft.Extensions.DependencyInjection;

namespace MailAnhangImport.Core.Services;

/// <summary>
/// The attachments in the global database; each call works in a unit of work of its own.
/// </summary>
public class MailAnhangService([FromKeyedServices("global")] IUnitOfWorkFactory unitOfWorkFactory) : IMailAnhangService
{
    public async Task<DateTime?> GetMinReceivedTimeAsync(string status)
    {
        using var uow = unitOfWorkFactory.Create();
        // Only rows with exactly this status are considered.
        return await uow.Repository<MailAnhang>().Query().Where(x => x.Status == status).MinAsync(x => x.ReceivedTime);
    }

    public async Task<DateTime?> GetMaxReceivedTimeAsync()
    {
        using var uow = unitOfWorkFactory.Create();
        return await uow.Repository<MailAnhang>().Query().MaxAsync(x => x.ReceivedTime);
    }

    public async Task<List<MailAnhang>> GetMailAnhaengeByReceivedTimeAsync(DateTime? minReceivedTime)
    {
        using var uow = unitOfWorkFactory.Create();
        // A null minReceivedTime makes the condition true for every row; results come back
        // untracked, because the context ends with this call.
        return await uow.Repository<MailAnhang>().Query().Where(x => minReceivedTime == null || x.ReceivedTime >= minReceivedTime).AsNoTracking().ToListAsync();
    }

    public Task InsertMailAnhaengeAsync(List<MailAnhang> mailAnhaenge) => SaveAsync(mailAnhaenge, (repo, x) => repo.Add(x));

    public Task UpdateMailAnhaengeAsync(List<MailAnhang> mailAnhaenge) => SaveAsync(mailAnhaenge, (repo, x) => repo.Update(x));

    /// <summary>
    /// The single attachment is saved through the same batch path as a list of one.
    /// </summary>
    public Task UpdateMailAnhangAsync(MailAnhang mailAnhang) => UpdateMailAnhaengeAsync([mailAnhang]);

    private async Task SaveAsync(List<MailAnhang> mailAnhaenge, Action<IRepository<MailAnhang>, MailAnhang> change)
    {
        using var uow = unitOfWorkFactory.Create();
        var repo = uow.Repository<MailAnhang>();
        // The change is applied to every item before the one SaveChangesAsync, so the whole list
        // is written in a single save.
        mailAnhaenge.ForEach(x => change(repo, x));
        await uow.SaveChangesAsync();
    }
}
