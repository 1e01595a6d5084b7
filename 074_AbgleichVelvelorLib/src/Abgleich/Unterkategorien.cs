/*
 * Copies every subcategory row from the document-management database to the web service in one
 * request. There is no change-date filter, no batching and no progress reporting. A null or
 * unsuccessful result is logged and returns false, as is any exception.
 */
using AbgleichVelvelor.Shared;
using System.Threading.Tasks;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Unterkategorien
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        /// <summary>
        /// Points at the document-management database, not at the tenant or global database that
        /// the other sync classes use.
        /// </summary>
        readonly string _connectionStringDMS;

        public Unterkategorien(CodexServices swaggerClient, ILogger logger, string connectionStringDMS)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionStringDMS = connectionStringDMS;
        }

        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices)
        {
            try
            {
                List<AbgleichVelvelor.Lib.Unterkategorien> dtos;
                using (var context = new Data.ModelDMS.DBContextDMS(_connectionStringDMS))
                {
                    // Loads the full table on every call, so the size of the request grows with
                    // the table.
                    var lokale = (from c in context.Unterkategoriens
                                  select c).ToList();

                    dtos = new List<AbgleichVelvelor.Lib.Unterkategorien> ();
                    lokale.ForEach(c => dtos.Add(Utils.Copy.Convert<Data.ModelDMS.Unterkategorien, Lib.Unterkategorien>(c)));

                    // On success the method returns true while still inside the using block, and
                    // the context is disposed on the way out.
                    var result = await _swaggerClient.PostUnterkategorienV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", dtos);
                    if (result != null && result.Success)
                        return true;

                    _logger.Log("Fehler beim Abgleichen der Unterkategorien zu Velvelor\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                    return false;
                }
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Unterkategorien zu Velvelor");
                return false;
            }
        }
    }
}
