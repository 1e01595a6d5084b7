/*
 * Runs one synchronisation pass for the console host and reports the outcome as a bool instead of
 * throwing. RunSyncAsync first checks the flag combination, then resolves the sync options and
 * both service addresses. It then initialises the document management interface and loads the
 * XVELVELORGlobal_Sichten rows that take part. After that it runs, in this order, an optional DB
 * update, an optional Abgleich and an optional WebSync, each through its own service object built
 * from the same settings and row list. Validation failures and a failed DB update end the pass
 * early, while the three WebSync calls all run even after one of them fails.
 */
using AbgleichVelvelor.Data.ModelDMS;
using AbgleichVelvelor.Data.ModelVelvelor;
using AbgleichVelvelor.Data;
using AbgleichVelvelor.WebSyncClient;
using AbgleichVelvelor.WebSyncClient.Logic;
using Calvario.Configuration;
using Dokumentenmanagement.API;
using Microsoft.Extensions.Configuration;
using Microsoft.EntityFrameworkCore;
using AbgleichVelvelor.Lib;
using AbgleichVelvelor.Shared;
using Calvario.Configuration.Contract;
using Dotmim.Sync;
using XVELVELORGlobal_Sichten = AbgleichVelvelor.Data.ModelVelvelor.XVELVELORGlobal_Sichten;

namespace AbgleichVelvelor.Console.Logic;

internal class SyncHelper
{
    private readonly ILogger _logger;
    private readonly IConfigurationRoot _config;
    private readonly CmdLineArgs _settings;
    /// <summary>
    /// _pasGlobalSettings only supplies fallback service addresses here; _velvelorGlobalSettings is
    /// handed to the local data service used by WebSync.
    /// </summary>
    private readonly UserDbSettings _pasGlobalSettings;
    private readonly UserDbSettings _velvelorGlobalSettings;

    public SyncHelper(ILogger logger, IConfigurationRoot config, CmdLineArgs settings, UserDbSettings pasGlobalSettings, UserDbSettings velvelorGlobalSettings)
    {
        _logger = logger;
        _config = config;
        _settings = settings;
        _pasGlobalSettings = pasGlobalSettings;
        _velvelorGlobalSettings = velvelorGlobalSettings;
    }

