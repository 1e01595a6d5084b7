/*
 * Imports the mail of monitored projects into the DMS. For each project it resolves the project's
 * address key and the company's per-user monitoring flag, then passes both to the mail importer.
 * SyncAllOLUeberwachungsOrdner gets the monitored projects from the database service and calls
 * StartOLFolderSync for each one in turn. It collects failures instead of stopping at the first
 * one.
 */
using WinMailPro.Contracts.Services;
using Calvario.Configuration;
using Calvario.Configuration.Contract;
using Calvario.WinMail;
using Calvario.WinMail.Contract;

namespace WinMailPro.Service;


public class DMSSyncService : IDMSSyncService
{
    private readonly IDBService _iDBService;
    private readonly IKonfigService _konfigService;
    private readonly IMailImporter _mailImporter;

    public DMSSyncService(
        IDBService dBService,
        IKonfigService konfigService,
        IMailImporter mailImporter
    )
    {
        _iDBService = dBService;
        _konfigService = konfigService;
        _mailImporter = mailImporter;
    }


    /// <summary>
    /// Returns null on success, otherwise an exception saying why this project's import did not run
    /// or failed. An empty address key, which GetAdresseKey returns when no project row matched, is
    /// not treated as an error and goes on to the importer.
    /// </summary>
    public async Task<Exception?> StartOLFolderSync(int firmenNummer, string prjNr)
    {
        string? adresseKey = await _iDBService.GetAdresseKey(firmenNummer, prjNr);
        if (adresseKey is null)
        {
            return new Exception($"{nameof(adresseKey)} not found for company number {firmenNummer.ToString()} and project number {prjNr}");
        }

        (var config, var exception) = _konfigService.MandantenKonfigFactory(firmenNummer);
        if (exception is not null)
            return exception;
        (bool mailÜberwachungBenutzerSpez, exception) = config!.MailÜberwachungBenutzerSpez();
        if (exception is not null)
            return new Exception($"No valid mailÜberwachungBenutzerspezifisch seeting found for company number {firmenNummer} and project number {prjNr}. Mail will not be imported to DMS.");

        try
        {
            // The importer gets the P-prefixed project number, matching the settings keys, while
            // the address lookup above used the bare number.
            var mailImporterResult = await _mailImporter.StartAsync(firmenNummer, adresseKey, "P" + prjNr, mailÜberwachungBenutzerSpez);
            if (mailImporterResult.ErrorCode != 0)
            {
                return new Exception(mailImporterResult.Message + " | " + mailImporterResult.Details);
            }
            return null;

        }
        catch (Exception ex)
        {
            return ex;
        }
    }


    /// <summary>
    /// An error while listing projects gives a one-element list. Otherwise each project is synced
    /// one after another and every failure is collected, so an empty list means every listed
    /// project synced.
    /// </summary>
    public async Task<List<Exception>> SyncAllOLUeberwachungsOrdner()
    {
        (Dictionary<int, List<string>>? allMonitoredOLFolderIdsWithFirmenNr, Exception? e) = await _iDBService.GetAllMonitoredPrjWithFirmenNr();
        if (e is not null)
            return [e];
        var exceptions = new List<Exception>();

        foreach (var firmNr in allMonitoredOLFolderIdsWithFirmenNr!.Keys)
        {
            foreach (var prNr in allMonitoredOLFolderIdsWithFirmenNr[firmNr])
            {
                e = await StartOLFolderSync(firmNr, prNr);
                if (e is not null)
                {
                    exceptions.Add(e);
                    continue;
                }
            }
        }
        return exceptions;
    }
}
