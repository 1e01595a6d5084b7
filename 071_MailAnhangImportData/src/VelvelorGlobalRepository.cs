/*
 * Gives EfRepositoryBase a constructor that takes VelvelorGlobalDbContext, binding these
 * repositories to that context.
 */
using Codex.Data.Contract;
using Codex.Data.EfCore;

namespace MailAnhangImport.Data;

public class VelvelorGlobalRepository<T> : EfRepositoryBase<T> where T : class
{
    public VelvelorGlobalRepository(VelvelorGlobalDbContext dbContext) : base(dbContext)
    {
    }
}
