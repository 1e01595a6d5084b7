namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Informs about the severity of a certain situation or error.
	/// </summary>
	public enum MessageType
	{
		/// <summary>
		/// Only debug information, may or may not be helpful for problem analysis.
		/// </summary>
		Debug,
		/// <summary>
		/// General information.
		/// </summary>
		Information,
		/// <summary>
		/// Warning. A certain action will or may lead to problems when the report is generated.
		/// </summary>
		Warning,
		/// <summary>
		/// Refers to an error or problem that cannot be resolved by an internal action. The situation cannot be handled without changes in a report template or data source.
		/// </summary>
		Error,
		/// <summary>
		/// A problem that is often cannot be resolved by automatism.
		/// </summary>
		HealthIssue
	}
}
