namespace evrilix.ReportServer.ClientApi
{
	/// <summary>
	/// A user right to check
	/// </summary>
	public enum UserRights
	{
		/// <summary>
		/// The right to manage the system settings, users and user groups.
		/// </summary>
		ManageSystem,
		/// <summary>
		/// The right to manage report templates.
		/// </summary>
		ManageReportTemplates,
		/// <summary>
		/// The right to manage data sources.
		/// </summary>
		ManageDataSources,
		/// <summary>
		/// The right to use the task planner, e.g. to output reports.
		/// </summary>
		UseTaskPlaner,
		/// <summary>
		/// The right to manage report elements.
		/// </summary>
		ManageReportElements
	}
}
