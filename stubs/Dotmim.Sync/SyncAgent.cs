// Stand-in for Dotmim.Sync (not the real library), with the types and members that 148 calls.
// What it does: the client keeps its scopes in the tables <ScopeInfoTableName> and
// <ScopeInfoTableName>_client of its own database (SQL Server, here the SQL stand-in); the scope
// definitions (name and tables) come from the web sync server, which answers
// GET <url>?scope=NAME&db=DB with {"name":…,"tables":[…]} (404: no such scope) and
// POST <url>?scope=NAME&db=DB (body: the parameters) with {"changesDownloaded":n,"changesUploaded":n}
// (410: the client's scope is out of date). It moves no rows: a sync reports the server's counts,
// which are 0 for the stand-in server, and stamps the client's scope row.
using System.Net;
using Dotmim.Sync.Enumerations;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;

namespace Dotmim.Sync
{
    public class SyncOptions
    {
        public string ScopeInfoTableName { get; set; } = "scope_info";
    }

    public class SyncSet
    {
        public List<string> Tables { get; set; } = new();
    }

    public class ScopeInfo
    {
        public string Name { get; set; } = "";
        public SyncSet? Schema { get; set; }
    }

    public class ScopeInfoClient
    {
        public string Name { get; set; } = "";
        public SyncParameters? Parameters { get; set; }
        public DateTime? LastSync { get; set; }
    }

    public class SyncParameter
    {
        public string Name { get; set; } = "";
        public object? Value { get; set; }
        public override string ToString() => $"{Name}={Value}";
    }

    public class SyncParameters : List<SyncParameter>
    {
        public SyncParameters() { }
        public SyncParameters(params (string Name, object Value)[] parameters) => AddRange(parameters.Select(p => new SyncParameter { Name = p.Name, Value = p.Value }));
    }

    [Flags]
    public enum SyncProvision
    {
        None = 0, Table = 1, TrackingTable = 2, StoredProcedures = 4, Triggers = 8, ScopeInfo = 16, ScopeInfoClient = 32
    }

    public class ProgressArgs
    {
        public ProgressArgs(double progressPercentage, string message) { ProgressPercentage = progressPercentage; Message = message; }
        public double ProgressPercentage { get; }
        public string Message { get; }
    }

    public class SynchronousProgress<T> : IProgress<T>
    {
        private readonly Action<T> _handler;
        public SynchronousProgress(Action<T> handler) => _handler = handler;
        public void Report(T value) => _handler(value);
    }

    public class SyncResult
    {
        public int TotalChangesDownloadedFromServer { get; set; }
        public int TotalChangesUploadedToServer { get; set; }
        public override string ToString() => $"Synchronization done. Total changes downloaded: {TotalChangesDownloadedFromServer}, uploaded: {TotalChangesUploadedToServer}";
    }

    public class OutOfDateException : Exception
    {
        public OutOfDateException(string message) : base(message) { }
    }

    public abstract class CoreProvider
    {
        protected CoreProvider(string connectionString) => ConnectionString = connectionString;
        public string ConnectionString { get; }
    }

    /// <summary>
    /// The client side: its scope rows in its own database.
    /// </summary>
    public class LocalOrchestrator
    {
        private readonly CoreProvider _provider;
        private readonly SyncOptions _options;

        public LocalOrchestrator(CoreProvider provider, SyncOptions options) { _provider = provider; _options = options; }

        string Table => "[" + _options.ScopeInfoTableName.Replace("]", "]]") + "]";
        string ClientTable => "[" + (_options.ScopeInfoTableName + "_client").Replace("]", "]]") + "]";

