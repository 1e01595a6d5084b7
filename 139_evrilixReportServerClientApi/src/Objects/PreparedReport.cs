/*
 * Holds one export request: a template id, an optional export profile id, parameter values, and
 * caching and zip flags. The object passes itself to the client's Exporter service to export,
 * print on the server or fetch the report's parameter definitions.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
    public class PreparedReport
    {
        private readonly IReportServerClientInternal _client;

        /// <summary>
        /// The private setter fixes the dictionary instance, but callers can still add entries to
        /// it before calling ExportAsync or PrintOnServerAsync.
        /// </summary>
        public IDictionary<string, object> ReportParameters { get; private set; }
        public string ReportTemplateId { get; private set; }
        public string ExportProfileId { get; private set; }

        public bool DisableCaching { get; set; }

        public bool RequestZipArchive { get; set; }


        internal PreparedReport(IReportServerClientInternal client, string reportTemplateId, string exportProfileId = null)
        {
            this._client = client;
            this.ReportTemplateId = reportTemplateId;
            // Stays null when no profile is given.
            this.ExportProfileId = exportProfileId;
            // Starts empty so callers can add values without a null check.
            this.ReportParameters = new Dictionary<string, object>();
        }

        
        public async Task<ExportResult> ExportAsync()
        {
            return await _client.Exporter.ExportAsync(this).ConfigureAwait(false);
        }

        
        public async Task PrintOnServerAsync()
        {
            await _client.Exporter.PrintOnServerAsync(this).ConfigureAwait(false);
        }

        
        /// <summary>
        /// Asks the server for the parameters the template declares, based on this request.
        /// </summary>
        public async Task<IEnumerable<ReportDataParameter>> FetchReportParameters()
        {
            return await _client.Exporter.GetReportParametersAsync(this).ConfigureAwait(false);
        }
    }
}
