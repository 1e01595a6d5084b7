using static evrilix.ReportServer.ClientApi.Services.ManagementService;

namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents a folder for data sources, and optionally contains sub-folders.
	/// </summary>
	public sealed class DatasourceFolder : FolderBase<DatasourceFolder>
	{
		/// <summary>
		/// The ID of the root folder.
		/// </summary>
		public const string RootFolderId = "85AB7DEF-09F1-49D5-84E2-97188294425A";

		internal DatasourceFolder(DatasourceFolderItem item) : base(item.Id, item.Name, item.SubItems?.ConvertAll(i => new DatasourceFolder(i)))
		{
		}
	}
}
