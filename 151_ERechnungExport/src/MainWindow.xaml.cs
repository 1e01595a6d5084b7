#pragma warning disable CA1416 // validate Plattformkompatibilität

namespace ERechnungExport
{
    using Calvario.ERechnungKonverter;
    using ERechnungExport.Utils;
    using NLog;
    using Syncfusion.Windows.PdfViewer;
    using Syncfusion.Windows.Shared;
    using Syncfusion.UI.Xaml.Grid;
    using System;
    using System.Diagnostics;
    using System.IO;
    using System.Linq;
    using System.Reflection;
    using System.Windows;
    using System.Windows.Input;
    using Microsoft.Web.WebView2.Wpf;

    /// <summary>
    /// Interaction logic for MainWindow.xaml
    /// </summary>
    public partial class MainWindow
    {
        /// <summary>
        /// The logger
        /// </summary>
        private static readonly Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Gets or sets the <see cref="MainVM"/>.
        /// </summary>
        private MainVM mainVM;

        /// <summary>
        /// Set while the page textbox is updated from code, so CurrentPageTextbox_ValueChanged does
        /// not navigate the viewer back in response to its own update.
        /// </summary>
        private bool pageNrChangedByButtons;


        /// <summary>
        /// Initializes a new instance of the <see cref="MainWindow"/> class.
        /// </summary>
        public MainWindow()
        {
            try
            {
                Logger.Debug("MainWindow Ctor");
                this.InitializeComponent();
                this.pdfViewer.ZoomMode = ZoomMode.FitPage;
                // DataContext is normally assigned later, which Window_DataContextChanged handles;
                // this branch only runs if it is already set once InitializeComponent returns.
                if (this.DataContext != null)
                {
                    ((MainVM)this.DataContext).RefreshRechnungen += RefreshGrid;
                    // Applies the saved sort order once at startup; afterwards the view model
                    // triggers it through RefreshRechnungen.
                    this.RefreshGrid(this, new EventArgs());
                }

            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
                MessageBox.Show("Unerwarteter Fehler\n\n" + excep.ToString(), "ERechnungExport - Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Hand);
                // A window that failed to build is closed rather than shown half-initialized,
                // after the full exception text has been displayed.
                this.Close();
            }
        }



        /// <summary>
        /// Handles the ZoomIn_Click event of the zoom button.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void ZoomIn_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Steps of 10 percent are taken only while the result stays strictly below the
                // maximum, so a step that would land on or past the limit is skipped instead of
                // clamped.
                if (this.pdfViewer.ZoomPercentage + 10 < this.pdfViewer.MaximumZoomPercentage)
                {
                    this.pdfViewer.ZoomTo(this.pdfViewer.ZoomPercentage + 10);
                }
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the ZoomOut_Click event of the zoom button.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void ZoomOut_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Mirrors ZoomIn_Click: a step that would reach or pass the minimum is skipped.
                if (this.pdfViewer.ZoomPercentage - 10 > this.pdfViewer.MinimumZoomPercentage)
                {
                    this.pdfViewer.ZoomTo(this.pdfViewer.ZoomPercentage - 10);
                }
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the ZoomPage_Click event of the zoom button.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void ZoomPage_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.pdfViewer.ZoomMode = ZoomMode.FitPage;
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the ZoomWidth_Click event of the zoom button.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void ZoomWidth_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.pdfViewer.ZoomMode = ZoomMode.FitWidth;
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ZoomOriginal_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                // Leaves the fit modes before the explicit zoom, since pdfViewer_SizeChanged
                // re-applies a fit mode on every resize and would undo the 100 percent.
                this.pdfViewer.ZoomMode = ZoomMode.Default;
                this.pdfViewer.ZoomTo(100);
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the PageDown_Click event.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void PageDown_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.pdfViewer.GoToNextPage();
                // Refreshes the button states after navigating, so the buttons are disabled at the
                // first and last page.
                this.actualizePages();
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the PageUp_Click event.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void PageUp_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.pdfViewer.GoToPreviousPage();
                this.actualizePages();
            }

            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Actualizes the pages buttons and textboxes
        /// </summary>
        private void actualizePages()
        {
            try
            {
                // Each button is enabled only while the viewer can move in that direction.
                this.PageDownButton.IsEnabled = this.pdfViewer.CanGoToNextPage;
                this.PageUpButton.IsEnabled = this.pdfViewer.CanGoToPreviousPage;
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the CurrentPageIndexChanged event of the pdfViewer control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="args">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void pdfViewer_CurrentPageChanged(object sender, System.EventArgs args)
        {
            try
            {
                // The flag is set only around the textbox update, so the ValueChanged handler it
                // triggers ignores the new value.
                this.pageNrChangedByButtons = true;
                this.CurrentPageTextbox.Value = this.pdfViewer.CurrentPageIndex;
                this.pageNrChangedByButtons = false;
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }


        /// <summary>
        /// Handles the ValueChanged event of the CurrentPage control.
        /// </summary>
        /// <param name="d">The d.</param>
        /// <param name="e">The <see cref="DependencyPropertyChangedEventArgs" /> instance containing the event data.</param>
        private void CurrentPageTextbox_ValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            try
            {
                // Navigates only on user input, and only for a value from 1 to PageCount; null,
                // zero and out-of-range values are ignored.
                if ((!this.pageNrChangedByButtons) && (this.CurrentPageTextbox.Value != null) && (this.CurrentPageTextbox.Value > 0) && (this.CurrentPageTextbox.Value <= this.pdfViewer.PageCount))
                {
                    // The textbox and the viewer's index both count pages from 1, so page 3
                    // goes to index 3.
                    this.pdfViewer.GoToPageAtIndex((int)this.CurrentPageTextbox.Value);
                }
            }
            catch (Exception excep)
            {
                Logger.Error(excep, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the DocumentLoaded event of the pdfViewer control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="args">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void pdfViewer_DocumentLoaded(object sender, System.EventArgs args)
        {
            try
            {
                this.pdfViewer.ZoomMode = ZoomMode.FitPage;
                this.TextPageCount.Text = this.pdfViewer.PageCount.ToString();
                // MaxValue is changed under the same flag because changing it can clamp Value and
                // raise ValueChanged.
                this.pageNrChangedByButtons = true;
                this.CurrentPageTextbox.MaxValue = this.pdfViewer.PageCount;
                this.CurrentPageTextbox.Value = this.pdfViewer.CurrentPageIndex;
                this.pageNrChangedByButtons = false;
                this.actualizePages();
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        private void Window_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                // The viewer takes the dock panel's height minus the toolbar above it and 10 units
                // of spacing; for example 800 - 40 - 10 gives 750.
                this.pdfViewer.Height = this.DockPanelWithViewer.ActualHeight - this.PanelOverViewer.ActualHeight - 10;
                // The HTML view gets the same height so switching between PDF and HTML preview
                // keeps the layout.
                this.HTMLView.Height = this.pdfViewer.Height; 
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
}

        /// <summary>
        /// Handles the OnKeyDown event of the Window control.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Input.KeyEventArgs"/> instance containing the event data.</param>
        private void Window_OnKeyDown(object sender, KeyEventArgs e)
        {
            switch (e.Key)
            {
                case Key.Left:
                    // Handlers are called with null arguments because they use neither sender nor
                    // event args.
                    this.PageUp_Click(null, null);
                    break;
                case Key.Right:
                    this.PageDown_Click(null, null);
                    break;
            }
        }

        /// <summary>
        /// Handles the ScrollChanged event of the PdfDocumentView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="args">The <see cref="System.Windows.Controls.ScrollChangedEventArgs"/> instance containing the event data.</param>
        private void pdfViewer_ScrollChanged(object sender, System.Windows.Controls.ScrollChangedEventArgs args)
        {
            try
            {
                this.actualizePages();
            }
            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the Click event of the Cancel control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void Cancel_Click(object sender, RoutedEventArgs e)
        {
            try
            {
                this.Close();
            }

            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the SizeChanged event of the pdfViewer control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="SizeChangedEventArgs"/> instance containing the event data.</param>
        private void pdfViewer_SizeChanged(object sender, SizeChangedEventArgs e)
        {
            try
            {
                this.pdfViewer.Width = this.PanelOverViewer.ActualWidth;
                if (this.pdfViewer.ZoomMode == ZoomMode.Default)
                {
                    // Re-applies the current percentage so an explicit zoom stays the same after a
                    // resize.
                    this.pdfViewer.ZoomTo(this.pdfViewer.ZoomPercentage);
                }
                else
                {
                    // Assigning the mode to itself makes the viewer re-apply FitPage or FitWidth
                    // to the new size.
                    this.pdfViewer.ZoomMode = this.pdfViewer.ZoomMode;
                }
            }

            catch (Exception excep)
            {
                Logger.Error(excep, MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Handles the Closing event of the Window control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.ComponentModel.CancelEventArgs"/> instance containing the event data.</param>
        private void Window_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            if (this.DataContext is MainVM vm)
            {
                // Grid settings, including the sort order collected in
                // GridRechnungen_SortColumnsChanged, are saved before the window closes.
                vm.SaveGridSettings();
            }

            // Flushes pending log output; it comes last so nothing logged while saving settings is
            // lost.
            LogManager.Shutdown();
        }

        /// <summary>
        /// Handles the LoadHTML event for the view model.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="args">The argument containing the HTML/Xhtml file to load.</param>
        private void LoadHTMLFile(object sender, FileEventArgs args)
        {
            // A null or empty path clears the preview by loading a blank page instead of keeping
            // the previous invoice.
            if (string.IsNullOrEmpty(args.FilePath))
            {
                this.HTMLView.Source = new Uri("about:blank");
                 return;

            }
                // new Uri expects an absolute path; a relative path throws here, and nothing in
                // this handler catches it.
                this.HTMLView.Source = new Uri(args.FilePath);
        }

        /// <summary>
        /// Window the data context changed.
        /// Deshalb muss dies hier gemacht werden und kann nicht in Initcomponent passieren, weil Datacontext noch nicht geladen wird
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="DependencyPropertyChangedEventArgs"/> instance containing the event data.</param>
        private void Window_DataContextChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            // Each DataContext change adds another LoadHTML subscription; nothing here removes the
            // handler from a previous view model.
            this.mainVM = (MainVM)this.DataContext;
            this.mainVM.LoadHTML += this.LoadHTMLFile;
            this.mainVM.RefreshRechnungen -= this.RefreshGrid;
            this.mainVM.RefreshRechnungen += this.RefreshGrid;
            this.RefreshGrid(this, new EventArgs());
        }
        /// <summary>
        /// Handles the SelectionChanged event of the ListBox - start the application with the selected invoice
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Controls.SelectionChangedEventArgs"/> instance containing the event data.</param>
        private void ListBox_SelectionChanged(object sender, System.Windows.Controls.SelectionChangedEventArgs e)
        {
            if (e.AddedItems.Count > 0)
            {
                // The item text is used as a file name in the temp folder, and the shell opens it
                // with the program associated with its extension.
                Process.Start(Path.Combine(ZUGFerdKonverter.GetZugferdTempPath(), e.AddedItems[0].ToString()));
            }
        }

        /// <summary>
        /// Sort columns are saved as "ColumnName:Direction" strings, for example
        /// "Datum:Descending", and RefreshGrid reads them back.
        /// </summary>
        private void GridRechnungen_SortColumnsChanged(object sender, GridSortColumnsChangedEventArgs e)
        {
            ((MainVM)this.DataContext).RechnungenSortOrder.Clear();
            ((MainVM)this.DataContext).RechnungenSortOrder.AddRange(this.GridRechnungen.SortColumnDescriptions.Select(a => $"{a.ColumnName}:{a.SortDirection}"));
        }

        /// <summary>
        /// Rebuilds the grid's sort columns from the saved strings, with the first entry as the
        /// primary sort.
        /// </summary>
        private void RefreshGrid(object sender, EventArgs e)
        {
            try
            {
                this.GridRechnungen.SortColumnDescriptions.Clear();
                foreach (string sortdef in ((MainVM)this.DataContext).RechnungenSortOrder)
                {
                    SortColumnDescription sortinfo = new SortColumnDescription();
                    // Splits on every ':'; element 0 is the column name and element 1 the
                    // direction.
                    string[] keyvalue = sortdef.Split(':');
                    sortinfo.ColumnName = keyvalue[0];
                    // Only the first letter is checked: a value beginning with "D" sorts
                    // descending, and any other value sorts ascending.
                    if (keyvalue[1].StartsWith("D"))
                    {
                        sortinfo.SortDirection = System.ComponentModel.ListSortDirection.Descending;
                    }
                    else
                    {
                        sortinfo.SortDirection = System.ComponentModel.ListSortDirection.Ascending;
                    }

                    // An entry with no ':' leaves the split with a single element; reading
                    // keyvalue[1] then throws, and the empty catch drops that entry and any after
                    // it.
                    this.GridRechnungen.SortColumnDescriptions.Add(sortinfo);
                }
            }
            catch (Exception)
            {
            }
        }


        private void GridRechnungen_CellTapped(object sender, GridCellTappedEventArgs e)
        {
            // if tapped on attachments, don't do anything now
            if (e.RowColumnIndex.ColumnIndex != 0)
            {

                // Column 0 is left out, so clicking the attachments cell does not change the
                // previewed invoice.
                if (this.DataContext is MainVM vm)
                {
                    vm.SelectedInvoice = (Invoice)e.Record;
                }

            }
        }

        /// <summary>
        /// Keeps vm.SelectedInvoices in step with the grid selection by adding and removing the
        /// underlying Invoice of each changed row.
        /// </summary>
        private void GridRechnungen_SelectionChanged(object sender, GridSelectionChangedEventArgs e)
        {
            if (this.DataContext is MainVM vm)
            {
                foreach (var item in e.AddedItems)
                {
                    vm.SelectedInvoices.Add(((Invoice)((GridRowInfo)item).NodeEntry.Data));
                }
                foreach (var item in e.RemovedItems)
                {
                    vm.SelectedInvoices.Remove(((Invoice)((GridRowInfo)item).NodeEntry.Data));
                }
            }
        }

        private void Button_Click(object sender, RoutedEventArgs e)
        {
            // Makes the grid recalculate all auto-sized column widths on the next layout.
            this.GridRechnungen.GridColumnSizer.ResetAutoCalculationforAllColumns();
        }
    }
}
#pragma warning restore CA1416 // validate Plattformkompatibilität
