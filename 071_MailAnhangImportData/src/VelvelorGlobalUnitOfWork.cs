using Codex.Data.Contract;
using Codex.Data.EfCore;

namespace MailAnhangImport.Data;

public class VelvelorGlobalUnitOfWork : EfUnitOfWorkBase
{
    public VelvelorGlobalUnitOfWork(VelvelorGlobalDbContext dbContext) 
        : base(dbContext) 
    { 
    
    }

    /// <summary>
    /// The cast assumes _dbContext is the VelvelorGlobalDbContext passed to the constructor.
    /// </summary>
    protected override IRepository<T> CreateRepo<T>() => new VelvelorGlobalRepository<T>((VelvelorGlobalDbContext)_dbContext);
}
