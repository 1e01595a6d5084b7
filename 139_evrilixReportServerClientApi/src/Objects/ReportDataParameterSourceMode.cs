namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// <para>Controls the query mode of data parameter source.</para>
	/// <para>Querying a database may be enabled by default, e.g. when this query is faster e.g. due to indices, but doesn't allow new values.</para>
	/// </summary>
	public enum ReportDataParameterSourceMode
	{
		/// <summary>
		/// Database is the default value of this enum, so an unset field gives database querying.
		/// </summary>
		Database,
		Choice,
		/// <summary>
		/// Values count up from zero in declaration order, so reordering changes them.
		/// </summary>
		EditableText
	}
}
