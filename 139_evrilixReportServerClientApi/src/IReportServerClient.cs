using evrilix.ReportServer.ClientApi.Services;

namespace evrilix.ReportServer.ClientApi
{
	/// <summary>
	/// Represents a general client for interaction with the ReportServer API
	/// </summary>
	public interface IReportServerClient
	{
		/// <summary>
		/// The mechanism for report template handling
		/// </summary>
		IReportTemplateService ReportTemplates { get; }
		/// <summary>
		/// The mechanism for handling report tasks (jobs), which are able to produce reports.
		/// </summary>
		IReportTaskService ReportTasks { get; }
		/// <summary>
		/// The mechanism for exporting reports by report tasks.
		/// </summary>
		IExportService Exporter { get; }
		/// <summary>
		/// The mechanism for basic management tasks.
		/// </summary>
		IManagementService Management { get; }
		/// <summary>
		/// The mechanism for listing, reading or deleting data sources.
		/// </summary>
		IDataSourceService DataSources { get; }
		/// <summary>
		/// The mechanism for listing, reading or deleting export profiles.
		/// </summary>
		IExportProfileService ExportProfiles { get; }

		/// <summary>
		/// Checks if the user has permission for the given user right.
		/// </summary>
		/// <param name="right">One of the user rights, e.g. <see cref="UserRights.UseTaskPlaner"/>.</param>
		/// <returns>True, if the user has permission, false if not.</returns>
		bool HasPermissionTo(UserRights right);
	}
}
