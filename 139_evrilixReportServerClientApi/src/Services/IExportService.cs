using System.Collections.Generic;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Prepares reports for export or printing on the server; the prepared report runs them.
    /// </summary>
    public interface IExportService
    {
        PreparedReport PrepareExport(string reportTemplateId, string exportProfileId = null);
        Task<IEnumerable<Choice>> GetChoicesOfParameterAsync(string templateID, string parameterGuid, string parent, string parentParent = null);
    }

    /// <summary>
    /// The calls of PreparedReport.
    /// </summary>
    internal interface IExportServiceInternal : IExportService
    {
        Task<ExportResult> ExportAsync(PreparedReport export);
        Task PrintOnServerAsync(PreparedReport export);
        Task<IEnumerable<ReportDataParameter>> GetReportParametersAsync(PreparedReport export);
    }
}
