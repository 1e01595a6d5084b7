using System;
using System.Collections.Generic;
using System.Net.Http;
using evrilix.ReportServer.ClientApi.Services;
using Newtonsoft.Json;

namespace evrilix.ReportServer.ClientApi
{
    /// <summary>
    /// The client of a report server's web API at the given base URL: one HttpClient for all requests, the
    /// authentication applied to its handler and to each request, and the services that build on them.
    /// </summary>
    public class ReportServerClient : IReportServerClient, IReportServerClientInternal, IDisposable
    {
        private readonly Uri _baseUri;
        private readonly HttpClient _httpClient;
        private readonly IHttpAuthenticator _authentication;
        private readonly ReportTemplateService _reportTemplates;
        private readonly ReportTaskService _reportTasks;
        private readonly ExportService _exporter;
        private readonly ManagementService _management;
        private readonly DataSourceService _dataSources;
        private readonly UserGroupService _userGroups;

        /// <summary>
        /// Without options (or without an authenticator in them) the client signs in with the Windows login.
        /// </summary>
        public ReportServerClient(string apiUrl, ClientOptions options = null)
        {
            _baseUri = new Uri(apiUrl.EndsWith("/") ? apiUrl : apiUrl + "/");
            _authentication = options?.Authentication ?? new WindowsAuthentication();
            var handler = new HttpClientHandler();
            _authentication.ApplyToHttpHandler(handler);
            _httpClient = new HttpClient(handler);
            _reportTemplates = new ReportTemplateService(this);
            _reportTasks = new ReportTaskService(this);
            _exporter = new ExportService(this);
            _management = new ManagementService(this);
            _dataSources = new DataSourceService(this);
            _userGroups = new UserGroupService(this);
        }

        public IReportTemplateService ReportTemplates => _reportTemplates;
        public IReportTaskService ReportTasks => _reportTasks;
        public IExportService Exporter => _exporter;
        public IManagementService Management => _management;
        public IDataSourceService DataSources => _dataSources;
        /// <summary>Not offered by this client: nothing in the library lists export profiles.</summary>
        public IExportProfileService ExportProfiles => null;

        IReportTemplateServiceInternal IReportServerClientInternal.ReportTemplates => _reportTemplates;
        IUserGroupServiceInternal IReportServerClientInternal.UserGroups => _userGroups;
        IDataSourceServiceInternal IReportServerClientInternal.DataSources => _dataSources;
        IReportTaskServiceInternal IReportServerClientInternal.ReportTasks => _reportTasks;
        IExportServiceInternal IReportServerClientInternal.Exporter => _exporter;
        IManagementServiceInternal IReportServerClientInternal.Management => _management;
        IExportProfileServiceInternal IReportServerClientInternal.ExportProfiles => null;
        IRepositoryServiceInternal IReportServerClientInternal.Repository => null;

        public JsonSerializerSettings DefaultJsonSerializerSettings { get; } = new JsonSerializerSettings();

        /// <summary>
        /// A request to the base URL plus relativeUri and query, authenticated, carrying the HttpClient and this
        /// client for SendAsync and the JSON helpers.
        /// </summary>
        public HttpRequestMessage CreateRequest(HttpMethod method, string relativeUri, string query = null)
        {
            var request = new HttpRequestMessage(method, new Uri(_baseUri, relativeUri + query));
            request.Properties[HttpMessageExtensions.REQUEST_PROPERTY_HTTPCLIENT] = _httpClient;
            request.Properties[HttpMessageExtensions.REQUEST_PROPERTY_APICLIENT] = this;
            _authentication.ApplyToRequest(request);
            return request;
        }

        /// <summary>
        /// Asks the server for the rights of the signed-in user (GET api/v1/users/current/rights, their names).
        /// </summary>
        public bool HasPermissionTo(UserRights right)
        {
            var response = CreateRequest(HttpMethod.Get, "api/v1/users/current/rights").RequireJsonResponse().SendAsync().GetAwaiter().GetResult();
            response.ThrowForHttpErrorAsync().GetAwaiter().GetResult();
            return response.DeserializeTo<List<UserRights>>().GetAwaiter().GetResult().Contains(right);
        }

        public void Dispose()
        {
            _httpClient.Dispose();
        }
    }
}
