// Stand-in for Ookii.Dialogs.Wpf (not the original): VistaFolderBrowserDialog as 006 Dokumentenmanagement calls it,
// shown with System.Windows.Forms.FolderBrowserDialog.
namespace Ookii.Dialogs.Wpf
{
    public class VistaFolderBrowserDialog
    {
        public string Description { get; set; } = "";
        public bool UseDescriptionForTitle { get; set; }
        public bool ShowNewFolderButton { get; set; } = true;
        public string SelectedPath { get; set; } = "";

        public bool? ShowDialog()
        {
            // Unlike Ookii, UseDescriptionForTitle is ignored: the description never becomes the
            // title.
            using (var dlg = new System.Windows.Forms.FolderBrowserDialog { Description = Description, ShowNewFolderButton = ShowNewFolderButton, SelectedPath = SelectedPath })
            {
                if (dlg.ShowDialog() != System.Windows.Forms.DialogResult.OK) return false;
                SelectedPath = dlg.SelectedPath;
                return true;
            }
        }
    }
}
