/*
 * Names folder kinds with fixed, non-contiguous integers; no member is 0, so
 * default(FolderItemType) is unnamed, as are 7, 8, 14, 15, 17, 24, 26 and 27.
 */
namespace Calvario.OutlookConnector.Contract.Models
{
    public enum FolderItemType
    {
        FolderDeletedItems = 3,
        FolderOutbox = 4,
        FolderSentMail = 5,
        FolderInbox = 6,
        FolderCalendar = 9,
        FolderContacts = 10,
        FolderJournal = 11,
        FolderNotes = 12,
        FolderTasks = 13,
        FolderDrafts = 16,
        PublicFoldersAllPublicFolders = 18,
        FolderConflicts = 19,
        FolderSyncIssues = 20,
        FolderLocalFailures = 21,
        FolderServerFailures = 22,
        FolderJunk = 23,
        FolderRssFeeds = 25,
        FolderToDo = 28,
        FolderManagedEmail = 29,
        FolderSuggestedContacts = 30
    }
}
