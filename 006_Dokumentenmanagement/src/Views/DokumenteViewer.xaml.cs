/*
 * Shows the documents of a DokumenteViewerVM in either a Telerik grid or a tile view, lets the
 * user check documents in, check them out or revert a checkout through CodexSSt, and reports each
 * outcome to the host through its events. Check-in, checkout and revert share one pattern: call
 * CodexSSt with the document GUID; on success update every matching entry in VM.Documents, refresh
 * DocumentsQCV and raise the event; on failure show the returned message, if there is one. Loading
 * registers the grid with a view state manager and restores its layout, and the parent window's
 * Closing stores it again. Closing also clears the loaded flag so that a later load repeats the
 * setup. Selection, double-click and Return are forwarded only from whichever view, grid or tile,
 * is currently shown.
 */
using System;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Viewmodels;
using Telerik.Windows.Controls;
using Dokumentenmanagement.Utils;
using Telerik.Windows.Controls.GridView;
using System.ComponentModel;
using System.Windows.Threading;
using System.Reflection;
using Dokumentenmanagement.Interfaces;
using System.Windows.Controls.Primitives;

namespace Dokumentenmanagement.Views
{
    /// <summary>
    /// Interaction logic for DokumenteViewer.xaml
    /// </summary>
    public partial class DokumenteViewer : UserControl
    {
        #region Delegates 

        /// <summary>
        /// All six delegates take the affected DokumenteVM; each event below starts with an empty
        /// handler, so raising it without a host subscriber does nothing.
        /// </summary>
        public delegate void DokumentCheckedInDelegate(DokumenteVM dokument);
        public delegate void DokumentCheckedOutDelegate(DokumenteVM dokument);
        public delegate void DokumentCheckoutRevertedDelegate(DokumenteVM dokument);
        public delegate void DokumentDoubleClickedDelegate(DokumenteVM dokument);
        public delegate void DokumentModifiedDelegate(DokumenteVM dokument);
        public delegate void DokumentSelectedDelegate(DokumenteVM dokument);

        #endregion


        #region Public Events

        // Kommunikation mit Host by Events statt direktem Durchgriff. 
        // Die Controls der WPF EXE-Gruppe haben keine Referenz auf das WPF AppLib Modul 
        // sondern ggf. auf das WinForms AppLib Modul, falls der Host WinForms ist.

        /// <summary>
        /// Informiert den Host, dass Dokument eingecheckt worden ist.
        /// </summary>
        public event DokumentCheckedInDelegate DokumentCheckedIn = dokument => { };

        /// <summary>
        /// Informiert den Host, dass Dokument ausgecheckt worden ist.
        /// </summary>
        public event DokumentCheckedOutDelegate DokumentCheckedOut = dokument => { };

        /// <summary>
        /// Informiert den Host, dass Dokument Checkout zurückgesetzt worden ist.
        /// </summary>
        public event DokumentCheckoutRevertedDelegate DokumentCheckoutReverted = dokument => { };

        /// <summary>
        /// Informiert den Host, dass Dokument in der Tileview oder im Grid doppelgeklickt worden ist.
        /// </summary>
        public event DokumentDoubleClickedDelegate DokumentDoubleClicked = dokument => { };

        /// <summary>
        /// Informiert den Host, dass die Eigenschaften des Dokuments für die Schnelldatenmaske 
        /// geändert worden ist.
        /// </summary>
        public event DokumentModifiedDelegate DokumentModified = dokument => { };

        /// <summary>
        /// Informiert den Host, dass Dokument im Grid ausgewählt worden ist.
        /// </summary>
        public event DokumentSelectedDelegate DokumentSelected = dokument => { };
   
        #endregion


        #region Private Properties

        /// <summary>
        /// Der DataContext von DokumenteViewer ist vorzugsweise vom Typ 
        /// Dokumentenmanagement.Viewmodels.DokumenteViewerVM.
        /// </summary>
        private DokumenteViewerVM VM => (DokumenteViewerVM)DataContext;

        /// <summary>
        /// Created on the first handled Loaded by CodexSSt.CallbackCreateViewStateManager; it stays
        /// null if that callback returns null, and every use is null-conditional.
        /// </summary>
        private IViewStateManager VSM { get; set; }

