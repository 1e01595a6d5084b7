/*
 * Settings record that pairs a Windows user name with the list of folder entry IDs chosen for that
 * user; both members must be set on creation.
 */
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;


namespace WinMailPro.Helpers
{
    public class OlFolderSelectionSettings
    {
        public required string ComputerWindowsUserName { get; set; }
        public required List<string> OLFolderIds { get; set; }
     
       
    }
}
