using evrilix.ReportServer.ClientApi.Services;
using static evrilix.ReportServer.ClientApi.Services.RepositoryService;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;

namespace evrilix.ReportServer.ClientApi.Objects
{
	/// <summary>
	/// Represents a session with the internal repository, in order to manipulate ReportServer project items
	/// </summary>
	public class RepositorySession : IDisposable
	{
		/// <summary>
		/// All service calls go through this client; the session only holds its ID and forwards
		/// requests.
		/// </summary>
		private readonly IReportServerClientInternal _client;
		private readonly string _repositorySessionId;
		private readonly Timer _keepAliveTimer;

		private bool disposedValue = false; // To detect redundant calls

		/// <summary>
		/// Returns the item ID of the internal repository root folder.
		/// </summary>
		public string RootProjectItemId
		{
			get
			{
				return ROOTPROJECT_REPOSITORY_INTERNALID;
			}
		}
		private const string ROOTPROJECT_REPOSITORY_INTERNALID = "repository://{00000000-0000-0000-0000-000000000000}";

		internal string SessionId
		{
			get { return _repositorySessionId; }
		}

		internal RepositorySession(IReportServerClientInternal client, string repositorySessionId)
		{
			_client = client;
			_repositorySessionId = repositorySessionId;

			// The timer holds only a weak reference, so it does not keep the session alive; the
			// first renewal fires one minute after creation and then every minute.
			_keepAliveTimer = new Timer(RenewSessionLifetime, new WeakReference<RepositorySession>(this), TimeSpan.FromMinutes(1), TimeSpan.FromMinutes(1));
		}

		/// <summary>
		/// Runs on a thread-pool thread, and the renewal task is started without being awaited, so
		/// its exceptions are not observed here.
		/// </summary>
		private static void RenewSessionLifetime(object objSession)
		{
			// If the session has already been collected, nothing is renewed.
			if ((objSession as WeakReference<RepositorySession>).TryGetTarget(out var session))
			{
				session.RenewSessionLifetimeAsync().ConfigureAwait(false);
			}
		}

		/// <summary>
		/// Creates an instance of a new, not previously persisted item.
		/// </summary>
		/// <param name="itemId">The item ID.</param>
		/// <param name="type">The item type.</param>
		/// <returns>The new item that was created.</returns>
		public TemplateRepositoryItem NewItem(string itemId, string type)
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			return new TemplateRepositoryItem(this, itemId, type);
		}

		/// <summary>
		/// Asynchronously fetches all items of the repository.
		/// </summary>
		/// <returns>The items that were fetched.</returns>
		public async Task<IEnumerable<TemplateRepositoryItem>> GetAllItemsAsync()
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			return await _client.Repository.GetAllItemsAsync(this);
		}

		internal async Task CreateOrUpdateItemAsync(TemplateRepositoryItem item, byte[] content)
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			await _client.Repository.CreateOrUpdateItemAsync(_repositorySessionId, item, content);
		}

		internal async Task<Stream> GetContentStreamAsync(TemplateRepositoryItem item)
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			return await _client.Repository.GetItemContentStreamAsync(_repositorySessionId, item.ItemId);
		}

		/// <summary>
		/// Deletes an item from the internal repository
		/// </summary>
		/// <param name="item">The item to delete </param>
		public async Task DeleteItemAsync(TemplateRepositoryItem item)
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			await _client.Repository.DeleteItemAsync(_repositorySessionId, item.ItemId);
		}

		/// <summary>
		/// Closes the session with the repository. Please use simple "using" blocks instead of this method.
		/// </summary>
		public async Task CloseRepositorySession()
		{
			// Repeated calls return quietly instead of throwing, unlike the other members.
			if (disposedValue)
				return;

			// The flag is set before the server call, so a failed close still leaves the session
			// unusable on the client side.
			disposedValue = true;
			await _client.Repository.CloseRepositorySession(_repositorySessionId);
		}

		/// <summary>
		/// Commits the changes. This method could require some minutes, because a lot of data might have to be synchronized. Moreover, exceptions and conflicting changes must be handled correctly.
		/// </summary>
		public async Task CommitChangesAsync()
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			await _client.Repository.CommitChangesAsync(_repositorySessionId);
		}

		private async Task RenewSessionLifetimeAsync()
		{
			if (disposedValue)
				throw new ObjectDisposedException(nameof(RepositorySession));

			await _client.Repository.RenewSessionLifetimeAsync(_repositorySessionId);
		}

		/// <summary>
		/// The timer is stopped and the server-side close is started on the thread pool without
		/// waiting for it, so Dispose returns before the server session is closed.
		/// </summary>
		protected virtual void Dispose(bool disposing)
		{
			if (!disposedValue)
			{
				if (disposing)
				{
					_keepAliveTimer.Dispose();
					Task.Run(() => _client.Repository.CloseRepositorySession(_repositorySessionId));
				}

				// Once set, every public operation except closing throws ObjectDisposedException.
				disposedValue = true;
			}
		}

		public void Dispose()
		{
			Dispose(true);
		}
	}
}