        #endregion


        #region Private Fields

        /// <summary>
        /// Keyword text captured when the keyword box gains focus, compared on LostFocus to decide
        /// whether to save.
        /// </summary>
        private string _SchlagwortePrev = null;

        #endregion

        /// <summary>
        /// Handlers read VM by casting DataContext, so the DataContext must be a DokumenteViewerVM
        /// before any handler runs: another type throws InvalidCastException and null fails on the
        /// first member access.
        /// </summary>
        public DokumenteViewer() => InitializeComponent();

  
        #region Private Event Handlers

        private void Evt_btnCheckin_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // The clicked button's DataContext supplies the document, so the button must sit
                // inside a DokumenteVM-bound element.
                var document = (DokumenteVM)((FrameworkElement)sender).DataContext;

                string msg = "";
                // On failure the message is shown only if it is non-empty; a failure with an empty
                // message ends silently.
                if (CodexSSt.DokumentEinchecken(document.DokumentGUID, out msg))
                {
                    using (var m = new DokumentenmanagementEntities())
                    {
                        // Reloads the stored document row after the successful check-in so the
                        // view model gets the current database values.
                        var dok = m.Dokumente.FirstOrDefault(c => c.DokumentGUID == document.DokumentGUID);
                        // Beide Properties des ausgecheckten Dokuments setzen:
                        VM.Documents.Where(c => c.DokumentGUID == document.DokumentGUID).ToList()
                            .ForEach(c =>
                            {
                                // Every entry in VM.Documents with this GUID is updated, not just
                                // the clicked one, so duplicate entries stay consistent; ToList is
                                // needed because ForEach exists only on List<T>.
                                Mapper.Map(dok, c.Dokument);
                                c.DokumentCheckout = null;
                            });
                    }
                    // Refreshing the view makes the grid and tiles re-read the changed entries
                    // before the host is notified.
                    VM.DocumentsQCV.Refresh();
                    DokumentCheckedIn?.Invoke(document);
                }
                else if (!string.IsNullOrEmpty(msg))
                    Message.Instance.ShowMsg(
                        $"Das Dokument konnte aus folgendem Grund nicht eingecheckt werden:" +
                        $"{Environment.NewLine + Environment.NewLine}{msg}", "Achtung");
            }
            catch (Exception xx)
            { Message.Instance.ShowErr(xx, "Fehler beim Einchecken des Dokuments."); }
        }

        private void Evt_btnCheckoutRevert_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Interaktive Rückfrage :
                MsgResult res = Message.Instance.ShowMsg(
                        "Möchten Sie das Dokument jetzt wirklich zurücksetzen?" +
                        $"{Environment.NewLine + Environment.NewLine}ACHTUNG: Am Dokument vorgenommene " +
                        $"Änderungen gehen hierdurch verloren!",
                        "Dokument zurücksetzen", MsgButton.OKCancel, MsgImage.Question, MsgResult.Cancel);
                // The dialog defaults to Cancel; any answer other than OK leaves the document
                // untouched.
                if (res != MsgResult.OK) return;

                var document = (DokumenteVM)((FrameworkElement)sender).DataContext;
                string msg = "";
                if (CodexSSt.DokumentZuruecksetzen(document.DokumentGUID, out msg))
                {
                    using (var m = new DokumentenmanagementEntities())
                    {
                        // Only the checkout is cleared here; unlike check-in, the document data is
                        // not reloaded.
                        VM.Documents.Where(c => c.DokumentGUID == document.DokumentGUID).ToList()
                            .ForEach(c => c.DokumentCheckout = null); // beide Checkout-Properties zurücksetzen
                    }
                    VM.DocumentsQCV.Refresh();
                    DokumentCheckoutReverted?.Invoke(document);
                }
                else if (!string.IsNullOrEmpty(msg))
                    Message.Instance.ShowMsg(
                        $"Das Dokument konnte aus folgendem Grund nicht zurückgesetzt werden:" +
                        $"{Environment.NewLine + Environment.NewLine}{msg}", "Achtung");
            }
            catch (Exception xx)
            { Message.Instance.ShowErr(xx, "Fehler beim Zurücksetzen des Dokuments."); }
        }

        private void Evt_btnCheckout_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                var document = (DokumenteVM)((FrameworkElement)sender).DataContext;

                string msg = "";
                // The simple name of the entry assembly is passed with the GUID to the checkout
                // call.
                string assembly = Assembly.GetEntryAssembly().GetName().Name;
                if (CodexSSt.DokumentAuschecken(document.DokumentGUID, assembly, out msg))
                {
                    using (var m = new DokumentenmanagementEntities())
                    {
                        // Reads the checkout record for this GUID; if none exists, FirstOrDefault
                        // returns null and the entries get null as their checkout.
                        var dokCheckout =
                            m.DokumentCheckout.FirstOrDefault(c => c.DokumentGUID == document.DokumentGUID);

                        // Beide Checkout-Properties setzen:
                        VM.Documents.Where(c => c.DokumentGUID == document.DokumentGUID).ToList()
                            .ForEach(c => c.DokumentCheckout = dokCheckout);
                    }
                    VM.DocumentsQCV.Refresh();

                    DokumentCheckedOut?.Invoke(document);
                }
                else if (!string.IsNullOrEmpty(msg))
                    Message.Instance.ShowMsg(
                        $"Das Dokument konnte aus folgendem Grund nicht ausgecheckt werden:" +
                        $"{Environment.NewLine + Environment.NewLine}{msg}", "Achtung", MsgButton.OK, MsgImage.Asterisk);
            }
            catch (Exception xx)
            { Message.Instance.ShowErr(xx, "Fehler beim Auschecken des Dokuments."); }
        }

        private void Evt_DokumenteViewer_Loaded(object sender, RoutedEventArgs e)
        {
            // In the XAML designer setup is skipped, since it needs the view model, the parent
            // window and CodexSSt.
            if (DesignerProperties.GetIsInDesignMode(this))
                return;

            // Evt_DokumenteViewer_Loaded wird leider doppelt ausgelöst.
            if (!VM.IsDokumenteViewerLoaded)
            {
                // The flag lives on the view model, so a repeated Loaded for the same view model
                // skips the setup until the parent window closes and clears it.
                VM.IsDokumenteViewerLoaded = true;

                Window parent = Window.GetWindow(this);
                // Without a parent Window the closing hook cannot be attached; this exception is
                // not caught here.
                if (parent == null)
                    throw new Exception("DokumenteViewer: das übergeordnete Fenster konnte nicht ermittelt werden");

                VSM = CodexSSt.CallbackCreateViewStateManager();
                // The key is "DokumenteViewer" in a window whose type is named MainWindow, in any
                // case, and otherwise carries the type name as prefix, e.g. a window class
                // OptionenWnd gives "OptionenWnd_DokumenteViewer", so each window type keeps its
                // own grid layout.
                VSM?.RegisterControl($"{(string.Equals(parent.GetType().Name, "MainWindow", StringComparison.OrdinalIgnoreCase) ? "" : parent.GetType().Name + "_")}" +
                    $"DokumenteViewer", radgrdDokumente);
                VSM?.RestoreViewState(this);

                // Removing before adding leaves exactly one subscription even if this runs again
                // for the same window.
                parent.Closing -= Evt_ParentWindow_Closing;
                parent.Closing += Evt_ParentWindow_Closing;
            }
        }

        private void Evt_ParentWindow_Closing(object sender, CancelEventArgs e)
        {
            // If an earlier Closing handler already cancelled the close, nothing is reset or
            // stored and this handler stays attached for the next attempt.
            if (e.Cancel) return;

            // Für das nächste mögliche Laden des Parent-Window für die DokumenteViewer resetten
            VM.IsDokumenteViewerLoaded = false;
            ((Window)sender).Closing -= Evt_ParentWindow_Closing;

            // Stores the layout after unsubscribing; if no manager was created, nothing is stored.
            VSM?.StoreViewState(this);
        }

        private void Evt_radbtnPagingNext_Click(object sender, RoutedEventArgs e)
        {
            // No bounds are checked here; the value goes straight to VM.PageIndex.
            VM.PageIndex++;
        }

        private void Evt_radbtnPagingPrev_Click(object sender, RoutedEventArgs e)
        {
            VM.PageIndex--;
        }

        private void Evt_radctmDokument_Opened(object sender, RoutedEventArgs e)
        {
            var rctm = (RadContextMenu)sender;
            // Selects the item under the click when the menu opens, so the menu works on the
            // clicked document rather than the previous selection; a click outside any row or tile
            // sets the selection to null.
            if (rctm.UIElement is RadGridView)
            {
                var grd = (RadGridView)rctm.UIElement;
                var ro = rctm.GetClickedElement<GridViewRow>();
                grd.SelectedItem = ro?.DataContext;
            }      
            else if (rctm.UIElement is RadTileView)
            {
                var tv = (RadTileView)rctm.UIElement;
                var ti = rctm.GetClickedElement<RadTileViewItem>();
                tv.SelectedItem = ti?.DataContext;
            }
        }

        private void Evt_radgrdDokumente_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            // Ignored unless the grid view is active; it reports the current grid selection, not
            // the element under the mouse.
            if (!VM.ShowGridView) return;

            var doc = radgrdDokumente.SelectedItem as DokumenteVM;
            if (doc != null)
                DokumentDoubleClicked?.Invoke(doc);
        }

        private void Evt_radgrdDokumente_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (!VM.ShowGridView) return;

            if (e.Key == Key.Return)
            {
                // Reusing the double-click handler with null arguments works because it reads only
                // radgrdDokumente.SelectedItem; marking the key handled keeps the grid from
                // processing Return itself.
                Evt_radgrdDokumente_MouseDoubleClick(null, null);
                e.Handled = true;
            }
        }

        private void Evt_radgrdDokumente_SelectionChanged(object sender, SelectionChangeEventArgs e)
        {
            if (!VM.ShowGridView) return;

            var doc = radgrdDokumente.SelectedItem as DokumenteVM;
            // Raised also when the selection is cleared, then with null.
            DokumentSelected?.Invoke(doc);
        }

        private void Evt_RadTileViewItem_MouseDoubleClick(object sender, MouseButtonEventArgs e)
        {
            if (!VM.ShowTileView) return;

            // The tile's own DataContext is used, so the double-clicked tile is reported even if
            // it is not the selected one.
            var doc = ((FrameworkElement)sender).DataContext as DokumenteVM;
            if (doc != null)
                DokumentDoubleClicked?.Invoke(doc);
        }

        private void Evt_radtivDokumente_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            if (!VM.ShowTileView) return;

            if (e.Key == Key.Return)
            {
                // Unlike a double-click, Return on the tile view reports the selected tile.
                var doc = radtivDokumente.SelectedItem as DokumenteVM;
                if (doc != null)
                    DokumentDoubleClicked?.Invoke(doc);
            }
        }

        private void Evt_radtivDokumente_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!VM.ShowTileView) return;

            var doc = radtivDokumente.SelectedItem as DokumenteVM;
            // Raised also when the selection is cleared, then with null.
            DokumentSelected?.Invoke(doc);
        }

        private void Evt_txtSchlagworte_GotFocus(object sender, RoutedEventArgs e)
        {
            // Vorher eingetragene Schlagworte der Dokument-Schnelldatenmaske merken für den LostFocus-Event
            var txt = (TextBox)sender;
            _SchlagwortePrev = txt.Text;
        }

        private void Evt_txtSchlagworte_LostFocus(object sender, RoutedEventArgs e)
        {
            var txt = (TextBox)sender;
            // Unchanged text means nothing to save; string.Equals also treats two nulls as equal.
            if (string.Equals(txt.Text, _SchlagwortePrev)) return;

            // This only filters the case where one side is null and the other empty, so a change
            // from null to an empty string or back is not saved.
            if (!string.IsNullOrEmpty(txt.Text) || !string.IsNullOrEmpty(_SchlagwortePrev))
            {
                // Saves the whole document entity of the box's DataContext, with the logged-in
                // user and the OCR setting from CodexSSt, then notifies the host.
                var dok = (DokumenteVM)((FrameworkElement)sender).DataContext;
                DokumentDA.SaveDokument(dok.Dokument, CodexSSt.AngemeldeterUser,
                    dok.Dokument.IstNurTextDokument, CodexSSt.OCRTextErkennung);
                DokumentModified?.Invoke(dok);
            }
        }

        #endregion
    }
}
