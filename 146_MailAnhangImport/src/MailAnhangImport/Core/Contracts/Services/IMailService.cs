using MailAnhangImport.Core.Models;

namespace MailAnhangImport.Core.Contracts.Services;

public interface IMailService
{
    /// <summary>True when the mail's subject holds the number of a project of the company.</summary>
    Task<bool> CheckSubjectHasPrjNrAsync(Mail mail);
}
