/*
 * Wraps the server's api/v1/templates REST endpoints. Each public method builds a request through
 * the shared client, sends it, and throws on an HTTP error status; methods that read a body first
 * require a JSON response. The JSON is then mapped into ReportTemplate objects bound to the same
 * client. ReportTemplateEntry is the wire shape and carries timestamps as invariant "s" strings.
 * The PATCH and POST paths build it from a template and copy the server's reply back into the
 * caller's object. NewTemplate only builds a local object, and CreateTemplateAsync is what posts
 * it and marks it as created on the server.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using evrilix.ReportServer.ClientApi.Objects;

namespace evrilix.ReportServer.ClientApi.Services
{
    internal class ReportTemplateService : IReportTemplateServiceInternal, IReportTemplateService
    {
        /// <summary>
        /// Used to build every request, and handed to each ReportTemplate and DataSource created
        /// here so those objects reach the same server.
        /// </summary>
        private readonly IReportServerClientInternal _client;

        /// <summary>
        /// JSON body sent to and read from the template endpoints. Timestamps are strings in the
        /// sortable "s" pattern (yyyy-MM-ddTHH:mm:ss, no offset) rather than DateTime values.
        /// </summary>
        internal sealed class ReportTemplateEntry
        {
            public string Id { get; set; }
            public string Name { get; set; }
            public string Description { get; set; }
            public string ExportLink { get; set; }
            public bool HasParameters { get; set; }
            public string CreatedBy { get; set; }
            public string CreatedOnUtc { get; set; }
            public string ModifiedBy { get; set; }
            public string ModifiedOnUtc { get; set; }
            public ReportProjectType ProjectType { get; set; }
            public string DefaultExportProfileId { get; set; }
            public string DataMember { get; set; }
            public TimeSpan MaxCacheTime { get; set; }
            public string ParentFolderId { get; set; }
            public string AdhocType { get; set; }
            public string Language { get; set; }

            public ReportTemplateEntry() { }
            /// <summary>
            /// Copies a template into the wire shape for PATCH and POST bodies. Both timestamps use
            /// the invariant "s" pattern, which is the same pattern UpdateTemplateAsync parses from
            /// the reply.
            /// </summary>
            internal ReportTemplateEntry(ReportTemplate model)
            {
                Id = model.Id;
                Name = model.Name;
                Description = model.Description;
                Description = model.Description;
                ExportLink = model.ExportLink;
                HasParameters = model.HasParameters;
                DefaultExportProfileId = model.DefaultExportProfileId;
                CreatedBy = model.CreatedBy;
                CreatedOnUtc = model.CreatedOnUtc.ToString("s", CultureInfo.InvariantCulture);
                ModifiedBy = model.ModifiedBy;
                ModifiedOnUtc = model.ModifiedOnUtc.ToString("s", CultureInfo.InvariantCulture);
                ProjectType = model.ProjectType;
                DataMember = model.DataMember;
                MaxCacheTime = model.MaxCacheTime;
                ParentFolderId = model.ParentFolderId;
                AdhocType = model.AdhocType;
                Language = model.Language;
            }

        }

        internal ReportTemplateService(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// Builds the query step by step: format=json is always present, while query and folder are
        /// added only when given. Null or empty keywords and a null or empty folder simply leave
        /// those parameters out.
        /// </summary>
        public async Task<IEnumerable<ReportTemplate>> SearchAsync(string[] keywords, string parentFolder = null)
        {
            string query = "?format=json";
            if (keywords != null && keywords.Length > 0)
            {
                // Both limits are checked before any request is sent.
                if (keywords.Length > 10)
                    throw new ArgumentException("Specifying more than 10 keywords for the template search is not supported.", nameof(keywords));
                // Keywords are joined with single spaces, so three 5-character keywords give a
                // 17-character search text checked against the limit below.
                var search = string.Join(" ", keywords);
                // The limit applies to the unescaped text, so the escaped query parameter can be
                // longer than 256 characters.
                if (search.Length > 256)
                    throw new ArgumentException("Searching for report templates with a search text length (combined) of more than 256 characters is not supported.", nameof(keywords));

                // Escaping keeps spaces and reserved characters such as & from splitting the query
                // string.
                query += $"&query={Uri.EscapeDataString(search)}";
            }
            if (!string.IsNullOrEmpty(parentFolder))
            {
                query += $"&folder={Uri.EscapeDataString(parentFolder)}";
            }

            var request = _client.CreateRequest(HttpMethod.Get, $"api/v1/templates{query}");
            var response = await request.RequireJsonResponse().SendAsync();
            // Runs before deserializing, so an error status stops the method before the body is
            // read as template data.
            await response.ThrowForHttpErrorAsync();

            var templateEntries = await response.DeserializeTo<ReportTemplateEntry[]>();

            // Select is deferred: ReportTemplate objects are built only when the caller enumerates
            // the result, and built anew on each enumeration.
            return templateEntries.Select(templateDTO => new ReportTemplate(_client)
                .InitPropertiesWithDTO(templateDTO));
        }

        public async Task<ReportTemplate> GetByIdAsync(string templateId)
        {
            // The id is escaped as one path segment, so a slash inside it cannot change the route.
            var request = _client.CreateRequest(HttpMethod.Get, $"api/v1/templates/{Uri.EscapeDataString(templateId)}");

            var response = await request.RequireJsonResponse().SendAsync();
            await response.ThrowForHttpErrorAsync();

            var model = new ReportTemplate(_client);
            var templateDTO = await response.DeserializeTo<ReportTemplateEntry>();
            return model.InitPropertiesWithDTO(templateDTO);
        }

        public async Task<IEnumerable<ReportTemplate>> GetAllAsync()
        {
            // Passing null for both arguments omits query and folder, so the search covers all
            // templates.
            return await SearchAsync(null, null /* no folder selected = entire tree */);
        }

        /// <summary>
        /// A value of -1 means the parameter is left out of the query. For example, maxResults 5
        /// with maxDays -1 gives ?format=json&amp;maxResults=5.
        /// </summary>
        public async Task<IEnumerable<ReportTemplate>> GetRecentlyUsedAsync(int maxResults = -1, int maxDays = -1)
        {
            string query = $"?format=json";
            if (maxResults != -1) query += $"&maxResults={maxResults}";
            if (maxDays != -1) query += $"&maxDays={maxDays}";

            var request = _client.CreateRequest(HttpMethod.Get, $"api/v1/templates/recentlyused{query}");
            var response = await request.RequireJsonResponse().SendAsync();
            await response.ThrowForHttpErrorAsync();

            var templateEntries = await response.DeserializeTo<ReportTemplateEntry[]>();

            return templateEntries.Select(templateDTO => new ReportTemplate(_client)
                .InitPropertiesWithDTO(templateDTO));
        }

        /// <summary>
        /// Makes no request. The object is marked as not on the server, uses NULL_GUID for Id and
        /// the default export profile, and gets a fixed parent folder id.
        /// </summary>
        public ReportTemplate NewTemplate(ReportProjectType projectType)
        {
            return new ReportTemplate(_client)
            {
                IsCreatedOnServer = false,
                DefaultExportProfileId = Globals.NULL_GUID,
                Id = Globals.NULL_GUID,
                ProjectType = projectType,
                ParentFolderId = "85AB7DEF-09F1-49D5-84E2-97188294425A",
            };
        }

        /// <summary>
        /// Sends the whole entry as a PATCH to the template's id. Only ModifiedBy and ModifiedOnUtc
        /// are copied back, other local fields stay as the caller set them, and the same instance
        /// is returned.
        /// </summary>
        public async Task<ReportTemplate> UpdateTemplateAsync(ReportTemplate template)
        {
            ReportTemplateEntry templateDTO = new ReportTemplateEntry(template);
            var request = _client.CreateRequest(new HttpMethod("PATCH"), $"api/v1/templates/{Uri.EscapeDataString(template.Id)}")
                .SetJsonContent(templateDTO);

            var response = await request.RequireJsonResponse().SendAsync();
            await response.ThrowForHttpErrorAsync();

            templateDTO = await response.DeserializeTo<ReportTemplateEntry>();
            // data in template object must reflect the actual state on the server
            template.ModifiedBy = templateDTO.ModifiedBy;
            // Throws FormatException if the reply's timestamp is not in the "s" pattern;
            // ModifiedBy is already updated by then.
            template.ModifiedOnUtc = DateTime.ParseExact(templateDTO.ModifiedOnUtc,
                "s", CultureInfo.InvariantCulture);

            return template;
        }

        /// <summary>
        /// The reply is loaded back into the caller's object. IsCreatedOnServer is set last, so it
        /// stays false if sending, the status check or deserializing throws.
        /// </summary>
        public async Task CreateTemplateAsync(ReportTemplate template)
        {
            var templateDTO = new ReportTemplateEntry(template);
            var request = _client.CreateRequest(HttpMethod.Post, $"api/v1/templates")
                .SetJsonContent(templateDTO);

            var response = await request.RequireJsonResponse().SendAsync();
            await response.ThrowForHttpErrorAsync();

            templateDTO = await response.DeserializeTo<ReportTemplateEntry>();
            // data in template object must reflect the actual state on the server
            template.InitPropertiesWithDTO(templateDTO);
            template.IsCreatedOnServer = true;
        }

        public async Task DeleteTemplateAsync(string templateID)
        {
            var request = _client.CreateRequest(HttpMethod.Delete, $"api/v1/templates/{Uri.EscapeDataString(templateID)}");
            // No JSON response is required because no body is read.
            var response = await request.SendAsync();
            await response.ThrowForHttpErrorAsync();
        }

        /// <summary>
        /// Each data source comes back paired with the server's IsSelected flag. The DataSource is
        /// constructed with the entry's type before its properties are filled, and Select again
        /// defers this until enumeration.
        /// </summary>
        public async Task<IEnumerable<SelectableItem<DataSource>>> GetDataSourcesAsync(string templateId)
        {
            var response = await _client.CreateRequest(HttpMethod.Get, $"api/v1/templates/{Uri.EscapeDataString(templateId)}/datasources")
                .RequireJsonResponse()
                .SendAsync();
            await response.ThrowForHttpErrorAsync();

            var dataSourceEntries = (await response.DeserializeTo<List<DataSourceService.DataSourceEntry>>());

            return dataSourceEntries.Select(entry => new SelectableItem<DataSource>(new DataSource(_client, entry.DataSourceType).InitPropertiesWithDTO(entry), entry.IsSelected));
        }

        public async Task SetDataSourcesAsync(string templateId, IEnumerable<DataSource> dataSources)
        {
            // the endpoint requires to specify all selected data sources
            var response = await _client.CreateRequest(HttpMethod.Put, $"api/v1/templates/{Uri.EscapeDataString(templateId)}/datasources")
                .SetJsonContent(new List<string>(dataSources.Select(d => d.Id)))
                .RequireJsonResponse()
                .SendAsync();
            // The reply body is not read; only the status is checked.
            await response.ThrowForHttpErrorAsync();
        }

    }
}
