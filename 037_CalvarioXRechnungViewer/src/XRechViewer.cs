/*
 * Displays an electronic invoice in a WPF control by passing the file to an XRechnungKonverter and
 * showing the HTML it produces in a WebView2. LoadDocument starts a conversion and shows a status
 * message with a progress bar. The converter reports back through its ProgressChanged and
 * Completed events. Both handlers act only when the event's file equals _currentDocument, so
 * events for an earlier file are ignored. CloseDocument asks the converter to stop and then waits,
 * pumping messages, until it is no longer busy.
 */
using Microsoft.Extensions.Logging;
using Microsoft.Extensions.Logging.Abstractions;
using System;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using Calvario.ERechnungKonverter;

namespace Calvario.XRechnungViewer
{
    /// <summary>
    /// Interaktionslogik für XRechnungViewer
    /// </summary>
    public partial class XRechViewer : UserControl
    {
        private readonly XRechnungKonverter _xRechnungKonverter;
        private ILogger _logger;
        /// <summary>
        /// Path most recently passed to LoadDocument; event handlers compare incoming file names
        /// against it with an ordinal, case-sensitive string.Equals.
        /// </summary>
        private string _currentDocument;
        public bool IsProgressVisible
        {
            get => progressBar.Visibility == Visibility.Visible;
            set => progressBar.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
        }

        /// <summary>
        /// Setting true shows the web view and hides the message border, and false does the
        /// reverse; IsMessageVisible mirrors this, so exactly one of the two is visible after
        /// either setter runs.
        /// </summary>
        public bool IsWebViewVisible
        {
            get => webView2.Visibility == Visibility.Visible;
            set
            {
                webView2.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
                messageBorder.Visibility = !value ? Visibility.Visible : Visibility.Collapsed;
            }
        }

        public bool IsMessageVisible
        {
            get => messageBorder.Visibility == Visibility.Visible;
            set
            {
                messageBorder.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
                webView2.Visibility = !value ? Visibility.Visible : Visibility.Collapsed;
            }
        }
        public XRechViewer()
        {
            InitializeComponent();
            try
            {
                // Assigned first so the catch block below has a logger to use; until SetLogger is
                // called, every log call goes to the null logger and is discarded.
                _logger = NullLogger.Instance;
                // Results and error reports are written to subfolders of the user's temp
                // directory.
                string path = Path.Combine(Path.GetTempPath(), "Dokumentenmanagement", "XRechnungViewer");
                KonverterSettings settings = new KonverterSettings()
                {
                    OutputFolder = Path.Combine(path, "Results"),
                    ReportFolder = Path.Combine(path, "ErrorReports")
                };
                _xRechnungKonverter = new XRechnungKonverter(_logger, settings);
                _xRechnungKonverter.Completed += XRechnungKonverter_Completed;
                _xRechnungKonverter.ProgressChanged += XRechnungKonverter_Progress;
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }
        /// <summary>
        /// Only changes the logger used by this control; the converter keeps the logger reference
        /// it was given in the constructor.
        /// </summary>
        public void SetLogger(ILogger logger)
        {
            _logger = logger;
        }

        public void LoadDocument(string filePath)
        {
            try
            {
                // Without a usable Java version the conversion is not started, and the control
                // only shows the message.
                if (!_xRechnungKonverter.CheckJavaVersion())
                {
                    ShowMessage("Um eRechnungen lesen zu können, muss mindestens Java 8 installiert sein.");
                    return;
                }
                // Set before CreateHTML so that events raised for this file pass the file-name
                // check in the handlers.
                _currentDocument = filePath;
                IsProgressVisible = true;
                ShowMessage("Lade Dokument...");
                // The outcome is delivered through the Completed event, not through a return
                // value.
                _xRechnungKonverter.CreateHTML(filePath);
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }

        public void CloseDocument()
        {
            try
            {
                IsProgressVisible = false;
                ShowMessage("Abbruch des Lade-Vorgangs...");
                _xRechnungKonverter.StopAnalyse();
                // A null IsBusy counts as not busy; DoEvents keeps the UI thread processing window
                // messages while this loop waits.
                while (_xRechnungKonverter.IsBusy.GetValueOrDefault())
                {
                    System.Windows.Forms.Application.DoEvents();
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ShowHTMLFile(string htmlFile)
        {
            IsWebViewVisible = true;
            webView2.Source = new Uri(htmlFile);
        }

        private void ShowMessage(string message)
        {
            IsMessageVisible = true;
            messageText.Text = message;
        }

        private void XRechnungKonverter_Progress(object sender, ProgressChangedEventArgs e)
        {
            try
            {
                // UserState is expected to carry the input file path; a non-string value makes the
                // cast throw, and the exception is logged.
                if (string.Equals((string)e.UserState, _currentDocument))
                {
                    progressBar.Value = e.ProgressPercentage;
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }

        private void XRechnungKonverter_Completed(object sender, KonverterResult e)
        {
            try
            {
                if (string.Equals(e.InputFile, _currentDocument))
                {
                    IsProgressVisible = false;
                    switch (e.ConvertResult)
                    {
                        case ConvertResult.Ok:
                            // Takes the first output ending in .html, ignoring case; if there is
                            // none, res is null, File.Exists returns false, and the "Lade
                            // Dokument..." message stays on screen.
                            var res = e.OutputFiles.FirstOrDefault(x => x.EndsWith(".html",StringComparison.OrdinalIgnoreCase)); 
                            if(File.Exists(res))
                            {
                                ShowHTMLFile(res);
                            }
                            break;
                        case ConvertResult.SchematronError:
                            ShowMessage("Die Rechnung kann nicht angezeigt werden, da sie nicht dem Schema entspricht.");
                            break;
                        case ConvertResult.Failed:
                            // ErrorException may be null, in which case only the fixed text is
                            // shown.
                            ShowMessage("Rechnung kann nicht angezeigt werden. " + e.ErrorException?.Message);
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.LogError(ex, MethodBase.GetCurrentMethod().Name);
            }
        }
    }
}
