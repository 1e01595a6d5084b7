using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// The calls of RepositorySession and its items, all within one repository session.
    /// </summary>
    internal interface IRepositoryServiceInternal
    {
        Task<IEnumerable<TemplateRepositoryItem>> GetAllItemsAsync(RepositorySession session);
        Task CreateOrUpdateItemAsync(string repositorySessionId, TemplateRepositoryItem item, byte[] content);
        Task<Stream> GetItemContentStreamAsync(string repositorySessionId, string itemId);
        Task DeleteItemAsync(string repositorySessionId, string itemId);
        Task CloseRepositorySession(string repositorySessionId);
        Task CommitChangesAsync(string repositorySessionId);
        Task RenewSessionLifetimeAsync(string repositorySessionId);
    }

    /// <summary>
    /// Transfer shapes of the template repository. Nothing in this library opens a repository session, so the
    /// client has no repository service (IReportServerClientInternal.Repository is null).
    /// </summary>
    internal static class RepositoryService
    {
        internal class RepositoryItemEntry
        {
            public string ItemId { get; set; }
            public string Type { get; set; }
            public string LastModificationUtc { get; set; }
            public string Descriptor { get; set; }
        }
    }
}
