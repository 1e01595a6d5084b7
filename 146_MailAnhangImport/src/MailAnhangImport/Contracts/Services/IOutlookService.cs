using Microsoft.Office.Interop.Outlook;

namespace MailAnhangImport.Contracts.Services;

/// <summary>
/// The Outlook calls of the import: folder, mails, attachments and categories.
/// </summary>
public interface IOutlookService
{
    Folder? GetFolderById(string folderEntryID);

    List<MailItem> GetMails(string folderPath, string filter);

    MailItem? GetMailItemByEntryID(string entryID);

    /// <summary>Null when the mail or its attachment with that index and file name is gone.</summary>
    Attachment? GetAttachment(string mailEntryID, string? fileName, int attachmentIndex);

    Category? GetCategory(string categoryName);

    void AddCategory(string categoryName, OlCategoryColor color);

    bool GetIsCategoryAssigned(MailItem mailItem, string categoryName);

    void AssignCategory(MailItem mailItem, string categoryName);

    void RemoveCategoryAssignment(MailItem mailItem, string categoryName);
}
