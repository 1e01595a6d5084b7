namespace Codex.Data.Contract;

/// <summary>
/// Access to the entities of one type in a unit of work; changes are stored by IUnitOfWork.SaveChangesAsync.
/// </summary>
public interface IRepository<T> where T : class
{
    IQueryable<T> Query();

    void Add(T entity);

    void Update(T entity);
}
