using MailAnhangImport.Core.Contracts.Mapping;
using MailAnhangImport.Core.Models;

namespace MailAnhangImport.Core.Mapping;

/// <summary>
/// One MailAnhang per attachment of the mail, with the mail's data.
/// </summary>
public class MailToMailAnhangMapper : IMapper<Mail, List<MailAnhang>>
{
    public List<MailAnhang> Create(Mail mail) => mail.AttachmentFileNames.Select((fileName, i) => new MailAnhang
    {
        MailEntryIDNeu = mail.EntryID,
        AttachmentIndex = i + 1,
        AttachmentFileName = fileName,
        Subject = mail.Subject,
        Sender = mail.Sender,
        Recipients = mail.Recipients,
        ReceivedTime = mail.ReceivedTime
    }).ToList();
}
