/*
 * Sends view records from the global database, rather than the tenant database, to the web
 * service. AbgleichenVonVelvelor posts all rows whose BearbeitetWann is null or after lastUpdate
 * in one request, without batching or progress. LoescheVonVelvelor sends the FirmenNr values of
 * the stored rows, which its log text describes as deleting views on the data server. Both calls
 * identify the customer by kundeNr alone, with no service credentials, and report errors as logged
 * false results.
 */
using AbgleichVelvelor.Shared;

using Microsoft.EntityFrameworkCore;

using System.Linq;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Sichten
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionString;

        public Sichten(CodexServices swaggerClient, ILogger logger, string connectionString)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionString = connectionString;
        }

        /// <summary>
        /// Returns true for an empty selection or an accepted post, and false otherwise. All
        /// changed rows travel in a single request however many there are.
        /// </summary>
        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, DateTime lastUpdate)
        {
            try
            {
                PostResult? result;
                using(var context = new Data.ModelVelvelor.DBContextVelvelor(_connectionString))
                {
                    var lokale = (from c in context.XVELVELORGlobal_Sichtens
                                  where c.BearbeitetWann == null || c.BearbeitetWann > lastUpdate
                                  select c).ToList();
                    if (lokale.Count() == 0)
                        return true;

                    // The DTO list is the Lib type of the same name, filled from the database
                    // entity through Utils.Copy.Convert.
                    List<Lib.XVELVELORGlobal_Sichten> dtos = new List<Lib.XVELVELORGlobal_Sichten>();
                    lokale.ForEach(c => dtos.Add(Utils.Copy.Convert<Data.ModelVelvelor.XVELVELORGlobal_Sichten, Lib.XVELVELORGlobal_Sichten>(c)));

                    result = await _swaggerClient.PostSichtenV1Async(kundeNr, dtos);
                    if (result != null &&  result.Success)
                        return true;
                }
                _logger.Log("Fehler beim Abgleichen der Sichten von Velvelor\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Sichten von Velvelor");
                return false;
            }
        }

        public async Task<bool> LoescheVonVelvelor(string kundeNr)
        {
            try
            {
                PostResult? result;
                using(var context = new Data.ModelVelvelor.DBContextVelvelor(_connectionString))
                {
                    // Rows with a null FirmenNr are skipped, and the rest are unwrapped to plain
                    // values. Duplicates are not removed, so two rows with FirmenNr 5 send 5
                    // twice.
                    var lokale = (from c in context.XVELVELORGlobal_Sichtens
                                  where c.FirmenNr != null
                                  select c.FirmenNr.Value).ToList();

                    result = await _swaggerClient.PostAktuelleSichtenV1Async(kundeNr, lokale);
                    if (result != null && result.Success)
                        return true;
                }
                // Shared failure path for a null result and for Success being false.
                _logger.Log("Fehler beim Löschen der Sichten auf dem Datenserver\n" + (result == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : result.Message), Severity.Error);
                return false;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Löschen der Sichten auf dem Datenserver");
                return false;
            }
        }
    }
}
