namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// The type of the source of data.
	/// </summary>
	public enum ReportDataParameterSourceType
	{
		/// <summary>
		/// Text is zero and is therefore the default; reordering changes the numbers.
		/// </summary>
		Text,
		Numeric,
		Date,
		Boolean
	}
}
