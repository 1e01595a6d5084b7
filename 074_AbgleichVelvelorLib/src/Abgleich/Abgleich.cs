/*
 * Reads and writes, through the injected web client, the time of the last sync for one customer,
 * sync subject, company and direction, and fetches a timestamp from the service itself.
 */
using System;
using System.Threading.Tasks;

namespace AbgleichVelvelor.Lib.Abgleich
{
    internal class Abgleich
    {
        private readonly CodexServices _swaggerClient;

        public Abgleich(CodexServices swaggerClient)
        {
            _swaggerClient = swaggerClient;
        }

        /// <summary>
        /// The program name "AbgleichVelvelor" is fixed. Together with the customer, what is synced,
        /// the company and the direction it picks out one timestamp.
        /// </summary>
        public async Task<DateTime> GetLetzterAbgleich(string kundeNr, string abgleichWas, int firmenNr, bool upload)
        {
            TimestampResult result = await _swaggerClient.GetLastUpdateV1Async(kundeNr, "AbgleichVelvelor", abgleichWas, firmenNr, upload);
            return result.DateTime;
        }

        /// <summary>
        /// Stores aktuellerAbgleich as the new last-sync time under the same keys
        /// GetLetzterAbgleich reads. A null result from the client is reported as false and is not
        /// thrown.
        /// </summary>
        public async Task<bool> PostLetzterAbgleich(string kundeNr, string abgleichWas, int firmenNr, bool upload, DateTime aktuellerAbgleich)
        {
            PostResult result = await _swaggerClient.PostLastUpdateV1Async(kundeNr, "AbgleichVelvelor", abgleichWas, firmenNr, upload, aktuellerAbgleich);
            return result != null && result.Success;
        }

        public async Task<DateTime> GetZeitstempel()
        {
            TimestampResult result = await _swaggerClient.GetZeitstempelV1Async();
            return result.DateTime;
        }
    }
}
