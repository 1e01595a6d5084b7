/*
 * Extends a folder with the list of mails it holds.
 */
using System.Collections.Generic;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class MailFolder : Folder
    {
        /// <summary>
        /// Copies the four Folder properties; SubFolders is the same list object as the source's,
        /// and Mails starts empty.
        /// </summary>
        public static MailFolder CreateFromFolder(Folder folder)
        {
            return new MailFolder()
            {
                EntryID = folder.EntryID,
                Name = folder.Name,
                StoreID = folder.StoreID,
                SubFolders = folder.SubFolders
            };
        }

        public List<Mail> Mails { get; set; } = new List<Mail>();
    }
}
