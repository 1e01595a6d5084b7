/*
 * Wraps a folder in a tree node that tracks check and expand state, and walks the tree recursively
 * to collect selected folders or to restore a saved selection.
 */
using Calvario.OutlookConnector.Contract.Models;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using WinMailPro.Models;
using IFolder = Calvario.OutlookConnector.Contract.Models.Folder;

namespace WinMailPro.ViewModel;

public class FolderNodeViewModel
{
    public required  IFolder Folder { get; set; }
    public List<FolderNodeViewModel> FolderNodes { get; set; } = [];
    public bool IsSelected { get; set; }
    public bool IsExpanded { get; set; }
    public static FolderNodeViewModel FromFolder(IFolder folder)
    {
        return new FolderNodeViewModel
        {
            Folder = folder
        };
    }
    public IEnumerable<string> GetAllSelectedFolderNodesEntryIds()
    {
        // Children are gathered lazily, and a selected node is put in front of them, giving
        // parent-before-child order. For example, a selected A with a selected child B yields A,
        // B.
        var subFolderEntryIds = FolderNodes.SelectMany(node => node.GetAllSelectedFolderNodesEntryIds());

        if (IsSelected)
        {
            return subFolderEntryIds.Prepend(Folder.EntryID);
        }
        else
        {
            return subFolderEntryIds;
        }
    }
    public IEnumerable<MailBox> GetSelectedFoldersAsMailBoxes()
    {
        var subFolders = FolderNodes.SelectMany(node => node.GetSelectedFoldersAsMailBoxes());

        if (IsSelected)
        {
            return subFolders.Prepend(new MailBox(Folder.EntryID, Folder.Name));
        } else
        {
            return subFolders;
        }
    }
    /// <summary>
    /// This only ever sets IsSelected to true, so nodes that are already checked stay checked
    /// whatever the list holds.
    /// </summary>
    public void SelectNodesByEntryIds(List<string> entryIds)
    {
        if (entryIds.Contains(Folder.EntryID))
        {
            IsSelected = true;
        }

        foreach (var node in FolderNodes)
        {
            node.SelectNodesByEntryIds(entryIds);
        }
    }
    /// <summary>
    /// This expands the node when a direct child is selected and only recurses into unselected
    /// children. For A &gt; B(selected) &gt; C(selected), A expands but B does not.
    /// </summary>
    public void ExpandNodeIfChildSelected()
    {
        foreach (var node in FolderNodes)
        {
            if (node.IsSelected)
            {
                IsExpanded = true;
            }
            else
            {
                node.ExpandNodeIfChildSelected();
            }
        }
    }
}
