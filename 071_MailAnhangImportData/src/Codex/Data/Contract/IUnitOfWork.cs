namespace Codex.Data.Contract;

/// <summary>
/// One database context: its repositories share it, SaveChangesAsync stores their changes together.
/// </summary>
public interface IUnitOfWork : IDisposable
{
    IRepository<T> Repository<T>() where T : class;

    Task<int> SaveChangesAsync();
}
