using MailAnhangImport.Core.Models;

namespace MailAnhangImport.Core.Contracts.Services;

/// <summary>
/// The stored attachments (table Velvelor_ImportMailAnhang).
/// </summary>
public interface IMailAnhangService
{
    /// <summary>Earliest ReceivedTime of the attachments with this status; null when there is none.</summary>
    Task<DateTime?> GetMinReceivedTimeAsync(string status);

    /// <summary>Latest ReceivedTime of all attachments; null when there is none.</summary>
    Task<DateTime?> GetMaxReceivedTimeAsync();

    /// <summary>The attachments received at or after minReceivedTime (all when null).</summary>
    Task<List<MailAnhang>> GetMailAnhaengeByReceivedTimeAsync(DateTime? minReceivedTime);

    Task InsertMailAnhaengeAsync(List<MailAnhang> mailAnhaenge);

    Task UpdateMailAnhaengeAsync(List<MailAnhang> mailAnhaenge);

    Task UpdateMailAnhangAsync(MailAnhang mailAnhang);
}
