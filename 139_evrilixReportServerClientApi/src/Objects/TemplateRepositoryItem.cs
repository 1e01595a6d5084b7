using static evrilix.ReportServer.ClientApi.Services.RepositoryService;
using System;
using System.Globalization;
using System.IO;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents one item of the repository, e.g. a report template or data source.
	/// </summary>
	public class TemplateRepositoryItem
	{
		/// <summary>
		/// Every save and load goes through this session, so the item is only usable while that
		/// session has not been disposed.
		/// </summary>
		private readonly RepositorySession _container;

		/// <summary>
		/// The unique ID of the repository item
		/// </summary>
		public string ItemId { get; private set; }

		/// <summary>
		/// the last modification date, in UTC format
		/// </summary>
		public DateTime LastModificationUtc { get; set; }

		/// <summary>
		/// type of the repository item. This depends on the software version and is not meant to be processed programmatically. 
		/// </summary>
		public string Type { get; set; }

		/// <summary>
		/// internal descriptor of the item.
		/// </summary>
		public string Descriptor { get; set; }

		internal TemplateRepositoryItem(RepositorySession container, string itemId, string type)
		{
			_container = container;
			ItemId = itemId;
			Type = type;
		}

		/// <summary>
		/// Builds an item from a server entry; the server must send the modification time in the
		/// sortable "s" format, for example "2020-05-01T13:45:00", otherwise ParseExact throws a
		/// FormatException.
		/// </summary>
		internal TemplateRepositoryItem(RepositorySession container, RepositoryItemEntry dto) : this(container, dto.ItemId, dto.Type)
		{
			// ParseExact with "s" gives a DateTime of Unspecified kind; it is treated as UTC only
			// by convention.
			LastModificationUtc = DateTime.ParseExact(dto.LastModificationUtc, "s", System.Globalization.CultureInfo.InvariantCulture);
			Descriptor = dto.Descriptor;
		}

		/// <summary>
		/// Saves the item properties to the repository, e.g. when these have changed.
		/// If the item does not exist in the repository, it will be created.
		/// If any directory in the path to the item does not exist, it will be created.
		/// </summary>
		public async Task SavePropertiesAsync()
		{
			// A null content means only the properties are sent.
			await _container.CreateOrUpdateItemAsync(this, content: null);
		}

		/// <summary>
		/// Saves the item with properties and the given content to the repository.
		/// If the item does not exist in the repository, it will be created.
		/// If any directory in the path to the item does not exist, it will be created.
		/// </summary>
		/// <param name="fileContent">The file content that was previously loaded by the GetContentStreamAsync() method.</param>
		public async Task SavePropertiesAndContentAsync(byte[] fileContent)
		{
			// The content is passed through unchanged; a null array behaves like
			// SavePropertiesAsync.
			await _container.CreateOrUpdateItemAsync(this, fileContent);
		}

		/// <summary>
		/// Loads the file contents of the repository item and returns it to the caller as stream.
		/// </summary>
		/// <returns>The content stream.</returns>
		public async Task<Stream> GetContentStreamAsync()
		{
			return await _container.GetContentStreamAsync(this);
		}
	}
}
