/*
 * Binds EfRepositoryBase to VelvelorFirmaDbContext for any reference entity type.
 */
using Codex.Data.EfCore;

namespace MailAnhangImport.Data;

public class VelvelorFirmaRepository<T> : EfRepositoryBase<T>
    where T : class
{
    public VelvelorFirmaRepository(VelvelorFirmaDbContext dbContext)
        : base(dbContext) { }
}
