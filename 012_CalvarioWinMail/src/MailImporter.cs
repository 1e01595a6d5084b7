/*
 * Forwards each mail import request over a named pipe to a process serving the same IMailImporter
 * contract, returning its result.
 */
using Calvario.WinMail.Contract;
using ServiceWire.NamedPipes;
using System;
using System.Threading.Tasks;
namespace Calvario.WinMail
{
    public class MailImporter : IMailImporter
    {
        public MailImportResult Start(int firmenNr, string adresseKey, string auftragKey, bool mailUeberwachungBenutzerSpez)
        {
            // A new pipe client is opened for each call and disposed once the result arrives.
            using (var npClient = new NpClient<IMailImporter>(new NpEndPoint("WinMail", 2500)))
            {
                return npClient.Proxy.Start(firmenNr, adresseKey, auftragKey, mailUeberwachungBenutzerSpez);
            }
        }

        public async Task<MailImportResult> StartAsync(int firmenNr, string adresseKey, string auftragKey, bool mailUeberwachungBenutzerSpez)
        {
            using (var client = new NpClient<IMailImporter>(new NpEndPoint("WinMail", 2500)))
            {
                // Awaiting inside the using block keeps the client open until the remote call
                // completes.
                return await client.Proxy.StartAsync(firmenNr, adresseKey, auftragKey, mailUeberwachungBenutzerSpez);
            }
        }
    }
}
