/*
 * Synchronizes the customer's global Velvelor database, the company databases and the
 * document-management database with a web sync server, using Dotmim.Sync. Each public method
 * builds the server database name from the customer number and takes its scopes from the factory.
 * It then runs SynchronizeAsync, and it turns any exception into a log entry and a false result.
 * SynchronizeAsync follows a fixed order: it checks the setup version, provisions new scopes,
 * syncs each scope, repairs out-of-date scopes, and finally triggers UpdateUntrackedRowsAsync for
 * scopes marked in ILocalDataService. Those markers are keyed by the client database name and
 * persist between runs.
 */
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Shared;
using AbgleichVelvelor.WebSyncClient.Logic;
using Dotmim.Sync;
using Dotmim.Sync.Enumerations;
using SyncType = Dotmim.Sync.Enumerations.SyncType;
using Dotmim.Sync.SqlServer;
using Dotmim.Sync.Web.Client;
using AbgleichVelvelor.WebSyncClient.Exceptions;

namespace AbgleichVelvelor.WebSyncClient
{
    public class WebSyncClientService
    {
        #region Fields

        readonly AbgleichVelvelor.Shared.ILogger _logger;
        readonly string _clientType;
        readonly string _kundenNummer;
        readonly VelvelorDbSettings _velvelorDbSettings;
        readonly string _baseUrlWebSyncServer;
        readonly SyncOptions _clientSyncOptions;
        readonly List<Data.ModelVelvelor.XVELVELORGlobal_Sichten> _sichten;
        readonly ILocalDataService _localDataService;
        readonly IScopeParametersFactory _scopeParamsFactory;
        readonly bool _clientChangeTracking;
        readonly bool _updateUntrackedRows;

        #endregion

        #region Ctor

        public WebSyncClientService(
            AbgleichVelvelor.Shared.ILogger logger,
            string clientType,
            string kundenNummer,
            VelvelorDbSettings velvelorDbSettings,
            string baseUrlWebSyncServer,
            SyncOptions clientSyncOptions,
            List<Data.ModelVelvelor.XVELVELORGlobal_Sichten> sichten,
            ILocalDataService localDataService,
            IScopeParametersFactory scopeParamsFactory,
            bool clientChangeTracking, bool updateUntrackedRows)
        {
            _logger = logger;
            _clientType = clientType;
            _kundenNummer = kundenNummer;
            _velvelorDbSettings = velvelorDbSettings;
            _baseUrlWebSyncServer = baseUrlWebSyncServer;
            _clientSyncOptions = clientSyncOptions;
            _sichten = sichten;
            _localDataService = localDataService;
            _scopeParamsFactory = scopeParamsFactory;
            _clientChangeTracking = clientChangeTracking;
            _updateUntrackedRows = updateUntrackedRows;
        }

        #endregion

        #region Sync

        public async Task<bool> SynchronizeVelvelorGlobalAsync()
        {
            // For customer "K1" this is "K1.Velvelor". SynchronizeAsync strips everything up to
            // the first dot, so the client-side name becomes "Velvelor".
            var serverDbName = $"{_kundenNummer}.Velvelor";
            try
            {
                var scopeParams = _scopeParamsFactory.CreateVelvelorGlobalScopeParams();
                await SynchronizeAsync(serverDbName, _velvelorDbSettings.ConnectionStringVelvelorGlobal, scopeParams);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, $"Beim Synchronisieren der Datenbank {serverDbName} ist ein unerwarteter Fehler aufgetreten");
                return false;
            }
        }

        public async Task<bool> SynchronizeVelvelorFirmaAsync(int firmenNrFilter)
        {
            // A filter of 0 means all companies from _sichten that have a number. Duplicate
            // numbers in _sichten are not removed.
            var firmenNrList = firmenNrFilter != 0 ? new List<int> { firmenNrFilter } :
                _sichten.Where(x => x.FirmenNr.HasValue).Select(x => x.FirmenNr!.Value).ToList();
            bool result = true;
            foreach (var firmenNr in firmenNrList)
            {
                var hr = await SynchronizeVelvelorFirmaInternAsync(firmenNr);
                // A failing company does not stop the others. The result is true only if every
                // company succeeded, and it is true for an empty list.
                result &= hr;
            }
            return result;
        }

