/*
 * Checks whether a mail's subject contains any of the company's project numbers, ignoring case; an
 * empty or null subject gives false.
 */
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Core.Models;

namespace MailAnhangImport.Core.Services;

public class MailService(IProjektService projektService) : IMailService
{
    public async Task<bool> CheckSubjectHasPrjNrAsync(Mail mail)
    {
        if (string.IsNullOrEmpty(mail.Subject))
            return false;
        return (await projektService.GetPrjNrnAsync()).Any(prjNr => mail.Subject.Contains(prjNr, StringComparison.OrdinalIgnoreCase));
    }
}
