/*
 * Manages data sources on a report server through its REST endpoints under "api/v1/datasources".
 * Each operation builds a request on the shared client, sends it, throws on an HTTP error status
 * and, where a JSON reply is required, deserializes it into the nested DataSourceEntry transfer
 * object. DataSourceEntry maps DataSource models to the wire format and back. NewDataSource gives
 * a model flagged as not yet on the server, CreateDataSourceAsync saves it, and updates and
 * configuration changes address an existing data source by its Id.
 */
using evrilix.ReportServer.ClientApi.Objects;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Services
{
    internal class DataSourceService : IDataSourceServiceInternal, IDataSourceService
    {
        private readonly IReportServerClientInternal _client;

        internal DataSourceService(IReportServerClientInternal client)
        {
            _client = client;
        }

        /// <summary>
        /// Only builds a local model with a fixed default parent folder id. Nothing is sent to the
        /// server until CreateDataSourceAsync is called with it.
        /// </summary>
        public DataSource NewDataSource(DataSourceTypes dataSourceType)
        {
            return new DataSource(this._client, dataSourceType)
            {
                IsCreatedOnServer = false,
                ParentFolderId = "85AB7DEF-09F1-49D5-84E2-97188294425A",
            };
        }

        public async Task CreateDataSourceAsync(DataSource dataSource)
        {
            DataSourceEntry dataSourceDTO = new DataSourceEntry(dataSource);

            var response = await _client
                .CreateRequest(HttpMethod.Post, "api/v1/datasources")
                .SetJsonContent(dataSourceDTO)
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();

            // Apply (deserialized) response content
            var responseDTO = await response.DeserializeTo<DataSourceEntry>();
            // The server's reply is applied to the model before the model is marked as created. An
            // HTTP error throws earlier and leaves IsCreatedOnServer false.
            dataSource.InitPropertiesWithDTO(responseDTO);
            dataSource.IsCreatedOnServer = true;
        }

        public async Task UpdateDataSourceAsync(DataSource dataSource)
        {
            DataSourceEntry dataSourceDTO = new DataSourceEntry(dataSource);

            var response = await _client
                .CreateRequest(new HttpMethod("PATCH"), "api/v1/datasources/" + Uri.EscapeDataString(dataSource.Id))
                .SetJsonContent(dataSourceDTO)
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();

            // Apply (deserialized) response content
            var responseDTO = await response.DeserializeTo<DataSourceEntry>();
            // Only the modification fields are copied back from the reply. Other changes returned
            // by the server are not applied to the model.
            dataSource.ModifiedBy = responseDTO.ModifiedBy;
            // ParseExact with "s" accepts only the sortable pattern with whole seconds and no zone
            // suffix. A reply with fractional seconds or a trailing "Z" throws FormatException,
            // after the server has already applied the update.
            dataSource.ModifiedOnUtc = DateTime.ParseExact(responseDTO.ModifiedOnUTC, "s", CultureInfo.InvariantCulture);
        }

        public async Task<DataSource> GetByIdAsync(string dataSourceId)
        {
            var response = await _client
                .CreateRequest(HttpMethod.Get, "api/v1/datasources/" + Uri.EscapeDataString(dataSourceId))
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();

            // Return deserialized response content
            var dto = await response.DeserializeTo<DataSourceEntry>();
            // The type is read from the DTO first because the DataSource constructor needs it
            // before the other properties are filled in.
            return new DataSource(_client, dto.DataSourceType).InitPropertiesWithDTO(dto);
        }

        public async Task DeleteAsync(string dataSourceId, bool ignoreRemainingReferences)
        {
            // String concatenation formats the bool as "True" or "False" in the query string.
            var response = await _client
                .CreateRequest(HttpMethod.Delete, "api/v1/datasources/" + Uri.EscapeDataString(dataSourceId) + "?ignoreReferences=" + ignoreRemainingReferences)
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();
        }

        /// <summary>
        /// A null parentFolder sends no folder filter.
        /// </summary>
        public async Task<IEnumerable<DataSource>> GetAllAsync(string parentFolder = null)
        {
            var response = await _client
                .CreateRequest(HttpMethod.Get, "api/v1/datasources" + (parentFolder != null ? ("?folder=" + parentFolder) : string.Empty))
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();

            // Return deserialized response content
            var dtos = await response.DeserializeTo<List<DataSourceEntry>>();
            // Select is lazy, so each enumeration of the result builds new DataSource objects from
            // the DTO list.
            return dtos.Select(entry =>
            {
                return new DataSource(this._client, entry.DataSourceType).InitPropertiesWithDTO(entry);
            });
        }

        public async Task<IEnumerable<DataSource>> SearchAsync(string[] keywords)
        {
            // With null or empty keywords, only format=json is sent and no query filter is
            // applied.
            string url = "?format=json";
            if (keywords != null && keywords.Length > 0)
            {
                if (keywords.Length > 10)
                {
                    throw new ArgumentException($"Specifying more than 10 keywords for the search is not supported.", nameof(keywords));
                }

                // The keywords are joined with single spaces, and the spaces count toward the 256
                // limit. For example, {"sales", "region"} becomes "sales region" (12 characters)
                // and is sent as "&query=sales%20region".
                string combinedSearchString = string.Join(" ", keywords);
                if (combinedSearchString.Length > 256)
                {
                    throw new ArgumentException($"Searching with a search text length (combined) of more than 256 characters is not supported.", nameof(keywords));
                }

                // The length check runs on the unescaped text, so the escaped query string can be
                // longer than 256 characters.
                url += "&query=" + Uri.EscapeDataString(combinedSearchString);
            }

            var response = await _client
                .CreateRequest(HttpMethod.Get, "api/v1/datasources" + url)
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();

            // Return deserialized response content
            var dtos = await response.DeserializeTo<List<DataSourceEntry>>();
            return dtos.Select(entry =>
            {
                return new DataSource(this._client, entry.DataSourceType).InitPropertiesWithDTO(entry);
            });
        }

        /// <summary>
        /// Only config is checked for null. The reply's status is checked but its body is not read,
        /// so the model is left unchanged.
        /// </summary>
        public async Task SetConfigurationAsync(DataSource dataSource, DataSourceConfiguration config)
        {
            if (config == null)
            {
                throw new ArgumentNullException(nameof(config));
            }

            var response = await _client
                .CreateRequest(new HttpMethod("PATCH"), "api/v1/datasources/" + Uri.EscapeDataString(dataSource.Id) + "/configuration")
                .SetJsonContent(config)
                .RequireJsonResponse()
                .SendAsync();

            // Check response for error (e.g. authentication errors)
            await response.ThrowForHttpErrorAsync();
        }
        /// <summary>
        /// Wire shape of a data source for request and response bodies. Timestamps travel as
        /// strings in the invariant "s" pattern. The model constructor does not set IsSelected, so
        /// that field is only filled in by deserialization.
        /// </summary>
        internal class DataSourceEntry
        {
            public string Id { get; set; }
            public string Name { get; set; }
            public string Description { get; set; }
            public string CreatedBy { get; set; }
            public string CreatedOnUTC { get; set; }
            public string ModifiedBy { get; set; }
            public string ModifiedOnUTC { get; set; }
            public DataSourceTypes DataSourceType { get; set; }
            public bool IsSelected { get; set; }
            public bool OwnerOnlyEditable { get; set; }
            public string ParentFolderId { get; set; }
            public string ConnectionId { get; set; }

            public DataSourceEntry() { }

            public DataSourceEntry(DataSource model)
            {
                this.Id = model.Id;
                this.Name = model.Name;
                this.Description = model.Description;
                this.CreatedBy = model.CreatedBy;
                // Formatting with "s" drops fractional seconds and any time zone marker, for
                // example 08:15:30.750 becomes "…T08:15:30".
                this.CreatedOnUTC = model.CreatedOnUtc.ToString("s", CultureInfo.InvariantCulture);
                this.ModifiedBy = model.ModifiedBy;
                this.ModifiedOnUTC = model.ModifiedOnUtc.ToString("s", CultureInfo.InvariantCulture);
                this.DataSourceType = model.DataSourceType;
                this.OwnerOnlyEditable = model.OwnerOnlyEditable;
                this.ParentFolderId = model.ParentFolderId;
                this.ConnectionId = model.ConnectionId;
            }
        }
    }
}
