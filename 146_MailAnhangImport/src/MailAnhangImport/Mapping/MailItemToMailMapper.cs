/*
 * Copies an Outlook mail into a Mail, with the sender as its e-mail address, the recipients as the
 * To line and every attachment's file name in collection order.
 */
using MailAnhangImport.Core.Contracts.Mapping;
using MailAnhangImport.Core.Models;
using Microsoft.Office.Interop.Outlook;

namespace MailAnhangImport.Mapping;

public class MailItemToMailMapper : IMapper<MailItem, Mail>
{
    public Mail Create(MailItem mailItem) => new()
    {
        EntryID = mailItem.EntryID,
        Subject = mailItem.Subject,
        Body = mailItem.Body,
        Sender = mailItem.SenderEmailAddress,
        Recipients = mailItem.To,
        ReceivedTime = mailItem.ReceivedTime,
        AttachmentFileNames = mailItem.Attachments.Cast<Attachment>().Select(x => x.FileName).ToList()
    };
}