        async Task<bool> SynchronizeVelvelorFirmaInternAsync(int firmenNr)
        {
            // The company number is padded to three digits, so company 7 gives
            // "<Kundennummer>.Velvelor007".
            var serverDbName = $"{_kundenNummer}.Velvelor{firmenNr:000}";
            try
            {
                var scopeParams = _scopeParamsFactory.CreateVelvelorFirmaScopeParams(firmenNr);
                await SynchronizeAsync(serverDbName, _velvelorDbSettings.ConnectionStringVelvelorFirma(firmenNr), scopeParams);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, $"Beim Synchronisieren der Datenbank {serverDbName} ist ein unerwarteter Fehler aufgetreten");
                return false;
            }
        }

        public async Task<bool> SynchronizeDmsAsync()
        {
            var serverDbName = $"{_kundenNummer}.Dokumentenmanagement";
            try
            {
                var scopeParams = _scopeParamsFactory.CreateDmsScopeParams();
                await SynchronizeAsync(serverDbName, _velvelorDbSettings.ConnectionStringDms, scopeParams);
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, $"Beim Synchronisieren der Datenbank {serverDbName} ist ein unerwarteter Fehler aufgetreten");
                return false;
            }
        }

        /// <summary>
        /// Throws on a newer client setup, on errors other than OutOfDateException during sync, and
        /// on failures in the repair or marker steps. The public callers catch these. Migration
        /// errors are logged inside MigrateClientAsync and do not stop the sync.
        /// </summary>
        private async Task SynchronizeAsync(string serverDbName, string clientConnectionString, List<ScopeParameters> scopeParams)
        {
            // Log
            _logger.Log($"\nWebSync: Datenbank {serverDbName}:", Severity.Fine);

            // Extract clientDbName from serverDbName
            var clientDbName = !string.IsNullOrEmpty(serverDbName) && serverDbName.Contains('.') ? serverDbName.Substring(serverDbName.IndexOf('.') + 1) : serverDbName;


            // Server Orchestrator
            var serverOrchestrator = new WebRemoteOrchestrator(_baseUrlWebSyncServer, null, null, null, 4, serverDbName);
            // Raises the timeout above the HttpClient default of 100 seconds, so long sync
            // requests are not cut off.
            serverOrchestrator.HttpClient.Timeout = TimeSpan.FromMinutes(20);


            // Client Provider
            var clientProvider = _clientChangeTracking ? new SqlSyncChangeTrackingProvider(clientConnectionString) : new SqlSyncProvider(clientConnectionString);


            // Setup
            var agent = new SyncAgent(clientProvider, serverOrchestrator, _clientSyncOptions);


            // Versionsabgleich
            var prevScopeInfos = await agent.LocalOrchestrator.GetAllScopeInfosAsync();
            // Runs before migration, so a client database already set up by a newer build is left
            // unchanged.
            ThrowIfNewerSetupVersionDetected(prevScopeInfos);


            // Migration
            var newScopeNames = await MigrateClientAsync(serverDbName, agent.LocalOrchestrator, serverOrchestrator, scopeParams);


            // UpdateUntrackedRows vormerken, wenn erstmalig ein neues Setup erkannt wurde
            if (_updateUntrackedRows)
            {
                foreach (var scopeName in newScopeNames)
                {
                    // For server "K1.Velvelor007" the marker is stored under "Velvelor007". The
                    // marker is only acted on after the sync loop below.
                    _localDataService.InsertUpdateUntrackedRows(clientDbName, scopeName.ToString());
                }
            }


            // Progress
            var progress = new SynchronousProgress<ProgressArgs>(args => _logger.Log($"{args.ProgressPercentage:p}:\t{args.Message}", Severity.Fine)); ;


            // OutOfDate
            var outOfDateErrors = new List<(string scopeName, string error)>();


            // Sync all Scopes
            SyncResult syncResult;
            foreach (var scopeParam in scopeParams)
            {
                var scopeName = scopeParam.ScopeName.ToString();

                // A scope is skipped here only when scopeParams lists the same scope name more
                // than once, for example with different parameters, and an earlier entry already
                // failed as out of date.
                if (outOfDateErrors.Any(e => e.scopeName == scopeName)) continue;

                // Only OutOfDateException is collected. Any other exception ends the loop and
                // leaves the remaining scopes unsynced in this run.
                try
                {
                    syncResult = await agent.SynchronizeAsync(scopeParam.ScopeName.ToString(), SyncType.Normal, scopeParam.Parameters, progress);
                    _logger.Log(syncResult.ToString(), Severity.Fine);
                }
                catch (OutOfDateException ex)
                {
                    outOfDateErrors.Add((scopeName, $"Client database: {clientDbName}, Scope name: {scopeName}, Error: {ex.Message}"));
                }
            }

            // OutOfDate: Löse den OutOfDate-Wert indem ein oder mehrere Einträge aus _client gelöscht werden, danach wird beim Synchronisieren das Setup wieder aufgerufen
            if (outOfDateErrors.Count > 0)
            {
                foreach (var outOfDateError in outOfDateErrors)
                {
                    _logger.Log(outOfDateError.error, Severity.Error);

                    _logger.Log($"Lösung: Zu Scope {outOfDateError.scopeName} werden nun Einträge aus den Tabellen {_clientSyncOptions.ScopeInfoTableName} und {_clientSyncOptions.ScopeInfoTableName}_client gelöscht.\n" +
                        $"Beim nächsten Sync werden die gelöschten Einträge wieder neu angelegt und UpdateUntrackedRows() aufgerufen.", Severity.Fine);
                    var scopeInfo = await agent.LocalOrchestrator.GetScopeInfoAsync(outOfDateError.scopeName);

                    // Removes both the local scope info and its _client row, so the next sync
                    // provisions the scope again. The marker set below is inserted even when
                    // _updateUntrackedRows is off, but it is only acted on when that flag is on.
                    await agent.LocalOrchestrator.DeleteScopeInfoAsync(scopeInfo);

                    _localDataService.DeleteLocalScopeInfoClient(clientDbName, _clientSyncOptions.ScopeInfoTableName, outOfDateError.scopeName);
                    _localDataService.InsertUpdateUntrackedRows(clientDbName, outOfDateError.scopeName);
                }
            }


            // Mark untracked rows for update on next sync
            if (_updateUntrackedRows)
            {
                var uniqueScopeNames = scopeParams.Select(x => x.ScopeName.ToString()).Distinct().ToList();
                foreach (var scopeName in uniqueScopeNames)
                {
                    // Scopes that were out of date in this run are skipped, so their marker waits
                    // for the next run. The marker is cleared only after UpdateUntrackedRowsAsync
                    // returns, so a failure keeps it for a retry.
                    if (!outOfDateErrors.Any(e => e.scopeName == scopeName) && _localDataService.GetUpdateUntrackedRows(clientDbName, scopeName))
                    {
                        // Log
                        _logger.Log($"Client database: {clientDbName}, Scope name: {scopeName}, UpdateUntrackedRows: Untracked rows will be updated on next sync.", Severity.Fine);


                        // Update untracked rows on next sync
                        await agent.LocalOrchestrator.UpdateUntrackedRowsAsync(scopeName);


                        // Reset
                        _localDataService.DeleteUpdateUntrackedRows(clientDbName, scopeName);
                    }
                }
            }
        }

        #endregion

        #region private methods of sync

        /// <summary>
        /// Considers only provisioned scope infos, those with a schema, whose parsed client type
        /// matches this client, and takes their highest setup version; it is -1 when there are
        /// none. Example: the client has 5 and this build offers 4, so it throws; 4 against 4
        /// passes. Any client type other than "Apps" is compared with the Velvelor version.
        /// </summary>
        void ThrowIfNewerSetupVersionDetected(List<ScopeInfo> prevScopeInfos)
        {
            var prevClientSetupVersion = prevScopeInfos.Where(x => x.Schema != null).Select(x => ScopeName.FromString(x.Name)).Where(x => x.ClientType == _clientType).Select(x => x.SetupVersion).Distinct().ToList().DefaultIfEmpty(-1).Max();
            var nextClientSetupVersion = _clientType == "Apps"
                ? SetupVersion.Apps.Invoke()
                : SetupVersion.Velvelor.Invoke();

            if (nextClientSetupVersion < prevClientSetupVersion)
            {
                throw new SetupVersionMismatchException(nextClientSetupVersion, prevClientSetupVersion);
            }
        }

        /// <summary>
        /// Provisions each distinct requested scope that has no local schema yet, using the schema
        /// fetched from the server, and returns the names that were provisioned. Any exception is
        /// logged and swallowed, so the names provisioned before the failure are still returned and
        /// the sync goes on.
        /// </summary>
        async Task<List<ScopeName>> MigrateClientAsync(string serverDbName, LocalOrchestrator localOrc, WebRemoteOrchestrator remoteOrc, List<ScopeParameters> scopeParams)
        {
            List<ScopeName> newScopeNames = new List<ScopeName>();

            try
            {
                var scopeNames = scopeParams.Select(x => x.ScopeName).Distinct().ToList();
                var prevScopeInfos = await localOrc.GetAllScopeInfosAsync();
                var prevScopeInfoClients = await localOrc.GetAllScopeInfoClientsAsync();
                var prevScopeNames = prevScopeInfos.Where(x => x.Schema != null).Select(x => ScopeName.FromString(x.Name)).ToList();
                var prevScopeParams = prevScopeInfoClients.Select(x => new ScopeParameters(ScopeName.FromString(x.Name), x.Parameters)).ToList();

                foreach (var scopeName in scopeNames)
                {
                    if ((await localOrc.GetScopeInfoAsync(scopeName.ToString())).Schema == null)
                    {
                        var newScopeName = scopeName;
                        var newScopeInfo = await remoteOrc.GetScopeInfoAsync(newScopeName.ToString());
                        // Caught by the catch below, which also skips the remaining scopes in the
                        // list.
                        if (newScopeInfo.Schema == null) throw new Exception($"Der Scope {newScopeName} wurde auf dem Webserver nicht vorgefunden");

                        // Add (individually!)
                        var provision = SyncProvision.StoredProcedures | SyncProvision.ScopeInfo | SyncProvision.ScopeInfoClient;
                        // Tracking tables and triggers are provisioned only when the client does
                        // not use SQL Server change tracking.
                        if (!_clientChangeTracking) provision |= SyncProvision.TrackingTable | SyncProvision.Triggers;
                        await localOrc.ProvisionAsync(newScopeInfo, provision, true);
                        newScopeNames.Add(newScopeName);

                        // Deprovision (individually!) since there can only be one version per scope
                        var lastSetupVersion = prevScopeNames.Where(x => x.ClientType == newScopeName.ClientType && x.SubScopeName == newScopeName.SubScopeName).Select(x => x.SetupVersion).ToList().DefaultIfEmpty(-1).Max();
                        // Only the highest earlier version of the same client type and sub-scope
                        // counts. Example: earlier versions 3 and 4 with a new 5 deprovision
                        // version 4. With no earlier version (-1), or with a new version that is
                        // not higher, nothing is deprovisioned.
                        if (lastSetupVersion >= 0 && newScopeName.SetupVersion > lastSetupVersion)
                        {
                            var lastScopeName = new ScopeName(newScopeName.ClientType, lastSetupVersion, newScopeName.SubScopeName);
                            // Only the stored procedures of the old version are removed. Its other
                            // provisioned objects are not touched here.
                            await localOrc.DeprovisionAsync(lastScopeName.ToString(), SyncProvision.StoredProcedures);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Log(ex, $"Beim Migrieren des Client-Setups der Datenbank {serverDbName} ist ein unerwarteter Fehler aufgetreten");
            }

            return newScopeNames;
        }

        #endregion
    }
}
