/*
 * Shows PDF documents in a window with a Syncfusion viewer that offers stepwise and fit-based
 * zoom, previous and next page buttons, arrow-key paging and a page-number box. The page box and
 * the viewer's current-page event are kept from triggering each other by a shared flag. Every
 * viewer handler logs its exceptions rather than letting them escape. A separate view model builds
 * a title for a project, fetches either its order documents or its delivery-note documents from a
 * document management service, and selects the first one. Selecting a document opens its file as
 * the stream exposed for binding, and the view model disposes whichever stream it replaces.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using MessageBox = System.Windows.Forms.MessageBox;
using System.Windows.Controls.Primitives;
using System.IO;
using Dokumentenmanagement.API;
using Syncfusion.Windows.PdfViewer;
using System.Reflection;
using System.ComponentModel;
using System.Collections.ObjectModel;
using System.Runtime.CompilerServices;

namespace ProfiBuchen
{
    public partial class BestellungLieferschein : System.Windows.Window
    {
        /// <summary>
        /// The viewer handlers catch exceptions and log them here, tagged with the current method's
        /// name, so a viewer error does not close the window.
        /// </summary>
        private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// True only while pdfViewer_CurrentPageChanged writes the viewer's page into
        /// CurrentPageTextbox, so that CurrentPageTextbox_ValueChanged does not navigate in
        /// response.
        /// </summary>
        private bool pageNrChangedByButtons = false;

        public BestellungLieferschein()
        {
            InitializeComponent();
            // The window starts in fit-page mode, and pdfViewer_DocumentLoaded sets the same mode
            // again for each document it loads.
            this.pdfViewer.ZoomMode = ZoomMode.FitPage;
        }

        private void ZoomIn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Zoom moves in steps of 10 percentage points, and only while the result stays
                // strictly below the maximum: with a maximum of 400, a zoom of 385 goes to 395,
                // but 390 stays at 390 because 400 is not below 400.
                if (pdfViewer.ZoomPercentage + 10 < pdfViewer.MaximumZoomPercentage)
                {
                    pdfViewer.ZoomTo(pdfViewer.ZoomPercentage + 10);
                }

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }

        }

        private void ZoomOut_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // This mirrors ZoomIn_Click with a strict lower bound: with a minimum of 10, a
                // zoom of 20 stays at 20 because 10 is not above 10.
                if (pdfViewer.ZoomPercentage - 10 > pdfViewer.MinimumZoomPercentage)
                {
                    pdfViewer.ZoomTo(pdfViewer.ZoomPercentage - 10);
                }


            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ZoomPage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                pdfViewer.ZoomMode = ZoomMode.FitPage;

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ZoomWidth_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                pdfViewer.ZoomMode = ZoomMode.FitWidth;

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ZoomOriginal_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Leaving the fit modes first means pdfViewer_SizeChanged keeps this 100 percent
                // on a later resize instead of reapplying a fit mode.
                pdfViewer.ZoomMode = ZoomMode.Default;
                pdfViewer.ZoomTo(100);
                

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void PageDown_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                pdfViewer.GoToNextPage();
                // After moving to another page, the page count and the enabled state of the page
                // buttons are refreshed.
                actualizePages();

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void PageUp_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                pdfViewer.GoToPreviousPage();
                actualizePages();
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Shows the total page count and enables the next and previous buttons from the viewer's
        /// own CanGoToNextPage and CanGoToPreviousPage. It is called after button or key paging,
        /// after each document load, and on every scroll.
        /// </summary>
        private void actualizePages()
        {
            try
            {
                PageCountLabel.Text = pdfViewer.PageCount.ToString();

                PageDownButton.IsEnabled = pdfViewer.CanGoToNextPage;
                PageUpButton.IsEnabled = pdfViewer.CanGoToPreviousPage;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }

        }

        private void pdfViewer_CurrentPageChanged(object sender, EventArgs args)
        {
            try
            {
                // The flag is raised around the assignment so that the ValueChanged handler of the
                // text box sees the change as coming from the viewer and does not call
                // GoToPageAtIndex again. It is then cleared, so that typed values navigate again.
                this.pageNrChangedByButtons = true;
                this.CurrentPageTextbox.Value = pdfViewer.CurrentPageIndex;
                this.pageNrChangedByButtons = false;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void CurrentPageTextbox_ValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            try
            {
                // Only values entered by the user navigate the viewer.
                if (!this.pageNrChangedByButtons)
                {
                    // A null value, a value of zero or below, or a viewer with no pages is
                    // ignored.
                    if (this.CurrentPageTextbox.Value != null &&
                       this.CurrentPageTextbox.Value > 0 && this.pdfViewer.PageCount > 0)
                    {
                        // The text box and GoToPageAtIndex both count pages from 1.
                        this.pdfViewer.GoToPageAtIndex((int)this.CurrentPageTextbox.Value.Value);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void pdfViewer_DocumentLoaded(object sender, EventArgs args)
        {
            try
            {
                // Each newly loaded document starts at fit page, and the page label and buttons
                // are updated for its page count.
                pdfViewer.ZoomMode = ZoomMode.FitPage;

                actualizePages();
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void Window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                // The viewer fills the dock panel below the panel above it, less a 10-pixel
                // margin: a dock panel of 800 with a top panel of 60 gives a viewer height of 730.
                this.pdfViewer.Height = this.DockPanelWithViewer.ActualHeight - this.PanelOverViewer.ActualHeight - 10;

            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }

        }

        private void Window_OnKeyDown(object sender, System.Windows.Input.KeyEventArgs e)
        {
            // Left pages back and Right pages forward, by calling the click handlers with null
            // sender and arguments, which they do not use. Every other key is left unhandled.
            switch (e.Key)
            {
                case Key.Left:
                    PageUp_Click(null, null);
                    break;

                case Key.Right:
                    PageDown_Click(null, null);
                    break;
            }

        }

        private void pdfViewer_ScrollChanged(object sender, ScrollChangedEventArgs args)
        {
            try
            {
                // Scrolling can bring another page into view, so the page controls are refreshed.
                actualizePages();
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);

            }
        }

        private void pdfViewer_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                // The viewer width follows the width of the panel above it.
                this.pdfViewer.Width = this.PanelOverViewer.ActualWidth;
                // After a resize, Default mode zooms to its current percentage again, while a fit
                // mode is assigned its current value once more.
                if (this.pdfViewer.ZoomMode == ZoomMode.Default)
                {
                    pdfViewer.ZoomTo(pdfViewer.ZoomPercentage);
                }
                else
                {
                    pdfViewer.ZoomMode = pdfViewer.ZoomMode;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void Schließen_Click(object sender, RoutedEventArgs e)
        {
            // Only this handler closes the window and has no exception handling of its own.
            this.Close();
        }
    }

    /// <summary>
    /// Loads one project's documents of one category into Dokumente and keeps AktuellesDokument and
    /// DocumentStream in step: setting AktuellesDokument opens that document's file as
    /// DocumentStream.
    /// </summary>
    internal class BestellungLieferscheinVM : INotifyPropertyChanged
    {
        private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// These three fields are set once in the constructor and read by LoadDokumente and
        /// ShowArchivPDF.
        /// </summary>
        private IDatabaseFunction DbFunction;
        private IDokumentenmanagement DokuMan;
        private string ProjektNr;

        public BestellungLieferscheinVM(IDatabaseFunction dbFunc, IDokumentenmanagement dokuMan, string projektNr, bool Bestellung)
        {
            DbFunction = dbFunc;
            DokuMan = dokuMan;
            ProjektNr = projektNr;
            // The project's search term is fetched from the database only to build the window
            // title.
            var Suchbegriff = DbFunction.GetProjektSuchbegriff(projektNr);
            string s = "";
            if (Bestellung == true)
            {
                s = "Bestellungen";
            }
            else
            {
                s = "Lieferscheine";
            }
            // For projektNr "123" with search term "Halle" and Bestellung true, the title is
            // "Bestellungen für  123 - Halle", with two spaces after "für".
            Title = s + " für  " + ProjektNr + " - " + Suchbegriff;
            // The collection must exist before LoadDokumente runs, because that method calls Clear
            // and Add on it.
            Dokumente = new ObservableCollection<ProjektDokument>();
            LoadDokumente(Bestellung);
        }

        private string _title;
        public string Title
        {
            get { return _title; }
            set { _title = value; OnPropertyChanged("Title"); }
        }

        private Stream _documentStream;
        public Stream DocumentStream
        {
            get { return _documentStream; }
            set
            {
                // The new stream is announced first, and only then is the old one disposed, unless
                // the same instance was assigned again. Assigning null also disposes the previous
                // stream.
                var previous = _documentStream;
                _documentStream = value;
                OnPropertyChanged("DocumentStream");
                if (previous != null && !ReferenceEquals(previous, value))
                {
                    previous.Dispose();
                }
            }
        }

        private ProjektDokument _aktDokument;
        public ProjektDokument AktuellesDokument
        {
            get { return _aktDokument; }
            // The file is loaded before the AktuellesDokument change is raised, so the
            // DocumentStream notification fires first.
            set { _aktDokument = value; ShowArchivPDF(); OnPropertyChanged("AktuellesDokument"); }
        }

        private ObservableCollection<ProjektDokument> _dokumente;
        public ObservableCollection<ProjektDokument> Dokumente
        {
            get { return _dokumente; }
            set { _dokumente = value; OnPropertyChanged("Dokumente"); }
        }

        private void ShowArchivPDF()
        {
            // With no document selected, or a document without an archive GUID, an empty
            // MemoryStream replaces the current stream, which disposes the old one through the
            // DocumentStream setter.
            if (AktuellesDokument != null && AktuellesDokument.ArchivDMSGUID != null)
            {
                var filename = DokuMan.GetDokumentDatei(AktuellesDokument.ArchivDMSGUID);
                if (!string.IsNullOrEmpty(filename))
                {
                    // The file is opened read-only while allowing other readers. The handle stays
                    // open until the next DocumentStream assignment disposes it.
                    DocumentStream = new FileStream(filename, FileMode.Open, FileAccess.Read, FileShare.Read);

                }
                else
                {
                    // When no file name comes back, an empty stream replaces the previous document
                    // before the user sees the service's LastError, or a generic not-found message
                    // if LastError is null.
                    DocumentStream = new MemoryStream();
                    if (DokuMan.LastError != null)
                    {
                        MessageBox.Show(DokuMan.LastError);
                    }
                    else
                    {
                        MessageBox.Show("Dokument nicht gefunden");
                    }

                }
            }
            else
            {
                DocumentStream = new MemoryStream();
            }

        }

        private void LoadDokumente(bool Bestellung)
        {
            // The list is emptied before it is filled, so a repeated load does not add duplicates.
            Dokumente.Clear();

            var filter = new DokumentSuchFilter();
            // The project number gets a "P" prefix as the order key: ProjektNr "123" searches for
            // "P123".
            filter.AuftragKey = "P" + ProjektNr;
            filter.AuftragKeySuchen = true;
            filter.FirmenNr = 1;
            filter.FirmenNrSuchen = true;
            // The Bestellung flag picks one of two category codes, and the same flag chose the
            // word used in the title.
            if (Bestellung == true)
            {
                filter.KategorieCodexID = "I07";
            }
            else
            {
                filter.KategorieCodexID = "I04";
            }
            filter.KategorieCodexIDSuchen = true;
            var result = DokuMan.GetDokumente(filter, false, true);
            foreach (var doc in result)
            {
                // A document with no creation date is listed with DateTime.MinValue rather than
                // being skipped.
                Dokumente.Add(new ProjektDokument(doc.ErstelltAm == null ? DateTime.MinValue : doc.ErstelltAm.Value, doc.ErstelltDurch, doc.DokumentGUID));
            }

            // The first result becomes AktuellesDokument, which opens its file at once. With no
            // results, AktuellesDokument stays null and DocumentStream is never assigned.
            if (Dokumente.Count > 0)
            {
                AktuellesDokument = Dokumente[0];
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// Callers in this class pass the property name explicitly. An exception thrown by a
        /// subscriber is logged and not rethrown, so a setter still completes.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            try
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }

        }
    }
}
