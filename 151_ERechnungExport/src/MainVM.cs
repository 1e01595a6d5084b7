/*
 * Drives a window that lists archived invoices from the document-management service, previews one
 * and exports selected ones to a folder. The constructor reads stored settings, builds the
 * XRechnung and ZUGFeRD converters and defaults the date range to the current month. Actualize
 * fills Invoices for that range. Setting SelectedInvoice runs ShowInvoice, which opens a PDF
 * directly or starts an XML conversion; the conversion's Completed handler raises LoadHTML with
 * the resulting HTML file. Export moves the fetched files of SelectedInvoices into FolderPath.
 * DocumentStream is shared by the preview paths and is replaced with a new stream on each change.
 */
using Calvario.Configuration.Contract;
using Calvario.ERechnungKonverter;
using Dokumentenmanagement.API;
using ERechnungExport.Utils;
using Microsoft.Extensions.Logging;
using MvvmDialogs;
using NLog.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace ERechnungExport
{
    class MainVM : INotifyPropertyChanged
    {
        IDialogService DialogService;
        #region PropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Raises PropertyChanged for the calling member's name unless a name is passed. An
        /// exception thrown by a subscriber is logged here instead of reaching the property setter.
        /// </summary>
        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            try
            {
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }
        #endregion PropertyChanged

        #region Commands
        /// <summary>
        /// All three commands can always execute, because their predicates return true, and each
        /// forwards to the private method of the same purpose.
        /// </summary>
        public RelayCommand ChooseFolderCommand { get; set; }
        public RelayCommand ActualizeCommand { get; set; }
        public RelayCommand ExportCommand { get; set; }
        #endregion Commands

        #region Imports
        /// <summary>
        /// These are set only in the constructor. VelvelorSettings is written with UserInFirma
        /// scope for the export path, and VelvelorSettingsGlobal with UserInMandant scope for the
        /// grid sort order.
        /// </summary>
        public IDatabaseFunction DbFunction { get; }
        public int VelvelorUserID { get; }
        public int FirmenNr { get; }
        public IniDateien IniSettings { get; }
        public ISettings VelvelorSettings { get; }
        public ISettings VelvelorSettingsGlobal { get; }
        public IDokumentenmanagement DokuMan { get; }
        #endregion Imports

        #region Properties 
        /// <summary>
        /// Both converters are created once in the constructor with the same settings. Both report
        /// through Konverter_Completed and Konverter_Progress, which tell them apart by sender
        /// type.
        /// </summary>
        private XRechnungKonverter xRechnungKonverter;
        private ZUGFerdKonverter zugferdKonverter;

        /// <summary>
        /// Fixed at construction. It selects the window title, the category codes queried in
        /// Actualize and the settings key for the export path.
        /// </summary>
        private bool Ausgangsrechnungen;

        /// <summary>
        /// Raises no change notification, since Ausgangsrechnungen does not change after
        /// construction.
        /// </summary>
        public string AppName
        {
            get
            {
                if (Ausgangsrechnungen)
                    return "Ausgangsrechnungen exportieren";
                return "Eingangsrechnungen exportieren";
            }
        }

        /// <summary>
        /// Column entries restored from the stored setting split on '|'. SaveGridSettings writes
        /// them back in the same form.
        /// </summary>
        private List<String> _rechnungenSortOrder;
        public List<String> RechnungenSortOrder
        {
            get { return _rechnungenSortOrder; }
            set
            {
                _rechnungenSortOrder = value;
                OnPropertyChanged("RechnungenSortOrder");
            }
        }

        /// <summary>
        /// Preview source for PDFs. ShowInvoice closes the previous stream before replacing it, so
        /// a FileStream opened on a temporary file is released when the selection changes.
        /// </summary>
        private Stream _documentStream;
        public Stream DocumentStream
        {
            get { return _documentStream; }
            set
            {
                _documentStream = value;
                OnPropertyChanged("DocumentStream");
            }
        }

        private Stream _htmlStream;
        public Stream HtmlStream
        {
            get { return _htmlStream; }
            set
            {
                _htmlStream = value;
                OnPropertyChanged("HtmlStream");
            }
        }

        private string _htmlUri;
        public string HTMLUri
        {
            get { return _htmlUri; }
            set
            {
                _htmlUri = value;
                OnPropertyChanged("HTMLUri");
            }
        }

        /// <summary>
        /// Export target. An empty value means no folder has been chosen, and Export rejects that
        /// before touching any file.
        /// </summary>
        private string folder = "";
        public string FolderPath
        {
            get { return folder; }
            set
            {
                folder = value;
                OnPropertyChanged("FolderPath");
            }
        }

        private DateTime _dateFrom;
        public DateTime DateFrom
        {
            get { return _dateFrom; }
            set
            {
                _dateFrom = value;
                OnPropertyChanged("DateFrom");
            }
        }

        /// <summary>
        /// Only the date part matters: Actualize extends it to 23:59:59 so the last day is
        /// included.
        /// </summary>
        private DateTime _dateTo;
        public DateTime DateTo
        {
            get { return _dateTo; }
            set
            {
                _dateTo = value;
                OnPropertyChanged("DateTo");
            }
        }

        /// <summary>
        /// Actualize clears and refills this instance rather than assigning a new collection, so
        /// bindings to it stay attached.
        /// </summary>
        private ObservableCollection<Invoice> _invoices = new ObservableCollection<Invoice>();
        public ObservableCollection<Invoice> Invoices
        {
            get { return _invoices; }
            set
            {
                _invoices = value;
                OnPropertyChanged("Invoices");
            }
        }

        /// <summary>
        /// Builds a new BitmapImage from the embedded pack resource on every read.
        /// </summary>
        public ImageSource AppIcon
        {
            get
            {
                return new BitmapImage(new Uri("pack://application:,,,/ERechnungExport;component/Resources/AppIcon.png"));
            }
        }

        /// <summary>
        /// The set Export iterates. Nothing in this class adds to it; Export only reads it.
        /// </summary>
        private ObservableCollection<Invoice> _selinvoices = new ObservableCollection<Invoice>();
        public ObservableCollection<Invoice> SelectedInvoices
        {
            get { return _selinvoices; }
            set
            {
                _selinvoices = value;
                OnPropertyChanged("SelectedInvoices");
            }
        }

        private Invoice _selectedInvoice;
        public Invoice SelectedInvoice
        {
            get { return _selectedInvoice; }
            set
            {
                // The equality check keeps a repeated selection from reloading the document.
                // ShowInvoice runs before the notification, so the preview state is already reset
                // when listeners react.
                if (_selectedInvoice != value)
                {
                    _selectedInvoice = value;
                    ShowInvoice();
                    OnPropertyChanged("SelectedInvoice");
                }
            }
        }

        /// <summary>
        /// File names of attachments embedded in a ZUGFeRD PDF, other than the invoice XML.
        /// ShowInvoice clears the list for each selection and replaces it for recognised
        /// e-invoices.
        /// </summary>
        private List<String> _zugferdAttachments = new List<String>();
        public List<String> ZugferdAttachments
        {
            get { return _zugferdAttachments; }
            set
            {
                _zugferdAttachments = value;
                OnPropertyChanged("ZugferdAttachments");
            }
        }

        private bool _showHtml;
        public bool ShowHtml
        {
            get { return _showHtml; }
            set
            {
                _showHtml = value;
                OnPropertyChanged("ShowHtml");
            }
        }

        /// <summary>
        /// True while an XML conversion runs. ShowInvoice sets it, and Konverter_Completed clears
        /// it first thing.
        /// </summary>
        private bool _showProgress;
        public bool ShowProgress
        {
            get { return _showProgress; }
            set
            {
                _showProgress = value;
                OnPropertyChanged("ShowProgress");
            }
        }

        /// <summary>
        /// Taken directly from the converters' ProgressPercentage, so its range is whatever they
        /// report.
        /// </summary>
        private double _progressProz;
        public double ProgressProzent
        {
            get { return _progressProz; }
            set
            {
                _progressProz = value;
                OnPropertyChanged("ProgressProzent");
            }
        }

        #endregion Properties

        /// <summary>
        /// Everything runs inside one try block. A failure shows a message box, and every step
        /// after the failing one is skipped, such as creating the converters or setting the dates.
        /// </summary>
        public MainVM(IDatabaseFunction dbFunction, int velvelorUserID, int firmenNr, IniDateien iniSettings, ISettings velvelorSettings, ISettings velvelorSettingsGlobal, IDokumentenmanagement dokuMan, IDialogService dialogService, bool ausgangsrechnungen)
        {
            try
            {
                DbFunction = dbFunction;
                VelvelorUserID = velvelorUserID;
                FirmenNr = firmenNr;
                IniSettings = iniSettings;
                DokuMan = dokuMan;
                DialogService = dialogService;
                VelvelorSettings = velvelorSettings;
                VelvelorSettingsGlobal = velvelorSettingsGlobal;
                Ausgangsrechnungen = ausgangsrechnungen;

                ActualizeCommand = new RelayCommand(o =>
                {
                    Actualize();
                }, o => true);

                ChooseFolderCommand = new RelayCommand(o =>
                {
                    ChooseFolder();
                }, o => true);

                ExportCommand = new RelayCommand(o =>
                {
                    Export();
                }, o => true);

                // The list is created even when the setting is missing, so SaveGridSettings can
                // always join it. A stored value "A|B" yields two entries.
                RechnungenSortOrder = new List<string>();
                string sortOrderrech;
                VelvelorSettingsGlobal.TryReadSetting("ERechExport_Rechnungen_Sortierung", out sortOrderrech);
                if (!string.IsNullOrEmpty(sortOrderrech))
                {
                    foreach (string col in sortOrderrech.Split('|'))
                    {
                        RechnungenSortOrder.Add(col);
                    }
                }

                // The settings key depends on the invoice direction. A missing value leaves path
                // null, which becomes an empty FolderPath.
                String path;
                if (Ausgangsrechnungen)
                    VelvelorSettings.TryReadSetting("ERechExport_ExportPfad_Ausgangsrech", out path);
                else
                    VelvelorSettings.TryReadSetting("ERechExport_ExportPfad_Eingangsrech", out path);

                FolderPath = path ?? "";

                // tempFolder is the user's temp path plus a Dokumentenmanagement subfolder.
                // TrimEnd prevents a doubled backslash when appending.
                var logger = new NLogLoggerFactory().CreateLogger(this.GetType().ToString());
                var tempFolder = Path.GetTempPath().TrimEnd('\\') + @"\Dokumentenmanagement";
                KonverterSettings konverterSettings = new KonverterSettings()
                {
                    OutputFolder = Path.Combine(FolderPath, Path.Combine(tempFolder, "ERechnungExport")),
                    ReportFolder = Path.Combine(FolderPath, Path.Combine(tempFolder, "ERechnungExport", "Fehlerberichte"))
                };
                xRechnungKonverter = new XRechnungKonverter(logger, konverterSettings);
                xRechnungKonverter.Completed += Konverter_Completed;
                xRechnungKonverter.ProgressChanged += Konverter_Progress;

                zugferdKonverter = new ZUGFerdKonverter(logger, konverterSettings);
                zugferdKonverter.Completed += Konverter_Completed;
                zugferdKonverter.ProgressChanged += Konverter_Progress;

                // Starts with an empty stream rather than null before any invoice is selected.
                DocumentStream = new MemoryStream();

                // Defaults the range to the whole current month. In a leap-year February,
                // DaysInMonth returns 29, giving the 1st to the 29th.
                int days = DateTime.DaysInMonth(DateTime.Now.Year, DateTime.Now.Month);
                DateFrom = new DateTime(DateTime.Now.Year, DateTime.Now.Month, 1);
                DateTo = new DateTime(DateTime.Now.Year, DateTime.Now.Month, days);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "MainVM", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Resets the preview state and stops any running XML conversion, then loads the selected
        /// invoice. A PDF is opened as DocumentStream after a ZUGFeRD check. An XML file goes to
        /// the XRechnung converter, whose result arrives later in Konverter_Completed. Errors are
        /// only logged.
        /// </summary>
        private void ShowInvoice()
        {
            try
            {
                // Closing releases the file handle of a FileStream opened for the previous PDF.
                if (DocumentStream != null)
                    DocumentStream.Close();
                DocumentStream = new MemoryStream();

                ShowHtml = false;
                ZugferdAttachments.Clear();

                // StopAnalyse only asks the converter to stop. The loop keeps the UI message pump
                // running until IsBusy turns false, so the next conversion does not start while
                // the old one runs.
                if (xRechnungKonverter.IsBusy == true)
                    xRechnungKonverter.StopAnalyse();
                while (xRechnungKonverter.IsBusy == true)
                {
                    System.Windows.Forms.Application.DoEvents();
                }

                if (SelectedInvoice != null)
                {
                    if (!string.IsNullOrEmpty(SelectedInvoice.ArchivDMSGuid))
                    {
                        // Fetches the archived document to a local file and remembers its path. An
                        // empty result means the fetch failed; DokuMan.LastError is shown if set,
                        // otherwise a generic not-found message.
                        string fileName = DokuMan.GetDokumentDatei(SelectedInvoice.ArchivDMSGuid);
                        SelectedInvoice.TempFileName = fileName;

                        if (!string.IsNullOrEmpty(fileName))
                        {
                            // The extension decides the viewer: PDFs are shown directly and XML
                            // files are converted to HTML. Any other extension leaves the empty
                            // stream set at the top.
                            if (Path.GetExtension(fileName).ToLower() == ".pdf")
                            {
                                ShowHtml = false;
                                var isValidEinvoice = false;
                                // Only ZUGFeRD1, ZUGFeRD2, ZUGFeRD21 and Factur_X count as
                                // e-invoices whose attachments are listed. ZUGFeRD05 gets a
                                // notice, and any other result shows the PDF without attachments.
                                switch (zugferdKonverter.CheckPDFForZUGFeRD(fileName))
                                {
                                    case EInvoiceValues.ERechnungFormat.ZUGFeRD1:
                                    case EInvoiceValues.ERechnungFormat.ZUGFeRD2:
                                    case EInvoiceValues.ERechnungFormat.Factur_X:
                                    case EInvoiceValues.ERechnungFormat.ZUGFeRD21:
                                        isValidEinvoice = true; 
                                        break;
                                    case EInvoiceValues.ERechnungFormat.ZUGFeRD05:
                                        System.Windows.Forms.MessageBox.Show("Die Rechnung ist ein veraltetes Format von ZUGFeRD und kann daher nur als PDF eigelesen werden.", "Rechnung anzeigen",
                                            System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                                        break;
                                }
                                if (isValidEinvoice)
                                    ZugferdAttachments = zugferdKonverter.ExtractattachmentsWithoutInvoiceXml(fileName);
                                // FileMode.Open keeps the file open until the next selection
                                // closes this stream.
                                DocumentStream = new FileStream(fileName, FileMode.Open);
                            }
                            else if (Path.GetExtension(fileName).ToLower() == ".xml")
                            {
                                // The HTML view and progress bar are switched on now. The
                                // conversion result and the hiding of the progress bar come
                                // through Konverter_Completed.
                                ShowHtml = true;
                                ShowProgress = true;
                                xRechnungKonverter.KonvertierenStart(fileName);
                            }
                        }
                        else
                        {
                            DocumentStream = new MemoryStream();
                            if (DokuMan.LastError != null)
                                System.Windows.Forms.MessageBox.Show(DokuMan.LastError);
                            else
                                System.Windows.Forms.MessageBox.Show("Dokument nicht gefunden");
                        }
                    }
                    else
                        DocumentStream = new MemoryStream();
                }
                else
                    DocumentStream = new MemoryStream();
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Runs for progress from both converters.
        /// </summary>
        private void Konverter_Progress(object sender, ProgressChangedEventArgs e)
        {
            ProgressProzent = e.ProgressPercentage;
        }

        /// <summary>
        /// Handles completion from either converter. It picks a label by sender type for message
        /// captions, reopens a ZUGFeRD input file as the preview, and for XRechnung raises LoadHTML
        /// with the first .html output.
        /// </summary>
        private void Konverter_Completed(object sender, KonverterResult e)
        {
            ShowProgress = false;

            try
            {
                var xrechnung = sender is XRechnungKonverter;
                var zugferd = sender is ZUGFerdKonverter;
                var rechnungsart = xrechnung ? "XRechnung" : (zugferd ? "ZUGFeRD-Rechnung" : "ERechnung");
                // For a ZUGFeRD result, the input PDF becomes the preview again.
                if (zugferd && File.Exists(e.InputFile))
                {
                    DocumentStream = new FileStream(e.InputFile, FileMode.Open);
                }
                // Results not listed in this switch produce no message.
                switch (e.ConvertResult)
                {
                    // Error is handled like Ok, so an HTML file from a run reporting Error is
                    // still shown if it exists. File.Exists returns false for a null path, which
                    // covers the case of no .html output.
                    case ConvertResult.Ok:
                    case ConvertResult.Error:
                        if (xrechnung)
                        {
                            var htmlFile = e.OutputFiles.FirstOrDefault(x => x.EndsWith(".html", StringComparison.OrdinalIgnoreCase));
                            if (File.Exists(htmlFile))
                            {
                                LoadHTML?.Invoke(sender, new FileEventArgs(htmlFile));
                            }
                        }
                        break;
                    case ConvertResult.InvalidSchema:
                        // The message text differs between XRechnung and the other converter.
                        System.Windows.Forms.MessageBox.Show(xrechnung ? "Die Rechnung kann nicht angezeigt werden, da sie nicht dem Schema entspricht."
                                        : "Die Werte der Rechnung können nicht ausgelesen werden, da sie nicht dem Schema entspricht.",
                                        rechnungsart + " anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        break;
                    case ConvertResult.XmlInbedded:
                        // ErrorException may be null, in which case only the fixed text is shown.
                        System.Windows.Forms.MessageBox.Show("Rechnung kann nicht angezeigt werden. " + e.ErrorException?.Message,
                                        rechnungsart + " anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        Logger.Error(e.ErrorException, "Rechnung kann nicht angezeigt werden. " + e.ErrorException?.Message);
                        break;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Queries the company's documents for the chosen category and date range, replaces
        /// Invoices with one row per document, then raises RefreshRechnungen. An exception is only
        /// logged, leaving the list as far as it was filled.
        /// </summary>
        private void Actualize()
        {
            try
            {
                DokumentSuchFilter filter = new DokumentSuchFilter();
                filter.FirmenNr = FirmenNr;
                filter.FirmenNrSuchen = true;
                // Incoming and outgoing invoices use different category codes. For outgoing ones,
                // a second query with I06 is appended to the first result further down.
                if (Ausgangsrechnungen)
                {
                    filter.KategorieCodexID = "I05";
                }
                else
                {
                    filter.KategorieCodexID = "I65";
                }
                filter.KategorieCodexIDSuchen = true;
                filter.ErstelltAmVon = DateFrom;
                filter.ErstelltAmVonSuchen = true;
                // The upper bound becomes the end of the last day: a DateTo at midnight of the
                // 31st turns into 23:59:59 of the 31st.
                filter.ErstelltAmBis = new DateTime(DateTo.Year, DateTo.Month, DateTo.Day, 23, 59, 59);
                filter.ErstelltAmBisSuchen = true;

                List<Dokument> docs = DokuMan.GetDokumente(filter, false, true);

                if (Ausgangsrechnungen)
                {
                    filter.KategorieCodexID = "I06";
                    List<Dokument> gs_docs = DokuMan.GetDokumente(filter, false, true);
                    docs.AddRange(gs_docs);
                }

                // Clearing the selection first runs ShowInvoice with null, which closes the open
                // preview stream before the rows are replaced.
                SelectedInvoice = null;

                Invoices.Clear();
                foreach (var d in docs)
                {
                    // Each row looks up the address name with a separate database call, so the
                    // number of calls grows with the number of documents.
                    Invoices.Add(new Invoice()
                    {
                        ErstelltAm = d.ErstelltAm.Value,
                        AdressNr = d.AdresseKey,
                        AdressName = DbFunction.FindAdressNameByNr(d.AdresseKey),
                        ArchivDMSGuid = d.DokumentGUID,
                        Bezeichnung = d.Bezeichnung,
                        ErstelltDurch = d.ErstelltDurch,
                        AuftragsNr = d.AuftragKey,
                        FileName = d.Filename,
                        Schlagwort = d.Schlagworte
                    });
                }

                RefreshRechnungen?.Invoke(this, new EventArgs());
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Validates the target folder and the selection, optionally empties the folder, then moves
        /// each selected invoice's fetched file into it under a sanitized, non-colliding name. An
        /// exception stops the remaining invoices, is logged and shown; files already moved stay in
        /// the folder.
        /// </summary>
        private void Export()
        {
            try
            {
                if (string.IsNullOrEmpty(FolderPath))
                {
                    System.Windows.Forms.MessageBox.Show("Bitte wählen Sie einen Ausgabeordner.", "Rechnungen exportieren",
                                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                    return;
                }
                if (!Directory.Exists(FolderPath))
                {
                    System.Windows.Forms.MessageBox.Show("Bitte wählen Sie einen gültigen Ausgabeordner.", "Rechnungen exportieren",
                                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                    return;
                }
                if (SelectedInvoices.Count() == 0)
                {
                    System.Windows.Forms.MessageBox.Show("Bitte wählen Sie Rechnungen zum Exportieren aus.", "Rechnungen exportieren",
                                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                    return;
                }
                // Only top-level files are counted and deleted. Declining keeps them, and later
                // name clashes are resolved by GetUniqueFilename.
                if (Directory.GetFiles(FolderPath).Count() > 0)
                {
                    if (System.Windows.Forms.MessageBox.Show("Der Ausgabeordner enthält bereits Dateien. Sollen diese gelöscht werden?",
                                            "Rechnungen exportieren", System.Windows.Forms.MessageBoxButtons.YesNo,
                                            System.Windows.Forms.MessageBoxIcon.Question) == System.Windows.Forms.DialogResult.Yes)
                    {
                        foreach (var file in Directory.GetFiles(FolderPath))
                        {
                            File.Delete(file);
                        }
                    }
                }
                foreach (var invoice in SelectedInvoices)
                {
                    // Invoices without an archive key are skipped, and the success message is
                    // still shown.
                    if (!string.IsNullOrEmpty(invoice.ArchivDMSGuid))
                    {
                        // The file is fetched again rather than reusing TempFileName. File.Move
                        // then removes it from its temporary location.
                        string fileName = DokuMan.GetDokumentDatei(invoice.ArchivDMSGuid);
                        // Replaces every invalid file-name or path character with '_', so
                        // "A/B:C.pdf" becomes "A_B_C.pdf". The sanitized name is written back to
                        // the invoice.
                        string invalidChars = new string(Path.GetInvalidFileNameChars()) + new string(Path.GetInvalidPathChars());
                        Regex invalidRegStr = new Regex(string.Format("[{0}]", Regex.Escape(invalidChars)));
                        invoice.FileName = invalidRegStr.Replace(invoice.FileName, "_");
                        var destFile = GetUniqueFilename(Path.Combine(FolderPath, invoice.FileName));
                        File.Move(fileName, destFile);
                    }
                }
                System.Windows.Forms.MessageBox.Show("Die Rechnungen wurden erfolgreich exportiert.", "Rechnungen exportieren",
                                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodInfo.GetCurrentMethod().Name);
                System.Windows.Forms.MessageBox.Show("Beim Exportieren der Rechnungen traten Probleme auf. " + ex.Message, "Rechnungen exportieren",
                                                    System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Returns path if no file exists there. Otherwise it appends " 1", " 2" and so on before
        /// the extension until a free name is found: with "Rechnung.pdf" and "Rechnung 1.pdf"
        /// present, the result is "Rechnung 2.pdf".
        /// </summary>
        private string GetUniqueFilename(string path)
        {
            if (!File.Exists(path))
                return path;

            var dir = Path.GetDirectoryName(path);
            var name = Path.GetFileNameWithoutExtension(path);
            var ext = Path.GetExtension(path);
            var i = 1;
            string newPath;
            do
            {
                newPath = Path.Combine(dir, String.Format("{0} {1}{2}", name, i, ext));
                i++;
            } while (File.Exists(newPath));
            return newPath;
        }

        /// <summary>
        /// The path is stored only when the dialog is confirmed. Cancelling keeps the current
        /// FolderPath and setting.
        /// </summary>
        private void ChooseFolder()
        {
            System.Windows.Forms.FolderBrowserDialog fbd = new System.Windows.Forms.FolderBrowserDialog();
            if (fbd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                FolderPath = fbd.SelectedPath;
                if (Ausgangsrechnungen)
                    VelvelorSettings.WriteSetting("ERechExport_ExportPfad_Ausgangsrech", FolderPath, UserScope.UserInFirma);
                else
                    VelvelorSettings.WriteSetting("ERechExport_ExportPfad_eingangsrech", FolderPath, UserScope.UserInFirma);
            }
        }

        /// <summary>
        /// Persists the sort order in the '|'-joined form the constructor splits. An empty list is
        /// stored as an empty string.
        /// </summary>
        public void SaveGridSettings()
        {
            VelvelorSettingsGlobal.WriteSetting("ERechExport_Rechnungen_Sortierung", string.Join("|", RechnungenSortOrder.Select(x => x.ToString()).ToArray()), UserScope.UserInMandant);
        }

        /// <summary>
        /// Static NLog logger used by all error handlers here. The constructor's separate
        /// Microsoft.Extensions.Logging logger is handed only to the converters.
        /// </summary>
        private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        /// <summary>
        /// Carries the HTML file path produced by the XRechnung converter.
        /// </summary>
        public event EventHandler<FileEventArgs> LoadHTML;

        /// <summary>
        /// Raised after Actualize has refilled Invoices.
        /// </summary>
        public event EventHandler RefreshRechnungen;
    }
}