        async Task<List<T>> QueryAsync<T>(string sql, Func<SqlDataReader, T> read, params (string, object?)[] args)
        {
            await using var connection = new SqlConnection(_provider.ConnectionString);
            await connection.OpenAsync();
            await using (var create = new SqlCommand($"IF OBJECT_ID('{_options.ScopeInfoTableName}') IS NULL CREATE TABLE {Table} (sync_scope_name NVARCHAR(100) NOT NULL PRIMARY KEY, sync_scope_schema NVARCHAR(MAX) NULL); " +
                $"IF OBJECT_ID('{_options.ScopeInfoTableName}_client') IS NULL CREATE TABLE {ClientTable} (sync_scope_name NVARCHAR(100) NOT NULL, sync_scope_parameters NVARCHAR(MAX) NULL, scope_last_sync DATETIME NULL)", connection))
                await create.ExecuteNonQueryAsync();
            await using var command = new SqlCommand(sql, connection);
            foreach (var (name, value) in args) command.Parameters.AddWithValue(name, value ?? DBNull.Value);
            var result = new List<T>();
            await using var reader = await command.ExecuteReaderAsync();
            while (await reader.ReadAsync()) result.Add(read(reader));
            return result;
        }

        static ScopeInfo ReadScopeInfo(SqlDataReader r) => new ScopeInfo
        {
            Name = r.GetString(0),
            Schema = r.IsDBNull(1) ? null : JsonConvert.DeserializeObject<SyncSet>(r.GetString(1))
        };

        public Task<List<ScopeInfo>> GetAllScopeInfosAsync() =>
            QueryAsync($"SELECT sync_scope_name, sync_scope_schema FROM {Table}", ReadScopeInfo);

        public Task<List<ScopeInfoClient>> GetAllScopeInfoClientsAsync() =>
            QueryAsync($"SELECT sync_scope_name, sync_scope_parameters, scope_last_sync FROM {ClientTable}", r => new ScopeInfoClient
            {
                Name = r.GetString(0),
                Parameters = r.IsDBNull(1) ? null : JsonConvert.DeserializeObject<SyncParameters>(r.GetString(1)),
                LastSync = r.IsDBNull(2) ? null : r.GetDateTime(2)
            });

        /// <summary>
        /// A scope that is not provisioned here comes back without schema.
        /// </summary>
        public async Task<ScopeInfo> GetScopeInfoAsync(string scopeName) =>
            (await QueryAsync($"SELECT sync_scope_name, sync_scope_schema FROM {Table} WHERE sync_scope_name = @name", ReadScopeInfo, ("@name", scopeName))).FirstOrDefault()
            ?? new ScopeInfo { Name = scopeName };

        public async Task<ScopeInfo> ProvisionAsync(ScopeInfo scopeInfo, SyncProvision provision, bool overwrite)
        {
            if (overwrite) await DeleteScopeInfoAsync(scopeInfo);
            await QueryAsync($"INSERT INTO {Table} (sync_scope_name, sync_scope_schema) VALUES (@name, @schema)", r => 0,
                ("@name", scopeInfo.Name), ("@schema", JsonConvert.SerializeObject(scopeInfo.Schema)));
            return scopeInfo;
        }

        /// <summary>
        /// Only the scope rows exist here (no procedures, triggers or tracking tables): they go
        /// when ScopeInfo is asked for.
        /// </summary>
        public async Task<bool> DeprovisionAsync(string scopeName, SyncProvision provision)
        {
            if (provision.HasFlag(SyncProvision.ScopeInfo))
                await DeleteScopeInfoAsync(new ScopeInfo { Name = scopeName });
            return true;
        }

        public async Task<bool> DeleteScopeInfoAsync(ScopeInfo scopeInfo)
        {
            await QueryAsync($"DELETE FROM {Table} WHERE sync_scope_name = @name", r => 0, ("@name", scopeInfo.Name));
            return true;
        }

        /// <summary>
        /// Without tracking tables no row is untracked: nothing to mark.
        /// </summary>
        public Task<bool> UpdateUntrackedRowsAsync(string scopeName) => Task.FromResult(true);

        internal async Task StampAsync(string scopeName, SyncParameters? parameters)
        {
            var json = parameters == null ? null : JsonConvert.SerializeObject(parameters);
            await QueryAsync($"DELETE FROM {ClientTable} WHERE sync_scope_name = @name AND (sync_scope_parameters = @p OR (sync_scope_parameters IS NULL AND @p IS NULL))", r => 0, ("@name", scopeName), ("@p", json));
            await QueryAsync($"INSERT INTO {ClientTable} (sync_scope_name, sync_scope_parameters, scope_last_sync) VALUES (@name, @p, @now)", r => 0, ("@name", scopeName), ("@p", json), ("@now", DateTime.Now));
        }
    }

