/*
 * Uploads every main category from the DMS database to the Codex service as one full list,
 * converting each row to the service's transfer type. The result is true only when the service
 * reports success. A missing result or a failure message is logged, and any exception is logged
 * and returns false.
 */
using AbgleichVelvelor.Data.ModelDMS;
using AbgleichVelvelor.Lib.Utils;
using AbgleichVelvelor.Shared;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Hauptkategorien
    {
        readonly CodexServices _swaggerClient;
        readonly ILogger _logger;
        readonly string _connectionStringDMS;

        public Hauptkategorien(CodexServices swaggerClient, ILogger logger, string connectionStringDMS)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
            _connectionStringDMS = connectionStringDMS;
        }

        public async Task<bool> AbgleichenVonVelvelor(string kundeNr, string kennungServices, string passwordServices)
        {
            try
            {
                List<Lib.Hauptkategorien> dtos;
                using (DBContextDMS context = new DBContextDMS(_connectionStringDMS))
                {
                    List<Data.ModelDMS.Hauptkategorien> haupts = context.Hauptkategoriens.ToList();
                    dtos = new List<Lib.Hauptkategorien>();
                    // No filter is applied, so the whole table is sent on each call.
                    haupts.ForEach(c => dtos.Add(c.Convert<Data.ModelDMS.Hauptkategorien, Lib.Hauptkategorien>()));

                    PostResult? postResult = await _swaggerClient.PostHauptkategorienV1Async(kundeNr, kennungServices, passwordServices, "ABGLEICH", "codex", dtos);
                    if (postResult != null && postResult.Success)
                        return true;
                    _logger.Log("Fehler beim Abgleichen der Hauptkategorien von DMS\n" + (postResult == null ? "Der Web-API-Aufruf lieferte kein Ergebnis zurück" : postResult.Message), Severity.Error);
                    return false;
                }
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Abgleichen der Hauptkategorien von DMS");
                return false;
            }
        }
    }
}
