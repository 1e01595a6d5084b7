using Codex.Data.Contract;

namespace MailAnhangImport.Data;

public class VelvelorFirmaUnitOfWorkFactory : IUnitOfWorkFactory
{
    private readonly IServiceProvider _serviceProvider;

    /// <summary>
    /// The unit of work is taken from the container and not built with new, so its lifetime and
    /// context come from registration.
    /// </summary>
    public VelvelorFirmaUnitOfWorkFactory(IServiceProvider serviceProvider)
    {
        _serviceProvider = serviceProvider;
    }

    public IUnitOfWork Create()
    {
        // Returns null when VelvelorFirmaUnitOfWork is not registered, since GetService does not
        // throw for missing services.
        return _serviceProvider.GetService(typeof(VelvelorFirmaUnitOfWork)) as IUnitOfWork;
    }
}
