/*
 * Pushes project rows from the tenant database to the web service. AbgleichenVonVelvelor selects
 * the rows whose PrjBDatum is null or later than lastUpdate, converts them to service DTOs with
 * Utils.Copy.Convert and posts them in batches of ChunkSize. LoescheVonVelvelor posts every local
 * PrjNr in a single call, and its error text ties that call to deleting projects on the data
 * server. Each method opens its own database context from the stored connection string, so they
 * share only the injected client and logger. Both report failure by logging and returning false
 * rather than throwing.
 */
using AbgleichVelvelor.Lib.Utils;

using AbgleichVelvelor.Shared;

using Microsoft.EntityFrameworkCore;

using System.Linq;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Projekte
    {
        /// <summary>
        /// Upper bound of records per POST. With 250 changed rows the loop sends batches of 100,
        /// 100 and 50.
        /// </summary>
        private const int ChunkSize = 100;

        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionString;

        public Projekte(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// Returns true when nothing has changed or every batch is accepted. Returns false on the
        /// first rejected batch or on any exception. Batches posted before a failure are not rolled
        /// back. progress may be null.
        /// </summary>
        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate, DateTime curUpdate, int firmenNr, ProgressViewModel progress)
        {
            try
            {
                using(var context = new Data.ModelVelvelorMandant.DBContextVelvelorMandant(_connectionString))
                {
                    // Rows without a PrjBDatum match on every run, so they are sent again each
                    // time.
                    var lokale = (from c in context.Projek_Vormaskes
                                 where c.PrjBDatum == null || c.PrjBDatum > lastUpdate select c).ToList();
                    if (lokale.Count() == 0)
                        return true;

                    // Progress counts records rather than requests, so StepsCount is the row count
                    // and CurrentStep advances by the size of each batch.
                    if (progress != null)
                    {
                        progress.StepsCount = lokale.Count;
                        progress.CurrentStep = 0;
                    }

                    int chunkStart = 0;
                    while(chunkStart < lokale.Count())
                    {
                        // The last batch takes the remainder. At chunkStart 200 of 250 rows,
                        // Math.Min(100, 50) gives 50, and GetRange(200, 50) stays in bounds.
                        int chunkSize = Math.Min(ChunkSize, lokale.Count() - chunkStart);
                        var localesChunk = lokale.GetRange(chunkStart, chunkSize);

                        var dtosChunk = new List<Projek_Vormaske>();
                        localesChunk.ForEach(c => dtosChunk.Add(Utils.Copy.Convert<Data.ModelVelvelorMandant.Projek_Vormaske, Projek_Vormaske>(c)));

                        // Every post in this class passes "ABGLEICH" and "codex" as fixed
                        // literals.
                        var result = await _swaggerClient.PostProjekteV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", firmenNr,  dtosChunk);
                        if (result == null || !result.Success)
                        {
                            _logger.Log("Fehler beim Abgleichen der Projekte von Velvelor\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                            return false;
                        }

                        chunkStart += chunkSize;
                        if (progress != null)
                            progress.CurrentStep = chunkStart;
                    }
                }
                return true;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Projekte von Velvelor");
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
                    // Ignores lastUpdate and sends the complete set of project numbers in one
                    // unbatched request.
                    var aktuelleIDs = (from c in context.Projek_Vormaskes
                                       select c.PrjNr).ToList();

                    result = await _swaggerClient.PostAktuelleProjekteV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", firmenNr, aktuelleIDs);
                    if (result != null && result.Success)
                        return true;
                }
                // Reached only when the call returned null or Success was false. An exception from
                // the call goes straight to the catch block, so result is always assigned by this
                // point.
                _logger.Log("Fehler beim Löschen der Projekte auf dem Datenserver\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Projekte auf dem Datenserver");
                return false;
            }
        }

    }
}
