namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents the type of a data source.
	/// </summary>
	public enum DataSourceTypes
	{
		/// <summary>
		/// As the first value it is zero, so an unset field reads as UnknownOrInternal.
		/// </summary>
		UnknownOrInternal,
		/// <summary>
		/// An external application that can be contacted by CL.Data.Provider protocol, but may implement an arbitrary API.
		/// </summary>
		SerializedDataProvider
	}
}
