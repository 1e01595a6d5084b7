/*
 * Contract for starting a mail import either synchronously or asynchronously; both calls take the
 * same arguments and return a MailImportResult.
 */
using System.Threading.Tasks;

namespace Calvario.WinMail.Contract
{
    public interface IMailImporter
    {
        MailImportResult Start(int pintFirmenNr, string pstrAdrNr, string pstrPrjRepNr, bool pbolMailUeberwachungBenutzerSpez);
        Task<MailImportResult> StartAsync(int pintFirmenNr, string pstrAdrNr, string pstrPrjRepNr, bool pbolMailUeberwachungBenutzerSpez);
    }
}
