// Stand-in for Dotmim.Sync (not the real library), with the types and members that 148 calls.
// What it does: the client keeps its scopes in the tables <ScopeInfoTableName> and
// <ScopeInfoTableName>_client of its own database (SQL Server, here the SQL stand-in); the scope
// definitions (name and tables) come from the web sync server, which answers
// GET <url>?scope=NAME&db=DB with {"name":…,"tables":[…]} (404: no such scope) and
// POST <url>?scope=NAME&db=DB with {"changesDownloaded":n,"changesUploaded":n,"timestamp":n,"changes":{table:{key:row}}}
// (410: the client's scope is out of date). A sync reads the rows of the scope's tables (those with a
// primary key that the client database holds; rows whose columns named like a parameter hold another
// value are left out), sends those whose hash differs from the one stored at the scope's last sync
// (body: parameters, the server timestamp of that sync and the changes, rows keyed by the JSON array of
// their key values), applies the rows the server sends back (update by key, else insert) and stores the
// server's timestamp and the rows' hashes in the scope's _client row. Rows deleted on the client are
// not sent.
using System.Data;
using System.Data.Common;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using Dotmim.Sync.Enumerations;
using Microsoft.Data.SqlClient;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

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
        internal long ServerTimestamp { get; set; }
        internal Dictionary<string, Dictionary<string, string>> RowHashes { get; set; } = new();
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

    /// <summary>
    /// The rows of one table of a scope, keyed by the JSON array of their primary key values.
    /// </summary>
    internal class SyncTable
    {
        public string Name = "";
        public List<DbColumn> Columns = new();
        public Dictionary<string, JObject> Rows = new();

        public static string Hash(JObject row) => Convert.ToHexString(MD5.HashData(Encoding.UTF8.GetBytes(row.ToString(Formatting.None))));

        public static bool Matches(JObject row, SyncParameters? parameters) =>
            parameters == null || parameters.All(p => row.GetValue(p.Name, StringComparison.OrdinalIgnoreCase) is not JToken value || value.ToString() == p.Value?.ToString());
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
                $"IF OBJECT_ID('{_options.ScopeInfoTableName}_client') IS NULL CREATE TABLE {ClientTable} (sync_scope_name NVARCHAR(100) NOT NULL, sync_scope_parameters NVARCHAR(MAX) NULL, scope_last_sync DATETIME NULL, scope_server_timestamp BIGINT NULL, scope_row_hashes NVARCHAR(MAX) NULL)", connection))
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
            QueryAsync($"SELECT sync_scope_name, sync_scope_parameters, scope_last_sync, scope_server_timestamp, scope_row_hashes FROM {ClientTable}", r => new ScopeInfoClient
            {
                Name = r.GetString(0),
                Parameters = r.IsDBNull(1) ? null : JsonConvert.DeserializeObject<SyncParameters>(r.GetString(1)),
                LastSync = r.IsDBNull(2) ? null : r.GetDateTime(2),
                ServerTimestamp = r.IsDBNull(3) ? 0 : r.GetInt64(3),
                RowHashes = r.IsDBNull(4) ? new() : JsonConvert.DeserializeObject<Dictionary<string, Dictionary<string, string>>>(r.GetString(4))!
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
        /// Rows that have no hash stored for the scope are sent on every sync anyway: nothing to mark.
        /// </summary>
        public Task<bool> UpdateUntrackedRowsAsync(string scopeName) => Task.FromResult(true);

        static string Quote(string name) => "[" + name.Replace("]", "]]") + "]";

        /// <summary>
        /// The rows of the table that match the parameters; null for a table the database doesn't
        /// hold or that has no primary key.
        /// </summary>
        internal async Task<SyncTable?> ReadTableAsync(string table, SyncParameters? parameters)
        {
            if ((await QueryAsync("SELECT OBJECT_ID(@t)", r => r.IsDBNull(0), ("@t", table)))[0]) return null;
            await using var connection = new SqlConnection(_provider.ConnectionString);
            await connection.OpenAsync();
            await using var command = new SqlCommand($"SELECT * FROM {Quote(table)}", connection);
            await using var reader = await command.ExecuteReaderAsync(CommandBehavior.KeyInfo);
            var result = new SyncTable { Name = table, Columns = reader.GetColumnSchema().Where(c => c.IsHidden != true).ToList() };
            var keys = result.Columns.Where(c => c.IsKey == true).ToList();
            if (keys.Count == 0) return null;
            while (await reader.ReadAsync())
            {
                var row = new JObject(result.Columns.Select(c => new JProperty(c.ColumnName, reader.IsDBNull(c.ColumnOrdinal!.Value) ? null : reader.GetValue(c.ColumnOrdinal.Value))));
                if (SyncTable.Matches(row, parameters))
                    result.Rows[new JArray(keys.Select(k => row[k.ColumnName])).ToString(Formatting.None)] = row;
            }
            return result;
        }

        /// <summary>
        /// Writes each row over the one with its key, or inserts it (with its identity value).
        /// </summary>
        internal async Task ApplyAsync(SyncTable table, Dictionary<string, JObject> rows)
        {
            await using var connection = new SqlConnection(_provider.ConnectionString);
            await connection.OpenAsync();
            var keys = table.Columns.Where(c => c.IsKey == true).ToList();
            var set = table.Columns.Where(c => c.IsKey != true && c.IsAutoIncrement != true).ToList();
            string P(DbColumn c) => "@p" + table.Columns.IndexOf(c);
            var identity = table.Columns.Any(c => c.IsAutoIncrement == true);
            var update = $"UPDATE {Quote(table.Name)} SET {string.Join(", ", set.Select(c => $"{Quote(c.ColumnName)} = {P(c)}"))} WHERE {string.Join(" AND ", keys.Select(c => $"{Quote(c.ColumnName)} = {P(c)}"))}";
            var insert = (identity ? $"SET IDENTITY_INSERT {Quote(table.Name)} ON; " : "") +
                $"INSERT INTO {Quote(table.Name)} ({string.Join(", ", table.Columns.Select(c => Quote(c.ColumnName)))}) VALUES ({string.Join(", ", table.Columns.Select(P))})" +
                (identity ? $"; SET IDENTITY_INSERT {Quote(table.Name)} OFF" : "");
            foreach (var row in rows.Values)
            {
                async Task<int> RunAsync(string sql)
                {
                    await using var command = new SqlCommand(sql, connection);
                    foreach (var c in table.Columns)
                        command.Parameters.AddWithValue(P(c), row.GetValue(c.ColumnName, StringComparison.OrdinalIgnoreCase) is JToken v && v.Type != JTokenType.Null ? v.ToObject(c.DataType!) : DBNull.Value);
                    return await command.ExecuteNonQueryAsync();
                }
                if (await RunAsync(update) == 0) await RunAsync(insert);
            }
        }

        internal async Task StampAsync(string scopeName, SyncParameters? parameters, long serverTimestamp, Dictionary<string, Dictionary<string, string>> rowHashes)
        {
            var json = parameters == null ? null : JsonConvert.SerializeObject(parameters);
            await QueryAsync($"DELETE FROM {ClientTable} WHERE sync_scope_name = @name AND (sync_scope_parameters = @p OR (sync_scope_parameters IS NULL AND @p IS NULL))", r => 0, ("@name", scopeName), ("@p", json));
            await QueryAsync($"INSERT INTO {ClientTable} (sync_scope_name, sync_scope_parameters, scope_last_sync, scope_server_timestamp, scope_row_hashes) VALUES (@name, @p, @now, @ts, @hashes)", r => 0,
                ("@name", scopeName), ("@p", json), ("@now", DateTime.Now), ("@ts", serverTimestamp), ("@hashes", JsonConvert.SerializeObject(rowHashes)));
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
            var json = parameters == null ? null : JsonConvert.SerializeObject(parameters);
            var client = (await LocalOrchestrator.GetAllScopeInfoClientsAsync())
                .FirstOrDefault(c => c.Name == scopeName && (c.Parameters == null ? null : JsonConvert.SerializeObject(c.Parameters)) == json) ?? new ScopeInfoClient();

            var tables = new List<SyncTable>();
            foreach (var name in local.Schema.Tables)
                if (await LocalOrchestrator.ReadTableAsync(name, parameters) is SyncTable table) tables.Add(table);
            // the rows whose hash differs from the one of the last sync (or that have none) are new or changed
            var changes = tables.ToDictionary(t => t.Name, t => t.Rows
                .Where(r => client.RowHashes.GetValueOrDefault(t.Name)?.GetValueOrDefault(r.Key) != SyncTable.Hash(r.Value))
                .ToDictionary(r => r.Key, r => r.Value));

            var (result, timestamp, serverChanges) = await _remote.SynchronizeAsync(scopeName, parameters, client.ServerTimestamp, changes);
            var hashes = new Dictionary<string, Dictionary<string, string>>();
            foreach (var table in tables)
            {
                if (serverChanges.TryGetValue(table.Name, out var rows)) await LocalOrchestrator.ApplyAsync(table, rows);
                hashes[table.Name] = (await LocalOrchestrator.ReadTableAsync(table.Name, parameters))!.Rows.ToDictionary(r => r.Key, r => SyncTable.Hash(r.Value));
            }
            await LocalOrchestrator.StampAsync(scopeName, parameters, timestamp, hashes);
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

        /// <summary>
        /// Sends the client's changes since the server timestamp of its last sync; answers the server's
        /// changes since then (by table, then key) and the server's timestamp now.
        /// </summary>
        internal async Task<(SyncResult, long, Dictionary<string, Dictionary<string, JObject>>)> SynchronizeAsync(string scopeName, SyncParameters? parameters,
            long serverTimestamp, Dictionary<string, Dictionary<string, JObject>> changes)
        {
            var body = JsonConvert.SerializeObject(new { parameters = parameters ?? new SyncParameters(), timestamp = serverTimestamp, changes });
            using var response = await HttpClient.PostAsync(Url(scopeName), new StringContent(body, Encoding.UTF8, "application/json"));
            var text = await response.Content.ReadAsStringAsync();
            if (response.StatusCode == HttpStatusCode.Gone) throw new OutOfDateException(text);
            response.EnsureSuccessStatusCode();
            var answer = JsonConvert.DeserializeAnonymousType(text, new { changesDownloaded = 0, changesUploaded = 0, timestamp = 0L, changes = new Dictionary<string, Dictionary<string, JObject>>() },
                new JsonSerializerSettings { DateParseHandling = DateParseHandling.None })!;
            return (new SyncResult { TotalChangesDownloadedFromServer = answer.changesDownloaded, TotalChangesUploadedToServer = answer.changesUploaded }, answer.timestamp, answer.changes);
        }
    }
}
