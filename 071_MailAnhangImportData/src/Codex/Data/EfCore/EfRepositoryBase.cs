using Codex.Data.Contract;
using Microsoft.EntityFrameworkCore;

namespace Codex.Data.EfCore;

/// <summary>
/// Repository over the DbSet of T in the given context.
/// </summary>
public class EfRepositoryBase<T> : IRepository<T> where T : class
{
    protected readonly DbContext _dbContext;

    public EfRepositoryBase(DbContext dbContext)
    {
        _dbContext = dbContext;
    }

    public IQueryable<T> Query() => _dbContext.Set<T>();

    public void Add(T entity) => _dbContext.Set<T>().Add(entity);

    public void Update(T entity) => _dbContext.Set<T>().Update(entity);
}
