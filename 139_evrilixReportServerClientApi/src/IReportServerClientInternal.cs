/*
 * Internal contract for the client: it exposes the internal service objects, a request factory
 * taking a relative URI and optional query, and shared JSON serializer settings.
 */
using evrilix.ReportServer.ClientApi.Services;
using Newtonsoft.Json;
using System.Net.Http;

namespace evrilix.ReportServer.ClientApi
{
	internal interface IReportServerClientInternal
	{
		IReportTemplateServiceInternal ReportTemplates { get; }
		IUserGroupServiceInternal UserGroups { get; }
		IDataSourceServiceInternal DataSources { get; }
		IReportTaskServiceInternal ReportTasks { get; }
		IExportServiceInternal Exporter { get; }
		IManagementServiceInternal Management { get; }
		IExportProfileServiceInternal ExportProfiles { get; }
		/// <summary>
		/// RepositorySession sends its item, commit, keep-alive and close calls through this
		/// service.
		/// </summary>
		IRepositoryServiceInternal Repository { get; }
		HttpRequestMessage CreateRequest(HttpMethod method, string relativeUri, string query = null);
		JsonSerializerSettings DefaultJsonSerializerSettings { get; }
	}
}
