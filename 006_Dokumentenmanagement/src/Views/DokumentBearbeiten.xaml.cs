/*
 * Code-behind for an editing control that, the first time it loads for its view model, restores
 * the saved layout of its two document grids through a view-state manager and subscribes to the
 * parent window's Closing event. When that window actually closes, the handler clears the view
 * model's load flag, unsubscribes itself and stores the grid layout again. Grid selection changes
 * are forwarded to the view model's selection command.
 */
using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using Dokumentenmanagement.Interfaces;
using Dokumentenmanagement.Utils;
using Dokumentenmanagement.Viewmodels;
namespace Dokumentenmanagement.Views
{
    public partial class DokumentBearbeiten : UserControl
    {
        private DokumentBearbeitenVM VM => DataContext as DokumentBearbeitenVM;
        private IViewStateManager VSM { get; set; }

        public DokumentBearbeiten()
        {
            InitializeComponent();
        }

        private void DokumentBearbeiten_Loaded(object sender, RoutedEventArgs e)
        {
            if (DesignerProperties.GetIsInDesignMode(this))
                return;

            // Loaded can fire again when the control re-enters the visual tree, so the view-model
            // flag keeps registration and the Closing subscription to one per opening.
            if (!VM.IsViewLoaded)
            {
                VM.IsViewLoaded = true;
                var wnd = Window.GetWindow(this);
                if (wnd is null) throw new Exception("DokumentBearbeiten: das übergeordnete Fenster konnte nicht ermittelt werden");
                // If the factory returns null, the grid layout is neither restored here nor stored
                // on close.
                VSM = CodexSSt.CallbackCreateViewStateManager();
                if (VSM is { })
                {
                    // The key includes the window type name, e.g.
                    // "DokumentBearbeitenWnd_DokumentBearbeiten", so this control keeps separate
                    // layouts in different host windows.
                    string registration = wnd.GetType().Name + "_DokumentBearbeiten";
                    VSM.RegisterControl(registration, grdDokumente);
                    VSM.RegisterControl(registration, radgrdDokumente);
                    VSM.RestoreViewState(this);
                }
                // Removing before adding guarantees at most one subscription, even if the flag was
                // reset while the window stayed open.
                wnd.Closing -= ParentWindow_Closing;
                wnd.Closing += ParentWindow_Closing;
            }
        }

        // The selected documents are the ones the edit panel (MultiDokEdit) shows and changes.
        private void radgrdDokumente_SelectionChanged(object sender, Telerik.Windows.Controls.SelectionChangeEventArgs e)
        {
            VM?.DokumentSelectedCommand.Execute(e);
        }

        private void ParentWindow_Closing(object sender, CancelEventArgs e)
        {
            // If an earlier Closing handler cancelled, the window stays open, so the flag,
            // subscription and stored state are left untouched.
            if (e.Cancel)
                return;

            VM.IsViewLoaded = false;
            (sender as Window).Closing -= ParentWindow_Closing;
            if (VSM is { })
                VSM.StoreViewState(this);
        }
    }
}
