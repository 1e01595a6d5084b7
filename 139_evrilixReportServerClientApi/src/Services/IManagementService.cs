/*
 * Declares the management calls of the public client. The internal interface adds ExportInternal,
 * which takes a ManagementService.ExportRequest instead of the separate arguments of the public
 * Export overloads.
 */
using System.Collections.Generic;
using System.IO;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    /// <summary>
    /// Folder trees, server messages and the export and import of the server's templates.
    /// </summary>
    public interface IManagementService
    {
        Task<TemplateFolder> GetReportTemplateFoldersAsync();
        Task<DatasourceFolder> GetDatasourceFoldersAsync();
        Task<IEnumerable<Message>> GetMessages(MessageType messageType);
        /// <summary>
        /// Both Export overloads return the package as a stream, and their password defaults to an
        /// empty string rather than null.
        /// </summary>
        Task<Stream> Export(string password = "");
        Task<Stream> Export(List<string> templates, string password = "");
        Task<ImportResult> Import(Stream stream, string password = "");
        /// <summary>
        /// Unlike the password-only overload, this one also carries the database login that the
        /// imported data sources are given.
        /// </summary>
        Task<ImportResult> Import(Stream stream, ImportRequest request);
    }

    internal interface IManagementServiceInternal : IManagementService
    {
        Task<Stream> ExportInternal(ManagementService.ExportRequest request);
    }
}
