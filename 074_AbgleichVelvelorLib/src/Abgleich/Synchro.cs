/*
 * Uploads sync entries from the global database to the web service. AbgleichenVonVelvelor picks
 * the entries whose SynchronisiertAm is null or after lastUpdate, converts them and posts them in
 * batches of ChunkSize, updating progress after each accepted batch. LoescheVonVelvelor builds a
 * text key for every stored entry and posts the complete key list, which its log text names as
 * deleting sync entries on the data server. Neither sync call passes a company number to the
 * service, unlike the tenant-level projects and repairs. Each method uses its own short-lived
 * context and turns any exception into a logged false.
 */
using AbgleichVelvelor.Lib.Utils;

using AbgleichVelvelor.Shared;

using Microsoft.EntityFrameworkCore;

using System.Linq;
using System.Threading.Tasks;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Synchro
    {
        /// <summary>
        /// Entries per request. For example, 230 entries become posts of 100, 100 and 30.
        /// </summary>
        private const int ChunkSize = 100;

        private readonly CodexServices _swaggerClient;
        private readonly ILogger _logger;
        private readonly string _connectionString;

        public Synchro(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// Returns false on the first rejected batch, and earlier batches stay on the server.
        /// progress may be null.
        /// </summary>
        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices, DateTime lastUpdate, DateTime curUpdate, ProgressViewModel progress)
        {
            try
            {
                using(var context = new Data.ModelVelvelor.DBContextVelvelor(_connectionString))
                {
                    // Entries never synchronised, with a null SynchronisiertAm, are always
                    // selected.
                    var lokale = (from c in context.XEVDAVELGlobal_Synchros
                                  where c.SynchronisiertAm == null || c.SynchronisiertAm > lastUpdate 
                                  select c).ToList();
                    if (lokale.Count() == 0)
                        return true;

                    // The start index sits before the progress setup, but it is not used until the
                    // loop.
                    int chunkStart = 0;
                    if (progress != null)
                    {
                        progress.StepsCount = lokale.Count;
                        progress.CurrentStep = 0;
                    }
                    while (chunkStart < lokale.Count())
                    {
                        // For the remainder case, chunkStart 200 of 230 gives Math.Min(100, 30) =
                        // 30.
                        int chunkSize = Math.Min(ChunkSize, lokale.Count() - chunkStart);
                        var localesChunk = lokale.GetRange(chunkStart, chunkSize);

                        var dtosChunk = new List<Lib.XEVDAVELGlobal_Synchro>();
                        localesChunk.ForEach(c => dtosChunk.Add(Utils.Copy.Convert<Data.ModelVelvelor.XEVDAVELGlobal_Synchro, Lib.XEVDAVELGlobal_Synchro>(c)));

                        // The post carries kundeNr and the service credentials plus the two
                        // literals, and no firmenNr.
                        var result = await _swaggerClient.PostSynchrosV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", dtosChunk);
                        if (result == null || !result.Success)
                        {
                            _logger.Log("Fehler beim Abgleichen der Synchro-Einträge von Velvelor\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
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
                _logger.Log(ex, "Fehler beim Abgleichen der Synchro-Einträge von Velvelor");
                return false;
            }
        }

        public async Task<bool> LoescheVonVelvelor(string kundeNr, string kennungServices, string passwordServices, int firmenNr)
        {
            try
            {
                PostResult? result;
                using(var context = new Data.ModelVelvelor.DBContextVelvelor(_connectionString))
                {
                    // Each entry is identified by Bereich, BezugAuf and FirmenNr joined with "|".
                    // For example, Bereich "A", BezugAuf "7" and FirmenNr 3 give "A|7|3". The
                    // whole set is sent unbatched.
                    var aktuelleIDs = (from c in context.XEVDAVELGlobal_Synchros
                                       select c.Bereich + "|" + c.BezugAuf + "|" + c.FirmenNr.ToString()).ToList();

                    result = await _swaggerClient.PostAktuelleSynchrosV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", aktuelleIDs);
                    if (result != null && result.Success )
                        return true;
                }
                // Logs the service message, or a fixed fallback when no result came back.
                _logger.Log("Fehler beim Löschen der Synchro-Einträge auf dem Datenserver\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Synchro-Einträge auf dem Datenserver");
                return false;
            }
        }
    }
}
