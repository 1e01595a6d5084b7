/*
 * Declares the template calls of the public client. The internal interface adds no members, and
 * the client returns the same service object through both interfaces.
 */
using System.Collections.Generic;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Lists, reads, creates, changes and deletes report templates and assigns their data sources.
    /// </summary>
    public interface IReportTemplateService
    {
        Task<IEnumerable<ReportTemplate>> SearchAsync(string[] keywords, string parentFolder = null);
        Task<ReportTemplate> GetByIdAsync(string templateId);
        Task<IEnumerable<ReportTemplate>> GetAllAsync();
        /// <summary>
        /// Both limits default to -1 when a caller leaves them out.
        /// </summary>
        Task<IEnumerable<ReportTemplate>> GetRecentlyUsedAsync(int maxResults = -1, int maxDays = -1);
        /// <summary>
        /// NewTemplate returns synchronously. CreateTemplateAsync and UpdateTemplateAsync are the
        /// calls that return tasks.
        /// </summary>
        ReportTemplate NewTemplate(ReportProjectType projectType);
        /// <summary>
        /// UpdateTemplateAsync gives back a template, while CreateTemplateAsync returns only a
        /// Task.
        /// </summary>
        Task<ReportTemplate> UpdateTemplateAsync(ReportTemplate template);
        Task CreateTemplateAsync(ReportTemplate template);
        Task DeleteTemplateAsync(string templateID);
        Task<IEnumerable<SelectableItem<DataSource>>> GetDataSourcesAsync(string templateId);
        /// <summary>
        /// Takes plain data sources, not the SelectableItem wrappers that GetDataSourcesAsync
        /// returns.
        /// </summary>
        Task SetDataSourcesAsync(string templateId, IEnumerable<DataSource> dataSources);
    }

    internal interface IReportTemplateServiceInternal : IReportTemplateService
    {
    }
}
