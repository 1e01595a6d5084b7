using Codex.Data.Contract;
using Codex.Data.EfCore;

namespace MailAnhangImport.Data;

public class VelvelorFirmaUnitOfWork : EfUnitOfWorkBase
{
    /// <summary>
    /// The unit of work and the repositories it creates share this one context instance.
    /// </summary>
    public VelvelorFirmaUnitOfWork(VelvelorFirmaDbContext dbContext)
        : base(dbContext) { }

    /// <summary>
    /// The cast holds because the constructor only accepts a VelvelorFirmaDbContext.
    /// </summary>
    protected override IRepository<T> CreateRepo<T>()
    {
        return new VelvelorFirmaRepository<T>((VelvelorFirmaDbContext)_dbContext);
    }

}
