namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// A type of report that describes its intended use and available features.
	/// </summary>
	public enum ReportProjectType
	{
		/// <summary>
		/// No special report type, only basic report.
		/// </summary>
		Default = 2,
		/// <summary>
		/// A report that is designed for configuration of one label type.
		/// </summary>
		Label = 1,
		/// <summary>
		/// A report for generation of lists, allows one report data source and some basic features.
		/// </summary>
		List = Default,
		/// <summary>
		/// A report for generation of cards, allows one report data source and more more features, customizable preview mode, merging of cards.
		/// </summary>
		Card = 3,
		/// <summary>
		/// A special type of list, with a master/parent data source and a sub-detail data source in a child table.
		/// </summary>
		MasterDetailList = 4
	}
}
