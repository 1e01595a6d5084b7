/*
 * Asks the web service to run database updates on the data server, with one method per target: the
 * sync database, DMS, Velvelor, and a single Velvelor company. Each method takes the same path: it
 * calls the client and turns the PostResult into a success flag and a message. On failure it puts
 * a target-specific error line in front of the message, then logs it as Info or Error and returns
 * the flag. Exceptions are caught and logged, so every method reports failure only through false
 * and the log.
 */
using AbgleichVelvelor.Shared;
using System.Threading.Tasks;
using System;

namespace AbgleichVelvelor.Lib.DbUpdate
{
    internal class DatenserverDbUpdater
    {
        private readonly CodexServices _swaggerClient;
        private readonly ILogger _logger;

        public DatenserverDbUpdater(CodexServices swaggerClient, ILogger logger)
        {
            _swaggerClient = swaggerClient;
            _logger = logger;
        }

        public async Task<bool> PerformDbUpdateAbgleich(string kundeNr)
        {
            try
            {
                PostResult result = await _swaggerClient.PerformDbUpdateAbgleichV2Async(kundeNr);
                bool ok;
                string messageText;
                // A null result gets its own message, so the log still says why the update counted
                // as failed.
                if (result != null)
                {
                    ok = result.Success;
                    messageText = result.Message;
                }
                else
                {
                    ok = false;
                    messageText = "Der Web-API-Aufruf lieferte kein Ergebnis zurück";
                }
                // Only failures get the header line, so a successful update logs the service's
                // message unchanged. With a null result, the logged text is the header followed by
                // the fallback sentence.
                if (!ok)
                    messageText = "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von AbgleichVelvelor\n" + messageText;
                _logger.Log(messageText, ok ? Severity.Info : Severity.Error);
                return ok;
            }
            catch (Exception ex)
            {
                // Any exception thrown in the try block ends here and becomes false. A caller
                // therefore sees the same result for a thrown error as for a failure reported by
                // the service; only the log tells them apart.
                _logger.Log(ex, "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von Abgleich");
                return false;
            }
        }

        /// <summary>
        /// Same flow as PerformDbUpdateAbgleich, aimed at the DMS database.
        /// </summary>
        public async Task<bool> PerformDbUpdateDMS(string kundeNr)
        {
            try
            {
                PostResult result = await _swaggerClient.PerformDbUpdateDMSV2Async(kundeNr);
                bool ok;
                string messageText;
                if (result != null)
                {
                    ok = result.Success;
                    messageText = result.Message;
                }
                else
                {
                    ok = false;
                    messageText = "Der Web-API-Aufruf lieferte kein Ergebnis zurück";
                }
                if (!ok)
                    messageText = "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von DMS\n" + messageText;
                _logger.Log(messageText, ok ? Severity.Info : Severity.Error);
                return ok;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von DMS");
                return false;
            }
        }

        /// <summary>
        /// Same flow, aimed at the Velvelor database as a whole.
        /// </summary>
        public async Task<bool> PerformDbUpdateVelvelor(string kundeNr)
        {
            try
            {
                PostResult result = await _swaggerClient.PerformDbUpdateVelvelorV2Async(kundeNr);
                bool ok;
                string messageText;
                if (result != null)
                {
                    ok = result.Success;
                    messageText = result.Message;
                }
                else
                {
                    ok = false;
                    messageText = "Der Web-API-Aufruf lieferte kein Ergebnis zurück";
                }
                if (!ok)
                    messageText = "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von Velvelor\n" + messageText;
                _logger.Log(messageText, ok ? Severity.Info : Severity.Error);
                return ok;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, "Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von Velvelor");
                return false;
            }
        }

        /// <summary>
        /// Same flow for one Velvelor company. firmenNr is passed to the service and repeated in
        /// both failure messages, so company 3 logs "Velvelor Mandant Nr. 3".
        /// </summary>
        public async Task<bool> PerformDbUpdateVelvelorMandant(string kundeNr, int firmenNr)
        {
            try
            {
                PostResult result = await _swaggerClient.PerformDbUpdateVelvelorMandantV2Async(kundeNr, firmenNr);
                bool ok;
                string messageText;
                if (result != null)
                {
                    ok = result.Success;
                    messageText = result.Message;
                }
                else
                {
                    ok = false;
                    messageText = "Der Web-API-Aufruf lieferte kein Ergebnis zurück";
                }
                if (!ok)
                    messageText = $"Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von Velvelor Mandant Nr. {firmenNr}\n" + messageText;
                _logger.Log(messageText, ok ? Severity.Info : Severity.Error);
                return ok;
            }
            catch (Exception ex)
            {
                _logger.Log(ex, $"Fehler beim Ausführen des DB-Updates der Datenserver-Datenbank von Velvelor Mandant Nr. {firmenNr}");
                return false;
            }
        }

    }
}
