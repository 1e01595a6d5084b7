/*
 * Contract for local database operations keyed by database name and scope name: reading, inserting
 * and deleting the update-untracked-rows state, and deleting a client's scope info entry from a
 * named table.
 */
using AbgleichVelvelor.Shared;
using Dotmim.Sync;
using Dotmim.Sync.SqlServer;
using Microsoft.Data.SqlClient;
using System.Data.Common;
using Calvario.Configuration.Contract;
using AbgleichVelvelor.Data;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    public interface ILocalDataService
    {
        void DeleteUpdateUntrackedRows(string dbName, string scopeName);

        bool GetUpdateUntrackedRows(string dbName, string scopeName);

        void InsertUpdateUntrackedRows(string dbName, string scopeName);

        void DeleteLocalScopeInfoClient(string dbName, string scopeInfoTableName, string scopeName);
    }
}
