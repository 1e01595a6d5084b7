using Codex.Data.Contract;
using Microsoft.EntityFrameworkCore;

namespace Codex.Data.EfCore;

/// <summary>
/// Unit of work over one context; the derived class creates the repositories bound to that context.
/// </summary>
public abstract class EfUnitOfWorkBase : IUnitOfWork
{
    protected readonly DbContext _dbContext;

    protected EfUnitOfWorkBase(DbContext dbContext)
    {
        _dbContext = dbContext;
    }

    protected abstract IRepository<T> CreateRepo<T>() where T : class;

    public IRepository<T> Repository<T>() where T : class => CreateRepo<T>();

    public Task<int> SaveChangesAsync() => _dbContext.SaveChangesAsync();

    public void Dispose() => _dbContext.Dispose();
}
