/*
 * Window that restores its own saved view state under a fixed key when loaded. On closing it first
 * lets the view model run its closing command, then stores the state only if the close was not
 * cancelled.
 */
using System.ComponentModel;
using System.Windows;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;

namespace Dokumentenmanagement.Views
{
    public partial class DokumentBearbeitenWnd : Window
    {
        private IViewStateManager VSM { get; set; }

        public DokumentBearbeitenWnd()
        {
            InitializeComponent();
        }

        private void DokumentBearbeitenWnd_Loaded(object sender, RoutedEventArgs e)
        {
            VSM = CodexSSt.CallbackCreateViewStateManager();
            if (VSM is { })
            {
                // Fixed key, so every instance of this window shares one stored state.
                string registration = "DokumentBearbeitenWnd";
                VSM.RegisterControl(registration, this);
                VSM.RestoreViewState(this);
            }
        }

        private void DokumentBearbeitenWnd_Closing(object sender, CancelEventArgs e)
        {
            // The view model applies and saves the pending changes (and may cancel this close).
            (DataContext as Viewmodels.DokumentBearbeitenVM)?.WindowClosingCommand.Execute(e);

            // The view model may have cancelled; storing state then would record a window that
            // stays open.
            if (e.Cancel)
                return;

            if (VSM is { })
                VSM.StoreViewState(this);
        }
    }
}
