/*
 * Model of a mail folder: its entry ID, its display name and a list of mails that starts empty.
 */
using Calvario.OutlookConnector.Contract;
using Calvario.OutlookConnector.Contract.Models;
using CommunityToolkit.Mvvm.Input;
using System.Collections.Generic;
using System.Collections.Generic;
using WinMailPro.ViewModel;

namespace WinMailPro.Models;

public class MailBox
{

    public string Name { get; set; }
    public string FolderEntryId { get; set; }
    public List<Mail> MailList { get; set; } = new List<Mail>();

    public MailBox(string folderEntryId,string name)
    {
        FolderEntryId = folderEntryId;
        Name = name;
    }

    /// <summary>
    /// Copies only EntryID and Name from the view model's Folder, so the MailList of the new box is
    /// empty.
    /// </summary>
    public static MailBox GetMailBoxFromFolderNodeViewModel(FolderNodeViewModel folderNodeVM)
    {
        return new MailBox(folderNodeVM.Folder.EntryID, folderNodeVM.Folder.Name);
    }
}
