using static evrilix.ReportServer.ClientApi.Services.ManagementService;

namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents a folder that can contain report template folders and report templates.
	/// </summary>
	public sealed class TemplateFolder : FolderBase<TemplateFolder>
	{
		/// <summary>
		/// The ID of the root folder.
		/// </summary>
		public const string RootFolderId = "85AB7DEF-09F1-49D5-84E2-97188294425A";

		internal TemplateFolder(TemplateFolderItem item) : base(item.Id, item.Name, item.SubItems?.ConvertAll(i => new TemplateFolder(i)))
		{
		}
	}
}
