namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// The type of user input control.
	/// </summary>
	public enum ReportDataParameterControlType
	{
		/// <summary>
		/// Values count up from zero in declaration order, so reordering changes the numbers.
		/// </summary>
		Text,
		Date,
		BoolYesNo,
		BoolTrueFalse,
		DateWithTime
	}
}
