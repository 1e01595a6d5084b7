/*
 * Mirrors the project sync for repair records from the tenant database. AbgleichenVonVelvelor
 * filters on RepBDatum being null or newer than lastUpdate, converts each row and posts the rows
 * in batches of ChunkSize, stopping at the first batch the service rejects. LoescheVonVelvelor
 * sends every local RepNr in one request, which its log text calls deleting repairs on the data
 * server. Every call creates and disposes its own context. Errors are logged and surface only as a
 * false return value.
 */
using AbgleichVelvelor.Lib.Utils;
using AbgleichVelvelor.Shared;

using Microsoft.EntityFrameworkCore;

using System.Linq;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Reparaturen
    {
        /// <summary>
        /// Batch size limit. For example, 101 rows produce one post of 100 and one of 1.
        /// </summary>
        private const int ChunkSize = 100;

        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionString;

        public Reparaturen(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// progress defaults to null, so callers without a progress view can leave it out. The
        /// result is true for an empty selection or when all batches succeed.
        /// </summary>
        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate, DateTime curUpdate, int firmenNr, ProgressViewModel? progress = null)
        {
            try
            {
                using(var context = new Data.ModelVelvelorMandant.DBContextVelvelorMandant(_connectionString))
                {
                    // ToList loads every matching row before any request is made, so the whole
                    // selection is held in memory.
                    var lokale = (from c in context.Repara_Vormaskes
                                 where c.RepBDatum == null || c.RepBDatum > lastUpdate select c).ToList();
                    if (lokale.Count() == 0)
                        return true;

                    // Progress is set only when there is work to do. An empty selection returns
                    // earlier and leaves the progress view untouched.
                    if (progress != null)
                    {
                        progress.StepsCount = lokale.Count;
                        progress.CurrentStep = 0;
                    }

                    int chunkStart = 0;
                    while (chunkStart < lokale.Count())
                    {
                        // chunkSize is never zero inside the loop, because the loop condition
                        // guarantees at least one remaining row.
                        int chunkSize = Math.Min(ChunkSize, lokale.Count() - chunkStart);
                        var localesChunk = lokale.GetRange(chunkStart, chunkSize);

                        var dtosChunk = new List<Repara_Vormaske>();
                        localesChunk.ForEach(c => dtosChunk.Add(Utils.Copy.Convert<Data.ModelVelvelorMandant.Repara_Vormaske, Repara_Vormaske>(c)));

                        // A null result is treated the same as an unsuccessful one, and both end
                        // the loop with false.
                        var result = await _swaggerClient.PostReparaturenV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", firmenNr, dtosChunk);
                        if (result == null || !result.Success)
                        {
                            _logger.Log("Fehler beim Abgleichen der Reparaturen von Velvelor\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                            return false;
                        }

                        // Advancing by the actual batch size makes CurrentStep equal StepsCount
                        // after the final batch.
                        chunkStart += chunkSize;
                        if (progress != null)
                            progress.CurrentStep = chunkStart;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Reparaturen von Velvelor");
                return false;
            }
        }

        public async Task<bool> LoescheVonVelvelor(string kundeNr, string kennungServices, string passwordServices, int firmenNr)
        {
            try
            {
                PostResult? result;
                using(var context = new Data.ModelVelvelorMandant.DBContextVelvelorMandant(_connectionString))
                {
                    // Selects only the repair numbers, in one list, without the date filter.
                    var aktuelleIDs = (from c in context.Repara_Vormaskes
                                       select c.RepNr).ToList();

                    result = await _swaggerClient.PostAktuelleReparaturenV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", firmenNr, aktuelleIDs);
                    if (result != null && result.Success)
                        return true;
                }
                // The message comes from the service when one is returned, and from a fixed
                // fallback text when the call produced nothing.
                _logger.Log("Fehler beim Löschen der Reparaturen auf dem Datenserver\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Reparaturen auf dem Datenserver");
                return false;
            }
        }

    }
}
