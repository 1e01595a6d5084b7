using Codex.Data.Contract;

namespace MailAnhangImport.Data;

public class VelvelorGlobalUnitOfWorkFactory : IUnitOfWorkFactory
{
    private readonly IServiceProvider _serviceProvider;

    public VelvelorGlobalUnitOfWorkFactory(IServiceProvider serviceProvider)
    {
        _serviceProvider = serviceProvider;
    }

    /// <summary>
    /// Returns null if VelvelorGlobalUnitOfWork is not registered with the service provider; the
    /// lifetime of the unit of work comes from that registration.
    /// </summary>
    public IUnitOfWork Create() => _serviceProvider.GetService(typeof(VelvelorGlobalUnitOfWork)) as IUnitOfWork;
}