    public class SyncAgent
    {
        private readonly Web.Client.WebRemoteOrchestrator _remote;

        public SyncAgent(CoreProvider clientProvider, Web.Client.WebRemoteOrchestrator remoteOrchestrator, SyncOptions options)
        {
            LocalOrchestrator = new LocalOrchestrator(clientProvider, options);
            _remote = remoteOrchestrator;
        }

        public LocalOrchestrator LocalOrchestrator { get; }

        public async Task<SyncResult> SynchronizeAsync(string scopeName, SyncType syncType, SyncParameters? parameters, IProgress<ProgressArgs>? progress)
        {
            var local = await LocalOrchestrator.GetScopeInfoAsync(scopeName);
            if (local.Schema == null) throw new Exception($"Scope {scopeName} is not provisioned on the client");
            progress?.Report(new ProgressArgs(0, $"Scope {scopeName}: {string.Join(", ", local.Schema.Tables)}"));
            var result = await _remote.SynchronizeAsync(scopeName, parameters);
            await LocalOrchestrator.StampAsync(scopeName, parameters);
            progress?.Report(new ProgressArgs(1, $"Scope {scopeName} synchronized"));
            return result;
        }
    }
}

namespace Dotmim.Sync.Enumerations
{
    public enum SyncType { Normal, Reinitialize, ReinitializeWithUpload }
}

namespace Dotmim.Sync.SqlServer
{
    public class SqlSyncProvider : CoreProvider
    {
        public SqlSyncProvider(string connectionString) : base(connectionString) { }
    }

    public class SqlSyncChangeTrackingProvider : SqlSyncProvider
    {
        public SqlSyncChangeTrackingProvider(string connectionString) : base(connectionString) { }
    }
}

namespace Dotmim.Sync.Web.Client
{
    /// <summary>
    /// The server side, reached over HTTP; identifier names the server database.
    /// </summary>
    public class WebRemoteOrchestrator
    {
        private readonly string _serviceUri;
        private readonly string _identifier;

        public WebRemoteOrchestrator(string serviceUri, object? serializer, object? converter, HttpClient? client, int maxDownladingDegreeOfParallelism, string identifier)
        {
            _serviceUri = serviceUri;
            _identifier = identifier;
            HttpClient = client ?? new HttpClient();
        }

        public HttpClient HttpClient { get; }

        string Url(string scopeName) => $"{_serviceUri}?scope={Uri.EscapeDataString(scopeName)}&db={Uri.EscapeDataString(_identifier)}";

        public async Task<ScopeInfo> GetScopeInfoAsync(string scopeName)
        {
            using var response = await HttpClient.GetAsync(Url(scopeName));
            if (response.StatusCode == HttpStatusCode.NotFound) return new ScopeInfo { Name = scopeName };
            response.EnsureSuccessStatusCode();
            var answer = JsonConvert.DeserializeAnonymousType(await response.Content.ReadAsStringAsync(), new { name = "", tables = new List<string>() })!;
            return new ScopeInfo { Name = answer.name, Schema = new SyncSet { Tables = answer.tables } };
        }

        internal async Task<SyncResult> SynchronizeAsync(string scopeName, SyncParameters? parameters)
        {
            using var response = await HttpClient.PostAsync(Url(scopeName), new StringContent(JsonConvert.SerializeObject(parameters ?? new SyncParameters())));
            var text = await response.Content.ReadAsStringAsync();
            if (response.StatusCode == HttpStatusCode.Gone) throw new OutOfDateException(text);
            response.EnsureSuccessStatusCode();
            var answer = JsonConvert.DeserializeAnonymousType(text, new { changesDownloaded = 0, changesUploaded = 0 })!;
            return new SyncResult { TotalChangesDownloadedFromServer = answer.changesDownloaded, TotalChangesUploadedToServer = answer.changesUploaded };
        }
    }
}
