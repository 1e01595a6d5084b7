namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// The export profiles of the server; nothing in this library calls them yet.
    /// </summary>
    public interface IExportProfileService
    {
    }

    internal interface IExportProfileServiceInternal : IExportProfileService
    {
    }
}