    /// <summary>
    /// Returns false on an invalid flag combination, a failed DMS initialisation, no matching view
    /// rows, a failed step or any exception; the catch turns exceptions into false, so callers only
    /// ever see the bool.
    /// </summary>
    public async Task<bool> RunSyncAsync()
    {
        var success = true;
        try
        {
            // Abgleich and WebSync exclude each other; the DB update may be combined with either
            // one.
            if (_settings.PerformAbgleich && _settings.PerformWebSync)
            {
                _logger.Log("Abgleich und WebSync können nicht gleichzeitig ausgeführt werden.", Severity.Critical);
                success = false;
                return success;
            }

            // SyncOptions laden
            var syncOptions = _config.GetSection("ClientSyncOptions").Get<SyncOptions>() ?? new SyncOptions();
            // Only the exact name "scope_info" is replaced by "_scope_info"; any other configured
            // name, and the default of a fresh SyncOptions, is kept as it is.
            if (syncOptions.ScopeInfoTableName == "scope_info")
            {
                syncOptions.ScopeInfoTableName = "_scope_info";
            }

            // Host-Adressen
            var codexDatenWebServiceBaseUrl = _config["ExternalServices:BauAppServices:BaseUrl"] ?? "";
            // The address comes from the configuration key, else from the PAS global setting
            // DatenWebServiceBaseUrl, else from a built-in default, so it is never empty after
            // this block.
            if (string.IsNullOrEmpty(codexDatenWebServiceBaseUrl))
            {
                _pasGlobalSettings.TryReadSetting<string>("DatenWebServiceBaseUrl", ref codexDatenWebServiceBaseUrl);
                if (string.IsNullOrEmpty(codexDatenWebServiceBaseUrl))
                {
                    codexDatenWebServiceBaseUrl = "https://dataservice.example:2257/";
                }
            }

            var webSyncServerBaseUrl = _config["ExternalServices:WebSyncServer:BaseUrl"] ?? "";
            // Same three-step fallback as above, using the PAS global setting
            // SyncWebServiceBaseUrl.
            if (string.IsNullOrEmpty(webSyncServerBaseUrl))
            {
                _pasGlobalSettings.TryReadSetting<string>("SyncWebServiceBaseUrl", ref webSyncServerBaseUrl);
                if (string.IsNullOrEmpty(webSyncServerBaseUrl))
                {
                    webSyncServerBaseUrl = "https://syncservice.example:2257/api/sync/";
                }
            }

            // DokuMan
            IDokumentenmanagement dokuMan = DokumentenmanagementFactory.Create();
            // The "Abgleich-Benutzerkonto" fallback applies only to this Init call; the
            // AbgleichService instances below receive _settings.KennungServices unchanged.
            var kennungServices = string.IsNullOrEmpty(_settings.KennungServices) ? "Abgleich-Benutzerkonto" : _settings.KennungServices;
            dokuMan.Init(_settings.SqlServer, _settings.SqlUser, _settings.SqlPassword, kennungServices, 0, "AbgleichVelvelor");
            // Init reports failure through LastError rather than by throwing, so any non-empty
            // LastError ends the pass.
            if (!string.IsNullOrEmpty(dokuMan.LastError))
            {
                _logger.Log("Die Schnittstelle zu WinArchivDMS konnte nicht initialisiert werden.\n\n" + dokuMan.LastError, Severity.Critical);
                success = false;
                return success;
            }

            // Cloud-Datenbanken
            VelvelorDbSettings velvelorDbSettings = new(_settings.SqlServer, _settings.SqlUser, _settings.SqlPassword);
            List<XVELVELORGlobal_Sichten> velvelorGlobalSichten;
            using (var velvelorDb = new DBContextVelvelor(velvelorDbSettings.ConnectionStringVelvelorGlobal))
            {
                // With exactly one row, that row is used whatever its AbgleichCloud flag; with
                // zero or several rows only rows flagged AbgleichCloud are kept.
                if (velvelorDb.XVELVELORGlobal_Sichtens.Count() == 1)
                {
                    velvelorGlobalSichten = velvelorDb.XVELVELORGlobal_Sichtens.ToList();
                }
                else
                {
                    velvelorGlobalSichten = velvelorDb.XVELVELORGlobal_Sichtens.Where(x => x.AbgleichCloud == true).ToList();
                }
            }

            // Firmen prüfen
            if (velvelorGlobalSichten.Count == 0)
            {
                _logger.Log("Es wurden keine Firmen zum Abgleichen mit der EvdaVel festgelegt.", Severity.Critical);
                success = false;
                return success;
            }

            // FirmenNr 0 skips this check; any other number must match the FirmenNr of one of the
            // selected rows.
            if (_settings.FirmenNr != 0 && !velvelorGlobalSichten.Any(x => x.FirmenNr == _settings.FirmenNr))
            {
                _logger.Log($"Firma {_settings.FirmenNr} wurde nicht zum Abgleichen mit der EvdaVel festgelegt.", Severity.Critical);
                success = false;
                return success;
            }

            // DB-Update
            var dbUpdateResult = false;
            // The DB update runs with performAbgleich false and finishes before either later step
            // begins.
            if (_settings.PerformDbUpdate)
            {
                var abgleichService = new AbgleichService(_logger, dokuMan, _settings.KundenNummer, velvelorDbSettings, _settings.DokuPath, _settings.KennungServices, _settings.PasswordServices, codexDatenWebServiceBaseUrl, velvelorGlobalSichten);
                dbUpdateResult = await abgleichService.PerformAbgleichAsync(_settings.FirmenNr, performDbUpdate: _settings.PerformDbUpdate, performAbgleich: false);
                if (!dbUpdateResult)
                {
                    success = false;
                }

                // With neither Abgleich nor WebSync requested, the DB update result alone decides
                // the return value.
                if (!_settings.PerformAbgleich && !_settings.PerformWebSync)
                {
                    _logger.Log("Option 'Nur DB-Updates durchführen' eingestellt -> Es wird kein Abgleich ausgeführt.", Severity.Info);
                    success = dbUpdateResult;
                    return success;
                }

                // A failed DB update stops here, so the requested Abgleich or WebSync does not
                // run.
                if (!dbUpdateResult)
                {
                    _logger.Log("Auf Grund eines Fehlers beim DB-Update wird kein Abgleich ausgeführt.", Severity.Warn);
                    success = false;
                    return success;
                }
            }

            // Normaler Abgleich
            if (_settings.PerformAbgleich)
            {
                // A second AbgleichService runs only the Abgleich part, with performDbUpdate
                // false, so a combined request does not repeat the DB update.
                var abgleichService = new AbgleichService(_logger, dokuMan, _settings.KundenNummer, velvelorDbSettings, _settings.DokuPath, _settings.KennungServices, _settings.PasswordServices, codexDatenWebServiceBaseUrl, velvelorGlobalSichten);
                var syncSuccess = await abgleichService.PerformAbgleichAsync(_settings.FirmenNr, performDbUpdate: false, performAbgleich: _settings.PerformAbgleich);
                if (!syncSuccess) success = false;
            }

            // WebSync
            if (_settings.PerformWebSync)
            {
                if (!string.IsNullOrEmpty(webSyncServerBaseUrl))
                {
                    // One LocalDataServiceVelvelor instance is shared by the scope parameter
                    // factory and the client service.
                    var velvelorLocalDataService = new LocalDataServiceVelvelor(velvelorDbSettings, _velvelorGlobalSettings);

                    var velvelorScopeParametersFactory = new ScopeParametersFactoryVelvelor(velvelorLocalDataService);

                    var webSyncClientService = new WebSyncClientService(
                        logger: _logger,
                        clientType: "Velvelor",
                        kundenNummer: _settings.KundenNummer,
                        velvelorDbSettings: velvelorDbSettings,
                        baseUrlWebSyncServer: webSyncServerBaseUrl,
                        clientSyncOptions: syncOptions,
                        sichten: velvelorGlobalSichten,
                        localDataService: velvelorLocalDataService,
                        scopeParamsFactory: velvelorScopeParametersFactory,
                        clientChangeTracking: _settings.ClientChangeTracking,
                        updateUntrackedRows: _settings.UpdateUntrackedRows
                    );

                    // Velvelor-Daten synchronisieren
                    var syncSuccess = await webSyncClientService.SynchronizeVelvelorGlobalAsync();
                    if (!syncSuccess)
                    {
                        success = false;
                    }

                    // Runs even after the global sync failed, with the FirmenNr from the options
                    // passed through unchanged, 0 included.
                    syncSuccess = await webSyncClientService.SynchronizeVelvelorFirmaAsync(_settings.FirmenNr);
                    if (!syncSuccess)
                    {
                        success = false;
                    }

                    // DMS synchronisieren
                    syncSuccess = await webSyncClientService.SynchronizeDmsAsync();
                    // The download buffer is read only after a successful DMS sync; a failed DMS
                    // sync skips the import.
                    if (!syncSuccess)
                    {
                        success = false;
                    }
                    else
                    {
                        _logger.Log("Reading document download buffer.", Severity.Info);
                        ImportDokumentDownloadBuffer(dokuMan, velvelorDbSettings.ConnectionStringDms);
                    }
                }
                else
                {
                    _logger.Log("Es wird kein WebSync ausgeführt. Grund: WebSync-Server-Adresse nicht eingerichtet", Severity.Warn);
                }
            }
        }
        catch (Exception ex)
        {
            // Any exception from the steps above lands here, is logged with the fixed message and
            // turns the result into false.
            _logger.Log(ex, "Es ist ein unerwarteter Fehler aufgetreten");
            success = false;
        }
        return success;
    }

    /// <summary>
    /// Fetches each document whose GUID is listed in the DMS download buffer table through the DMS
    /// interface. After each call LastError is read, and a non-empty error is logged at Info level.
    /// The loop then continues, so one failing document does not stop the others.
    /// </summary>
    private void ImportDokumentDownloadBuffer(IDokumentenmanagement dokuMan, string connectionStringDms)
    {
        using (DBContextDMS dmsDb = new DBContextDMS(connectionStringDms))
        {
            // ToList finishes the query and the GUID list is loaded before the first document call
            // runs.
            var downloadBufferItems = dmsDb.DokumentDownloadBuffers.Select(x => x.DokumentGUID).ToList();
            foreach (var dokumentGuid in downloadBufferItems)
            {
                dokuMan.GetDokumentDatei(dokumentGuid);
                var error = dokuMan.LastError;
                if (!string.IsNullOrEmpty(error))
                {
                    _logger.Log(error, Severity.Info);
                }
            }
        }
    }
}
