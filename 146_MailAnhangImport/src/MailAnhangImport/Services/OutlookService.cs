/*
 * Forwards the import's Outlook calls to OutlookHelper. GetMails resolves the folder path before
 * filtering, and GetAttachment goes through GetMailItemByEntryID. The category changes save the
 * mail right after the helper call.
 */
using Common.VB.Classes;
using MailAnhangImport.Contracts.Services;
using Microsoft.Office.Interop.Outlook;

namespace MailAnhangImport.Services;

/// <summary>
/// The Outlook calls of the import through OutlookHelper.
/// </summary>
public class OutlookService(OutlookHelper outlookHelper) : IOutlookService
{
    public Folder? GetFolderById(string folderEntryID) => outlookHelper.GetFolderByID(folderEntryID);

    /// <summary>
    /// ToList fills the list at once, so the caller gets a fixed list.
    /// </summary>
    public List<MailItem> GetMails(string folderPath, string filter) => outlookHelper.GetMails(outlookHelper.GetFolderByPath(folderPath), filter).ToList();

    public MailItem? GetMailItemByEntryID(string entryID) => outlookHelper.GetItemByID<MailItem>(entryID);

    /// <summary>
    /// Both the index and the file name must match. Outlook numbers attachments from 1, as
    /// MailToMailAnhangMapper does, so a stored index finds the same attachment while the file name
    /// still agrees. The result is null when the mail or such an attachment is gone.
    /// </summary>
    public Attachment? GetAttachment(string mailEntryID, string? fileName, int attachmentIndex) =>
        GetMailItemByEntryID(mailEntryID)?.Attachments.Cast<Attachment>().FirstOrDefault(x => x.Index == attachmentIndex && x.FileName == fileName);

    public Category? GetCategory(string categoryName) => outlookHelper.GetCategory(categoryName);

    public void AddCategory(string categoryName, OlCategoryColor color) => outlookHelper.AddCategory(categoryName, color);

    public bool GetIsCategoryAssigned(MailItem mailItem, string categoryName) => outlookHelper.GetIsCategoryAssigned(mailItem, categoryName);

    /// <summary>Assigns the category and saves the mail.</summary>
    public void AssignCategory(MailItem mailItem, string categoryName)
    {
        outlookHelper.AssignCategory(mailItem, categoryName);
        // The category change is written to the store by Save.
        mailItem.Save();
    }

    /// <summary>Removes the category and saves the mail.</summary>
    public void RemoveCategoryAssignment(MailItem mailItem, string categoryName)
    {
        outlookHelper.RemoveCategoryAssignment(mailItem, categoryName);
        mailItem.Save();
    }
}
