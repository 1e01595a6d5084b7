/*
 * Describes a folder by entry and store identifiers and a name, nesting child folders into a tree.
 */
using System.Collections.Generic;

namespace Calvario.OutlookConnector.Contract.Models
{
    public class Folder
    {
        public required string EntryID { get; set; }
        public required List<Folder> SubFolders { get; set; }
        public required string Name { get; set; }
        public required string StoreID { get; set; }
    }
}
