/*
 * Wraps the report server's report endpoints: preparing an export, running it, printing it on the
 * server, and reading a template's parameters and the choices of dependent parameters.
 * PrepareExport only builds a PreparedReport holding the shared client and the template and
 * profile ids. The other calls build a path under api/v1/report with each segment percent-escaped,
 * send it through the client's request builder expecting JSON, and check the HTTP status before
 * reading any result.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Threading.Tasks;

using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    internal class ExportService : IExportServiceInternal, IExportService
    {
        /// <summary>
        /// The one client shared by this service and every PreparedReport and ExportResult it
        /// creates.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        internal ExportService(IReportServerClientInternal client)
        {
            this._client = client;
        }

        public PreparedReport PrepareExport(string reportTemplateId, string? exportProfileId = null)
        {
            // Sends nothing itself; the methods below read the template id, profile id, flags and
            // parameters from the returned object.
            return new PreparedReport(this._client, reportTemplateId, exportProfileId);
        }

        public async Task<ExportResult> ExportAsync(PreparedReport export)
        {
            var url = $"api/v1/report/{Uri.EscapeDataString(export.ReportTemplateId)}/export";
            // A null or empty profile id leaves the path ending at /export with no extra segment.
            if (!string.IsNullOrEmpty(export.ExportProfileId))
            {
                url += $"/{Uri.EscapeDataString(export.ExportProfileId)}";
            }

            var queryString = "?";
            // bool.ToString gives "True" or "False", lowercased here, so DisableCaching true
            // yields nocache=true.
            queryString += "nocache=" + export.DisableCaching.ToString().ToLowerInvariant();
            queryString += "&zip=" + export.RequestZipArchive.ToString().ToLowerInvariant();
            // The result type is fixed to pagelinks; the response is read as ExportResultDto, with
            // file URLs and relative paths.
            queryString += "&resulttype=pagelinks";
            queryString += "&" + Parameters.GetUrlParamsForReportParameters(export.ReportParameters);

            var request = this._client.CreateRequest(HttpMethod.Get, url, queryString).RequireJsonResponse();
            var response = await request.SendAsync();
            // Awaited before DeserializeTo, so an HTTP error ends the call here and no body is
            // parsed.
            await response.ThrowForHttpErrorAsync();
            var dto = await response.DeserializeTo<ExportResultDto>();
            return new ExportResult(this._client, dto);
        }

        /// <summary>
        /// JSON shape of the export response; ExpiresOnUtc is kept as a string and not parsed here.
        /// </summary>
        public class ExportResultDto
        {
            public bool IsFromCache { get; set; }
            public string? FirstPageFilePath { get; set; }
            public string[] FileUrls { get; set; }
            public string[] RelativeFilePaths { get; set; }
            public string? ExpiresOnUtc { get; set; }
        }

        public async Task PrintOnServerAsync(PreparedReport export)
        {
            var url = $"api/v1/report/{Uri.EscapeDataString(export.ReportTemplateId)}/print";
            if (!string.IsNullOrEmpty(export.ExportProfileId))
            {
                url += $"/{Uri.EscapeDataString(export.ExportProfileId)}";
            }

            // Only report parameters go in this query; the nocache and zip flags of the
            // PreparedReport are not sent.
            url += "?" + Parameters.GetUrlParamsForReportParameters(export.ReportParameters);

            // POST with no body; the response content is never read, only its status checked.
            var request = this._client.CreateRequest(HttpMethod.Post, url).RequireJsonResponse();
            var response = await request.SendAsync();
            await response.ThrowForHttpErrorAsync();
        }

        public async Task<IEnumerable<ReportDataParameter>> GetReportParametersAsync(PreparedReport export)
        {
            // Only the template id is used; the profile id and parameter values of the
            // PreparedReport do not affect this request.
            var url = $"api/v1/report/{Uri.EscapeDataString(export.ReportTemplateId)}/parameters";
            var request = this._client.CreateRequest(HttpMethod.Get, url).RequireJsonResponse();
            var response = await request.SendAsync();
            await response.ThrowForHttpErrorAsync();
            return await response.DeserializeTo<IEnumerable<ReportDataParameter>>();
        }

        public async Task<IEnumerable<Choice>> GetChoicesOfParameterAsync(string templateID, string parameterGuid, string parent, string? parentParent = null)
        {
            string uri = $"api/v1/report/{Uri.EscapeDataString(templateID)}/parameter/{Uri.EscapeDataString(parameterGuid)}/dependencies/{Uri.EscapeDataString(parent)}";

            // A non-null parentParent adds one more segment, for example dependencies/A/B instead
            // of dependencies/A; an empty string still counts as present.
            if (parentParent != null)
            {
                uri = $"api/v1/report/{Uri.EscapeDataString(templateID)}/parameter/{Uri.EscapeDataString(parameterGuid)}/dependencies/{Uri.EscapeDataString(parent)}/{Uri.EscapeDataString(parentParent)}";
            }

            var request = this._client.CreateRequest(HttpMethod.Get, uri).RequireJsonResponse();
            var response = await request.SendAsync();
            await response.ThrowForHttpErrorAsync();
            return await response.DeserializeTo<IEnumerable<Choice>>();
        }
    }
}
