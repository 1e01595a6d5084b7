namespace Codex.Data.Contract;

/// <summary>
/// Creates a new unit of work on each call; the caller disposes it.
/// </summary>
public interface IUnitOfWorkFactory
{
    IUnitOfWork Create();
}
