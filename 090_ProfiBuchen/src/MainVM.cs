/*
 * Runs the window for incoming supplier invoices. It lists the invoice PDFs in a chosen folder,
 * plus XML invoices when ERechPaket is set, reads values out of the selected file, and books,
 * saves or forwards it. Plain PDFs go to a BackgroundWorker that corrects and parses them, marks
 * the found values in the PDF and fills the bound properties. XML files, and PDFs with embedded
 * XML, go to two converter objects whose Completed event fills the same properties. Per-invoice
 * state lives in sidecar files in a subfolder (a JSON info file, a .dt timestamp file and
 * converter outputs), and LoadFiles reconciles and prunes them on every reload. Many setters set
 * other properties in turn, so the order of assignments matters; booking itself is handed to
 * VerbuchenClass.main together with this object.
 */
using Aspose.Pdf;
using Aspose.Pdf.Facades;
using Aspose.Pdf.Text;
using Calvario.Configuration.Contract;
using Calvario.ERechnungKonverter;
using Calvario.SplitButton;
using Dokumentenmanagement.API;
using Entities;
using Microsoft.Extensions.Logging;
using NLog;
using NLog.Extensions.Logging;
using Newtonsoft.Json;
using ProfiBuchen.Settings;
using ProfiBuchen.Utils;
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using System.Windows.Media;
using SuchMasken.Classes;

namespace ProfiBuchen
{
    internal class MainVM : INotifyPropertyChanged
    {
        #region Variables
        /// <summary>
        /// Shared NLog logger; every catch block in the class logs through it with the name of the
        /// current method.
        /// </summary>
        private static readonly Logger Logger = LogManager.GetCurrentClassLogger();
        /// <summary>
        /// Runs AnalyzerDoWork off the UI thread for plain PDFs. It is created once in the
        /// constructor and is started again by ShowInvoice for each newly selected invoice.
        /// </summary>
        private BackgroundWorker bckgrndAnalyzer;
        /// <summary>
        /// Set by AnalyzerDoWork when the worker finishes while a cancellation is pending.
        /// </summary>
        AutoResetEvent _bckgrndCancelEvent = new AutoResetEvent(false);

        /// <summary>
        /// Aspose document of the PDF under analysis. Search creates it; CreateMarkup draws on it
        /// through the editor below, and SaveDocumentStream serialises the result for the viewer.
        /// </summary>
        private Document document;
        private PdfContentEditor editor;

        /// <summary>
        /// Loaded from Settings.json in the constructor and completed by FillWithDefaults. It
        /// supplies the date format of the formatted date properties, the parser settings and the
        /// fallback for direct booking in check mode.
        /// </summary>
        private ProfiBuchen.Settings.Settings ProfiBuchenSettings;
        private PDFEditorHelper PDFEditorHelper;
        private MailImportHelper MailImportHelper;
        private MvvmDialogs.IDialogService DialogService;
        private OutlookHelper OutlookHelper;
        /// <summary>
        /// Converter for XML invoices. Both converters report into Konverter_Completed and
        /// Konverter_Progress, and their output and report folders follow FolderPath.
        /// </summary>
        private XRechnungKonverter xRechnungKonverter;
        private ZUGFerdKonverter zugferdKonverter;
        /// <summary>
        /// Reads the standard XML that the converters leave in the info subfolder, so that a cached
        /// result can be shown without converting again.
        /// </summary>
        private InvoiceStandardXMLParser invoiceXMLParser;
        #endregion

        #region Constructor
        /// <summary>
        /// Wires the dependencies, fills the lookup lists from the database and the settings, and
        /// creates the commands, the analyzer worker and both converters. Any exception is shown in
        /// a message box and logged, and the object then stays partly initialised. Assigning
        /// FolderPath already runs LoadFiles while the converters are still null, which is why the
        /// FolderPath setter checks them for null.
        /// </summary>
        public MainVM(IDatabaseFunction dbFunction, int velvelorUserID, IniDateien iniSettings, ISettings opSettings, ISettings opSettingsGlobal, bool rechnungsPrüfung, VerbuchenClass verbuchenClass, IDokumentenmanagement dokuMan, PDFEditorHelper pdfHelper, MailImportHelper mailImportHelper, MvvmDialogs.IDialogService dialogService, OutlookHelper outlookHelper, bool rechnungsÜbersicht, bool eRechPaket)
        {
            try
            {
                this.DbFunction = dbFunction;
                this.VelvelorUserID = velvelorUserID;
                this.IniSettings = iniSettings;
                this.OpSettings = opSettings;
                this.OpSettingsGlobal = opSettingsGlobal;
                this.VerbuchenClass = verbuchenClass;
                this.DokuMan = dokuMan;
                this.PDFEditorHelper = pdfHelper;
                this.MailImportHelper = mailImportHelper;
                this.DialogService = dialogService;
                this.OutlookHelper = outlookHelper;

                // The mail import is the first item and the Outlook folder selection the second.
                // OpenMailImportToolAsync relies on this order when it switches the button to the
                // item at index 1.
                var mailImportButtonItems = new List<SplitButtonItem>() { new SplitButtonItem() { Caption = "Mail-Import", Action = async () => { await this.OpenMailImportToolAsync(); } }, new SplitButtonItem() { Caption = "Outlook-Ordner wählen", Action = this.SelectOutlookFolder } };
                this.MailImportSplitButtonVM = new SplitButtonViewModel(mailImportButtonItems);

                // Key 0 with an empty name is the "no clerk" entry: ForwardOk treats 0 as nothing
                // selected, and ClearFields resets SachbearbeiterNummer to it.
                this.Sachbearbeiters.Add(0, "");
                foreach (var user in this.DbFunction.GetAllUser())
                {
                    // Names are shown with the last word first; see FormatName.
                    var username = this.FormatName(user.Value);
                    this.Sachbearbeiters.Add(user.Key, username);
                }
                this.Rechnungsprüfung = rechnungsPrüfung;
                this.Rechnungsübersicht = rechnungsÜbersicht;
                this.ERechPaket = eRechPaket;
                // Only booking, forwarding and check-booking have real can-execute conditions;
                // every other command is always enabled.
                this.ChooseFolderCommand = new RelayCommand(o => { this.ChooseFolder(); }, o => { return true; });
                this.ActualizeFolderCommand = new RelayCommand(o => { this.LoadFiles(); }, o => { return true; });
                this.LieferantSuchenCommand = new RelayCommand(o => { this.LieferantSuchen(); }, o => { return true; });
                this.SplitCommand = new RelayCommand(o => { this.Splitt(); }, o => { return true; });
                this.VerbuchenCommand = new RelayCommand(o => { this.Verbuchen(); }, o => { return this.VerbuchenOk; });
                this.ForwardCommand = new RelayCommand(o => { this.Forward(); }, o => { return this.ForwardOk; });
                this.OpenPDFCommand = new RelayCommand(o => { this.OpenPDFInEditor(); }, o => { return true; });
                this.DeleteFileCommand = new RelayCommand(o => { this.DeleteFile(); }, o => { return true; });
                this.RechnungsPrüfungBuchenCommand = new RelayCommand(o => { this.VerbuchenRechnungsPrüfung(); }, o => { return this.VerbuchenRechnungsPrüfungOk; });
                this.bckgrndAnalyzer = new BackgroundWorker();
                this.bckgrndAnalyzer.DoWork += this.AnalyzerDoWork;
                this.bckgrndAnalyzer.RunWorkerCompleted += this.AnalyzerCompleted;
                this.bckgrndAnalyzer.ProgressChanged += this.AnalyzerProgress;
                this.bckgrndAnalyzer.WorkerSupportsCancellation = true;
                this.bckgrndAnalyzer.WorkerReportsProgress = true;

                // A flag is on only for the exact text "1"; a missing setting or any other value
                // means off. The forwarding flag comes from the global settings, the two display
                // options from the user settings.
                this.OpSettingsGlobal.TryReadSetting("ProfiBuchen_Weiterleiten", out string val_weiterl);
                if (val_weiterl == "1")
                    this.ProfibuchenWeiterleitenFunktion = true;
                else
                    this.ProfibuchenWeiterleitenFunktion = false;
                this.OpSettings.TryReadSetting("ProfiBuchen_SachbearbeiterAnzeigen", out string val_sachanz);
                if (val_sachanz == "1")
                    this.ProfibuchenSachbearbeiterAnzeigen = true;
                else
                    this.ProfibuchenSachbearbeiterAnzeigen = false;
                this.OpSettings.TryReadSetting("ProfiBuchen_NurMeineRechnungenFiltern", out string val_nurmeine);
                if (val_nurmeine == "1")
                    this.ProfibuchenNurMeineRechnungenFiltern = true;
                else
                    this.ProfibuchenNurMeineRechnungenFiltern = false;


                // The sort order is stored as column names separated by pipes, and
                // SaveGridSettings writes it back in the same form.
                this.UngebuchteRechnungenSortOrder = new List<string>();
                this.OpSettingsGlobal.TryReadSetting("ProfiBuchen_UngebuchteRechnungen_Sortierung", out string val_urs);
                if (!string.IsNullOrEmpty(val_urs))
                {
                    foreach (string tmp in val_urs.Split('|'))
                    {
                        this.UngebuchteRechnungenSortOrder.Add(tmp);
                    }
                }

                // There are four width slots, one per column. A part that does not parse as a
                // double leaves its slot at 0 but still moves the index on, so the positions stay
                // aligned: "120|x|80" gives 120, 0, 80, 0.
                this.UngebuchteRechnungenColumnWidth = new List<double>() { 0, 0, 0, 0 };
                this.OpSettingsGlobal.TryReadSetting("ProfiBuchen_UngebuchteRechnungen_Breiten", out string val_urb);
                if (!string.IsNullOrEmpty(val_urb))
                {
                    int count = 0;
                    foreach (string tmp in val_urb.Split('|'))
                    {
                        if (double.TryParse(tmp, out double wert))
                        {
                            this.UngebuchteRechnungenColumnWidth[count] = wert;

                        }
                        count++;
                    }
                }

                // DefaultStatus is what ClearFields puts into Status outside check mode; a missing
                // setting becomes an empty string.
                this.OpSettings.TryReadSetting("LieferantenRechnung_WorkflowStatusVordefiniert", out string val_wso);
                this.DefaultStatus = val_wso ?? "";
                this.OpSettings.TryReadSetting("LieferantenRechnung_DokumenteAuswahlPfad", out string val_fpa);
                // A missing or non-existent folder only produces a hint. The value is still
                // assigned below, so the list stays empty until ChooseFolder sets a valid path.
                if (string.IsNullOrEmpty(val_fpa) || !Directory.Exists(val_fpa))
                {
                    System.Windows.Forms.MessageBox.Show(String.Format("Bitte wählen sie einen Pfad für die Rechnungen aus."), "Eingangsrechnungen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                }
                // This assignment runs the FolderPath setter and with it LoadFiles. The converters
                // do not exist yet, so their settings are built from the folder just below.
                this.FolderPath = val_fpa ?? "";

                var factory = new NLogLoggerFactory();
                Microsoft.Extensions.Logging.ILogger logger = factory.CreateLogger(this.GetType().ToString());
                // Converter output goes into the info subfolder and schema reports into the error
                // subfolder of the invoice folder. For a folder X this gives X\ProfiBuchen and
                // X\Fehlerberichte.
                var settings = new KonverterSettings()
                {
                    OutputFolder = Path.Combine(this.FolderPath, InfoSubFolder),
                    ReportFolder = Path.Combine(this.FolderPath, ErrorSubFolder)
                };
                this.invoiceXMLParser = new InvoiceStandardXMLParser(logger);
                this.xRechnungKonverter = new XRechnungKonverter(logger, settings);
                // Both converters share the same two handlers; Konverter_Completed tells them
                // apart by the type of the sender.
                this.xRechnungKonverter.Completed += this.Konverter_Completed;
                this.xRechnungKonverter.ProgressChanged += this.Konverter_Progress;
                this.zugferdKonverter = new ZUGFerdKonverter(logger, settings);
                this.zugferdKonverter.Completed += this.Konverter_Completed;
                this.zugferdKonverter.ProgressChanged += this.Konverter_Progress;

                // The empty first entry lets the combo box show no selection. "Rechnung" is
                // preselected until ClearFields or an analysis overwrites it.
                this.ArtenDerBuchung.Add("");
                this.ArtenDerBuchung.Add("Rechnung");
                this.ArtenDerBuchung.Add("Gutschrift");
                this.ArtDerBuchung = "Rechnung";
                // Both dictionaries map the same display text, "key and number - name", to
                // different values. Konten maps it to the bare account number; KontoKontoNummern
                // maps it to booking key plus number, the form the Konto setter looks up. Key 9
                // with number 3400 gives "93400 - …", mapped to "3400" and to "93400".
                this.Konten.Add("", "");
                this.KontoKontoNummern.Add("", "");
                this.kontoKonten = this.DbFunction.GetAllKonten(false);
                // Display texts must be unique, because Dictionary.Add throws on a duplicate key
                // and the constructor's catch then ends the setup with a message box.
                foreach (var konto in this.kontoKonten)
                {
                    this.Konten.Add(string.Format("{0}{1} - {2}", konto.Buchungsschlüssel, konto.KontoNr, konto.Bezeichnung), konto.KontoNr);
                    this.KontoKontoNummern.Add(string.Format("{0}{1} - {2}", konto.Buchungsschlüssel, konto.KontoNr, konto.Bezeichnung), konto.Buchungsschlüssel + konto.KontoNr);
                }

                // The same two maps for discount accounts, built from the list that GetAllKonten
                // returns for true.
                this.SkontoKonten.Add("", "");
                this.SkontoKontoNummern.Add("", "");
                this.skontoKonten = this.DbFunction.GetAllKonten(true);
                foreach (var konto in this.skontoKonten)
                {
                    this.SkontoKonten.Add(string.Format("{0}{1} - {2}", konto.Buchungsschlüssel, konto.KontoNr, konto.Bezeichnung), konto.KontoNr);
                    this.SkontoKontoNummern.Add(string.Format("{0}{1} - {2}", konto.Buchungsschlüssel, konto.KontoNr, konto.Bezeichnung), konto.Buchungsschlüssel + konto.KontoNr);
                }

                // An empty entry comes first, then the payment types from the configuration ini.
                // The LieferantNr setter keeps a supplier's payment type only if it appears in
                // this list.
                this.Zahlungsarten.Add("");
                this.Zahlungsarten.AddRange(this.IniSettings.GetKonfigIniZahlungsarten().Select(x=>x.Value));

                // A fixed status list; check mode starts every new invoice at "ungeprüft".
                this.Statusse.Add("");
                this.Statusse.Add("ungeprüft");
                this.Statusse.Add("geprüft");
                this.Statusse.Add("abgelehnt");
                this.Statusse.Add("teilgezahlt");
                this.Statusse.Add("bezahlt");

                // The flag is also kept in VerbuchenNachkaLastValue. SaveOpIniSettings stores that
                // copy, which holds the value active at the last booking or forwarding, not the
                // current checkbox state.
                this.VerbuchenNachka = this.IniSettings.GetOpIniNachkalkulation(this.DbFunction.DbNo);
                this.VerbuchenNachkaLastValue = this.VerbuchenNachka;
                // A fresh Settings object is the fallback when Settings.json is absent from the
                // working directory; FillWithDefaults then completes whichever object is used.
                this.ProfiBuchenSettings = new ProfiBuchen.Settings.Settings();
                if (System.IO.File.Exists("Settings.json"))
                {
                    using (StreamReader sr = new StreamReader("Settings.json"))
                    {
                        this.ProfiBuchenSettings = JsonConvert.DeserializeObject<ProfiBuchen.Settings.Settings>(sr.ReadToEnd());
                    }
                }
                this.ProfiBuchenSettings.FillWithDefaults();

                // A global "1" or "0" decides directly. Any other value, including none, takes the
                // default from Settings.json and writes it back as "1" or "0", so later starts
                // read the global setting.
                if (this.Rechnungsprüfung)
                {
                    this.OpSettingsGlobal.TryReadSetting("RechnungPrüfung_NachkaDirektVerbuchen", out string val_rpdv);
                    switch (val_rpdv)
                    {
                        case "1":
                            this.RechPrüfDirektVerbuchenControlsVisible = true;
                            break;
                        case "0":
                            this.RechPrüfDirektVerbuchenControlsVisible = false;
                            break;
                        default:
                            this.RechPrüfDirektVerbuchenControlsVisible = this.ProfiBuchenSettings.RechnungsPruefungsSettings.DirektVerbuchenNachka;
                            this.OpSettingsGlobal.WriteSetting("RechnungPrüfung_NachkaDirektVerbuchen", this.RechPrüfDirektVerbuchenControlsVisible ? "1" : "0", UserScope.DiskLocalMachineOnly);
                            break;
                    }
                }
                else
                {
                    this.RechPrüfDirektVerbuchenControlsVisible = false;
                }

                // ClearFields creates Nachkabeträge and SplitBeträge, which the Betrag, Mwst and
                // Konto setters and the analysis write into, so it has to run before any invoice
                // is shown.
                this.ClearFields();
                if (this.Rechnungsprüfung)
                {
                    // Only check mode shows already booked invoices, loaded for the current user.
                    this.LoadGebuchteRechnungen();
                }
                // The license is set here, before Search opens any Aspose document.
                new Aspose.Pdf.License().SetLicense(AsposeLicenseHelper.GetSecureLicenseFromStream());

                // A failed Java check only shows a message; the converters stay in place.
                if (this.ERechPaket)
                {
                    if (!this.xRechnungKonverter.CheckJavaVersion())
                    {
                        System.Windows.Forms.MessageBox.Show("Um eRechnungen lesen zu können, muss mindestens Java 11 installiert sein.", "eRechnungen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    }
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message, "MainVM", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        #endregion

        #region Imports
        public IDatabaseFunction DbFunction { get; }
        public int VelvelorUserID { get; }
        public IniDateien IniSettings { get; }
        public ISettings OpSettings { get; }
        public ISettings OpSettingsGlobal { get; }
        public VerbuchenClass VerbuchenClass { get; }
        public IDokumentenmanagement DokuMan { get; }
        #endregion

        #region Commands
        public RelayCommand ChooseFolderCommand { get; set; }
        public RelayCommand ActualizeFolderCommand { get; set; }
        public RelayCommand LieferantSuchenCommand { get; set; }
        public RelayCommand SplitCommand { get; set; }
        public RelayCommand VerbuchenCommand { get; set; }
        public RelayCommand ForwardCommand { get; set; }
        public RelayCommand OpenPDFCommand { get; set; }
        public RelayCommand DeleteFileCommand { get; set; }
        public event EventHandler RefreshUngebuchteRechnungen;
        public event EventHandler<FileEventArgs> LoadHTML;

        /// <summary>
        /// Gets or sets the command for booking a checked invoice.
        /// </summary>
        /// <value>The booking command of the invoice check.</value>
        public RelayCommand RechnungsPrüfungBuchenCommand { get; set; }
        #endregion    

        #region Properties
        #region General
        public string AppName
        {
            get
            {
                // Overview mode takes priority over check mode: with Rechnungsübersicht set, the
                // e-invoice title is shown whatever Rechnungsprüfung says.
                if (!this.Rechnungsübersicht)
                {
                    if (!this.Rechnungsprüfung)
                    {
                        return "Profi Buchen";
                    }
                    else
                    {
                        return "Profi Rechnungsprüfung";
                    }
                }
                else
                {
                    return "E-Rechnungpaket";
                }
            }
        }

        public bool Rechnungsprüfung { get; }
        public bool Rechnungsübersicht { get; }
        public bool ERechPaket { get; }

        public string VerbuchenCommandText
        {
            get
            {
                // In overview mode the same command saves instead of booking, and its caption
                // follows.
                if (!this.Rechnungsübersicht)
                    return "Verbuchen";
                else
                    return "Speichern";
            }
        }

        public bool ProfibuchenWeiterleitenFunktion { get; }
        public bool ProfibuchenSachbearbeiterAnzeigen { get; }
        public bool ProfibuchenNurMeineRechnungenFiltern { get; }
        private string DefaultStatus { get; }
        public bool ShowGebuchteRechnungen
        {
            get { return this._showGebuchteRechnungen; }
            set
            {
                // Switching between the booked and unbooked lists closes the shown document and
                // drops both selections. Setting InvoiceFile to null clears InvoiceFileName, which
                // runs ShowInvoice with no name and clears the form. Setting GebuchteRechnung to
                // null clears the form again and gives the viewer an empty stream.
                if (this._showGebuchteRechnungen != value)
                {
                    if (this.DocumentStream != null)
                    {
                        this.DocumentStream.Close();
                    }
                    this.DocumentStream = new MemoryStream();
                    this.GebuchteRechnung = null;
                    this.InvoiceFile = null;
                }
                this._showGebuchteRechnungen = value;
                this.OnPropertyChanged();
            }
        }
        #endregion
        #endregion

        #region BackgroundWorkers
        #region Analyzer
        /// <summary>
        /// Starts the asynchrone progressing of the document
        /// </summary>
        private async void ShowInvoice()
        {
            // Called whenever the selected file or the recognizer level changes. It resets the
            // form, stops all running work and then routes the file by type: XML files to the
            // XRechnung converter or its cached HTML, PDFs with embedded XML (only with
            // ERechPaket) to the ZUGFeRD converter or its cached XML, plain PDFs in overview mode
            // straight to the viewer, and every other PDF to the background analyzer.
            this.ClearFields();
            this.ShowResolutionMessage = false;
            this.ShowHtml = false;
            try
            {
                if (this.InvoiceFileName != null)
                {
                    var fileName = Path.Combine(this.FolderPath, this.InvoiceFileName);

                    // Running work is cancelled here and waited for below, so results of the
                    // previous file never mix with the new one.
                    if (this.bckgrndAnalyzer.IsBusy)
                    {
                        this.bckgrndAnalyzer.CancelAsync();
                        this.bckgrndAnalyzer.Dispose();
                    }
                    if (this.xRechnungKonverter.IsBusy == true)
                    {
                        this.xRechnungKonverter.StopAnalyse();
                    }
                    if (this.zugferdKonverter.IsBusy == true)
                    {
                        this.zugferdKonverter.StopAnalyse();
                    }
                    if (!this.Rechnungsprüfung)
                    {
                        this.DMSBezeichnung = "Eingangsrechnung";
                    }
                    // Application.DoEvents keeps messages flowing while the loops wait for IsBusy
                    // to drop, so the UI stays responsive and posted callbacks can run.
                    while (this.bckgrndAnalyzer.IsBusy)
                    {
                        Application.DoEvents();
                    }
                    while (this.xRechnungKonverter.IsBusy == true)
                    {
                        Application.DoEvents();
                    }
                    while (this.zugferdKonverter.IsBusy == true)
                    {
                        Application.DoEvents();
                    }
                    // A file removed since the last reload only produces a message; the form stays
                    // cleared.
                    if (!File.Exists(fileName))
                    {
                        System.Windows.Forms.MessageBox.Show("Diese Rechnung existiert nicht mehr. Bitte aktualisieren Sie die Liste der Rechnungen.", "Rechnung anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    }
                    else if (Path.GetExtension(fileName).ToUpper() == ".XML")
                    {
                        // ToUpper makes the extension check case-insensitive, so ".xml" and ".Xml"
                        // both count. The format is set to XRechnung up front, and
                        // Konverter_Completed may change it later.
                        this.ShowHtml = true;
                        this.RechnungFormat = EInvoiceValues.ERechnungFormat.XRechnung;
                        string htmlName = this.GetHTMLFileNameFromFileName(fileName);
                        var htmlBuildDate = DateTime.MinValue;
                        if (File.Exists(htmlName))
                        {
                            htmlBuildDate = File.GetLastWriteTime(htmlName);
                        }
                        // The cached HTML is reused only if it is newer than the XML. A missing
                        // HTML counts as DateTime.MinValue, so the first view always converts, and
                        // an XML written at 10:00 with HTML from 09:00 is converted again.
                        if (htmlBuildDate <= File.GetLastWriteTime(fileName))
                        {
                            this.ShowProgress = true;
                            this.xRechnungKonverter.KonvertierenStart(fileName);
                        }
                        else
                        {
                            // Cached path: the view shows the existing HTML, the values come from
                            // the cached standard XML, and the stored info-file values are applied
                            // on top.
                            this.LoadHTML?.Invoke(this, new FileEventArgs(this.GetHTMLFileNameFromFileName(fileName)));
                            var values = this.invoiceXMLParser.ReadInvoiceStandardXML(this.GetStandardXMLFileNameFromFileName(fileName));
                            this.ShowERechnungValues(values);
                            this.ShowERechnungInfoValues();
                        }
                    }
                    else
                    {
                        var useZUGFeRD = false;
                        if (this.ERechPaket)
                        {
                            // PDFs are checked for embedded XML only with ERechPaket. The result
                            // stays in RechnungFormat, where the format flags and OpenPDFInEditor
                            // read it. The old ZUGFeRD version only gets a notice and then takes
                            // the plain-PDF paths below.
                            this.RechnungFormat = this.zugferdKonverter.CheckPDFForZUGFeRD(fileName);
                            switch (this.RechnungFormat)
                            {
                                case EInvoiceValues.ERechnungFormat.ZUGFeRD:
                                case EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung:
                                    useZUGFeRD = true;
                                    break;
                                case EInvoiceValues.ERechnungFormat.ZUGFeRD_alteVersion:
                                    System.Windows.Forms.MessageBox.Show("Die Rechnung ist ein veraltetes Format von ZUGFeRD und kann daher nur als PDF eigelesen werden.", "Rechnung anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                                    break;
                            }
                        }
                        if (useZUGFeRD)
                        {                           
                            string xmlName = this.GetStandardXMLFileNameFromFileName(fileName);
                            var xmlBuildDate = DateTime.MinValue;
                            if (File.Exists(xmlName))
                            {
                                xmlBuildDate = File.GetLastWriteTime(xmlName);
                            }
                            // The same freshness rule as for XML, but comparing the cached
                            // standard XML with the PDF.
                            if (xmlBuildDate <= File.GetLastWriteTime(fileName))
                            {
                                this.ShowProgress = true;
                                this.zugferdKonverter.KonvertierenStart(fileName);
                            }
                            else
                            {                              
                                // Cached embedded-XML path: the PDF itself goes to the viewer, the
                                // values come from the cached XML, and the file's other embedded
                                // attachments are added.
                                this.DocumentStream = new FileStream(Path.Combine(this.FolderPath, this.InvoiceFileName), FileMode.Open);  
                                
                                var values = this.invoiceXMLParser.ReadInvoiceStandardXML(this.GetStandardXMLFileNameFromFileName(fileName));
                                // Anhänge hinzufügen
                                values.ZUGFeRDAttachments = this.zugferdKonverter.ExtractattachmentsWithoutInvoiceXml(fileName);

                                this.ShowERechnungValues(values);
                                this.ShowERechnungInfoValues();
                            }
                        }
                        else if (this.Rechnungsübersicht)
                        {
                            // Overview mode shows plain PDFs without analysis and marks them as
                            // not being e-invoices, which makes FormatNoErechnung true.
                            this.DocumentStream = new FileStream(Path.Combine(this.FolderPath, this.InvoiceFileName), FileMode.Open);
                            this.RechnungFormat = EInvoiceValues.ERechnungFormat.None;
                        }
                        else
                        {
                            // A plain PDF in booking or check mode gets the full analysis on the
                            // worker, with the full path as argument.
                            this.bckgrndAnalyzer.RunWorkerAsync(fileName);
                        }
                    }
                }
                else
                {
                    // A null name, meaning the selection was cleared, only resets the form.
                    this.ClearFields();
                }
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Rechnung kann nicht angezeigt werden. " + ex.Message, "Rechnung anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void ShowERechnungValues(EInvoiceValues val)
        {
            try
            {
                // Fills the form from e-invoice values. Fields with content get the colour for
                // precision 100, and empty ones stay white. A null value object leaves the form as
                // ClearFields left it.
                if (val != null)
                {
                    this.ArtDerBuchung = val.Rechnungsart.ToString();
                    // E-invoice values carry no precision of their own, so the stored
                    // _adbClrPrecision is used; ClearFields does not reset it.
                    this.ArtDerBuchungColor = this.SetBackgroundByPrecision(this._adbClrPrecision);
                    this.RechnungsNr = val.RechnungsNr;
                    if (!string.IsNullOrEmpty(val.RechnungsNr))
                    {
                        this.RechnungsNrColor = this.SetBackgroundByPrecision(100);
                    }
                    else
                    {
                        this.RechnungsNrColor = Brushes.White;
                    }
                    this.Betrag = val.Rechnungsbetrag;
                    if (val.Rechnungsbetrag > 0)
                    {
                        this.BetragColor = this.SetBackgroundByPrecision(100);
                    }
                    else
                    {
                        this.BetragColor = Brushes.White;
                    }
                    this.Mwst = val.Mwst;
                    if (val.Mwst > 0)
                    {
                        this.MwstColor = this.SetBackgroundByPrecision(100);
                    }
                    else
                    {
                        this.MwstColor = Brushes.White;
                    }
                    this.Belegdatum = val.Rechnungsdatum;
                    // DateTime.MinValue marks "no date", so only a real date turns the field
                    // green.
                    if (val.Rechnungsdatum > DateTime.MinValue)
                    {
                        this.BelegdatumColor = this.SetBackgroundByPrecision(100);
                    }
                    else
                    {
                        this.BelegdatumColor = Brushes.White;
                    }
                    this.KundenNr = val.EigenKundenNr;
                    if (!string.IsNullOrEmpty(val.EigenKundenNr))
                    {
                        this.KundenNrColor = this.SetBackgroundByPrecision(100);
                    }
                    else
                    {
                        this.KundenNrColor = Brushes.White;
                    }
                    this.Zahlungsbedingungen = val.Zahlungsbedingungen;

                    try
                    {
                        // The supplier lookup tries three keys in turn, each only if the previous
                        // ones found nothing: own customer number, then VAT id, then mail address.
                        // A supplier is taken only when exactly one distinct number results.
                        var lieferanten = new List<string>();
                        var isbetter = false;
                        if (!string.IsNullOrEmpty(this.KundenNr))
                        {
                            lieferanten = this.DbFunction.FindLieferantenByKundenNr(this.KundenNr);
                        }
                        // isbetter records that the customer number alone did not give exactly one
                        // hit, so any supplier taken below comes with a hint to check it. Two hits
                        // for the same supplier still set it: the distinct count is 1, the
                        // supplier is taken and the hint is shown.
                        if (lieferanten.Count != 1)
                        {
                            isbetter = true;
                        }
                        if (lieferanten.Count == 0 && !string.IsNullOrEmpty(val.LieferantUStID))
                        {
                            lieferanten.AddRange(this.DbFunction.FindLieferantenByUStId(val.LieferantUStID));
                        }
                        if (lieferanten.Count == 0 && !string.IsNullOrEmpty(val.LieferantMail))
                        {
                            lieferanten.AddRange(this.DbFunction.FindLieferantenByMail(val.LieferantMail));
                        }
                        // Example: the customer number finds nothing and the VAT id finds "123".
                        // The hint appears, and LieferantNr becomes "0000123" through the padding
                        // in its setter.
                        if (lieferanten.Distinct().Count() == 1)
                        {
                            if (isbetter)
                            {
                                System.Windows.Forms.MessageBox.Show("Der Lieferant konnte nicht eindeutig ermittelt werden. Es wird Ihnen ein Lieferant vorgeschlagen, bitte überprüfen Sie den Vorschlag!\r\nWenn Sie bei den Lieferantenstammdaten die Kundennummer der jeweiligen Lieferanten erfassen, ist in den meisten Fällen eine sichere Erkennung möglich.", "Lieferant auslesen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information);
                            }
                            this.LieferantNr = lieferanten[0];
                        }
                    }
                    catch (Exception ex)
                    {
                        // A failed lookup only leaves the supplier empty; the other values stay
                        // filled.
                        Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
                    }

                    this.ProjektNr = val.ProjektNr;
                    // The project number goes into the first post-calculation row only when
                    // post-calculation is on and the database knows a search term for it. That row
                    // is then tinted half-transparent light green.
                    if (this.VerbuchenNachka && !string.IsNullOrEmpty(this.DbFunction.GetProjektSuchbegriff(val.ProjektNr)))
                    {
                        this.Nachkabeträge.Beträge[0].ProjektNr = val.ProjektNr;
                        System.Windows.Media.Color color = System.Windows.Media.Colors.LightGreen;
                        this.Nachkabeträge.Beträge[0].ProjektNrColor = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(128, color.R, color.G, color.B));
                    }

                    // Takes the attachment list carried by the value object; the cached
                    // embedded-XML path filled it just before this call.
                    this.ZugferdAttachments = val.ZUGFeRDAttachments;

                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        // schreibt die in die Info-Datei gespeicherten Informationen in die Felder
        private void ShowERechnungInfoValues()
        {
            try
            {
                RechnungsprüfungsInfos info = null;
                // InvoiceInfoFilePathAndName is derived from InvoiceFileName, so this reads the
                // info file of the currently selected invoice.
                if (File.Exists(this.InvoiceInfoFilePathAndName))
                {
                    info = new RechnungsprüfungsInfos();
                    using (StreamReader sr = new StreamReader(this.InvoiceInfoFilePathAndName))
                    {
                        info = JsonConvert.DeserializeObject<RechnungsprüfungsInfos>(sr.ReadToEnd());
                    }
                    // Only non-empty texts overwrite the form. The nullable flags and the clerk
                    // number fall back to false or 0, so an info file without them resets those
                    // fields.
                    if (!string.IsNullOrEmpty(info.Status))
                    {
                        this.Status = info.Status;
                    }
                    this.SachbearbeiterNummer = info.SachbearbeiterNr ?? 0;

                    if (!string.IsNullOrEmpty(info.Notiz))
                    {
                        this.Notiz = info.Notiz;
                    }

                    this.NachkaVerbucht = info.NachkaVerbucht ?? false;

                    this.VerbuchenNachkaMaterial = info.NachkaMaterial ?? false;

                    if (!string.IsNullOrEmpty(info.LieferantNr))
                    {
                        this.LieferantNr = info.LieferantNr;
                    }

                    // Stored projects replace all existing rows and switch post-calculation on.
                    // Each row's search term is looked up again in the database.
                    if (info.NachkaProjekte != null)
                    {
                        this.VerbuchenNachka = true;
                        this.Nachkabeträge.ClearBeträge();
                        foreach (Nachka nachka in info.NachkaProjekte)
                        {
                            Projektbetrag beträge = this.Nachkabeträge.AddBetrag();
                            beträge.ProjektNr = nachka.PrjNr;
                            beträge.ProjektSuchbegriff = this.DbFunction.GetProjektSuchbegriff(nachka.PrjNr);
                            beträge.Betrag = nachka.Betrag;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void Konverter_Completed(object sender, KonverterResult e)
        {
            // The progress bar goes off first; the format flags stay hidden while ShowProgress is
            // true and become visible once RechnungFormat is set.
            this.ShowProgress = false;
            try
            {
                // The sender's type tells which converter finished; docType only feeds the message
                // titles.
                bool isXRechnung = sender is XRechnungKonverter;
                bool isZUGFeRD = sender is ZUGFerdKonverter;
                string docType = isXRechnung ? "XRechnung" : isZUGFeRD ? "ZUGFeRD-Rechnung" : "ERechnung";
                // For embedded-XML PDFs the viewer shows the PDF itself, opened here whatever the
                // result is.
                if (isZUGFeRD && File.Exists(e.InputFile))
                {
                    this.DocumentStream = new FileStream(e.InputFile, FileMode.Open);
                }

                switch (e.ConvertResult)
                {
                    // Ok: XML invoices also pass their HTML rendering to the view through
                    // LoadHTML. Then the values and the info-file overrides are applied.
                    case ConvertResult.Ok:
                        if (isXRechnung)
                        {
                            string html = e.OutputFiles.FirstOrDefault(x => x.EndsWith(".html", StringComparison.OrdinalIgnoreCase));
                            if (File.Exists(html))
                            {
                                this.LoadHTML?.Invoke(sender, new FileEventArgs(html));
                            }
                        }
                        this.ShowERechnungValues(e.InvoiceValues);
                        this.ShowERechnungInfoValues();
                        break;
                    // PDFNotValid: the values are still shown, but the format switches to the
                    // matching not-valid variant, which turns FormatZugferdPDFNotValid on.
                    case ConvertResult.PDFNotValid:
                        if (isXRechnung)
                        {
                            this.RechnungFormat = EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung_PDFNotValid;

                            string html = e.OutputFiles.FirstOrDefault(x => x.EndsWith(".html", StringComparison.OrdinalIgnoreCase));
                            if (File.Exists(html))
                            {
                                this.LoadHTML?.Invoke(sender, new FileEventArgs(html));
                            }
                        }
                        else
                        {
                            this.RechnungFormat = EInvoiceValues.ERechnungFormat.ZUGFeRD_PDFNotValid;
                        }
                        this.ShowERechnungValues(e.InvoiceValues);
                        this.ShowERechnungInfoValues();
                        break;
                    // NotValid: no invoice values are taken, only the info-file values. The report
                    // name follows GetReportFileNameFromPDFFileName, and when the report exists
                    // the user may open it with its default program through Process.Start.
                    case ConvertResult.NotValid:
                        this.RechnungFormat = EInvoiceValues.ERechnungFormat.None;
                        this.ShowERechnungInfoValues();
                        string report = this.GetReportFileNameFromPDFFileName(e.InputFile);
                        string info = isXRechnung ? "Die Rechnung kann nicht angezeigt werden, da sie nicht dem Schema entspricht." : "Die Werte der Rechnung können nicht ausgelesen werden, da sie nicht dem Schema entspricht.";
                        if (File.Exists(report))
                        {
                            if (System.Windows.Forms.MessageBox.Show(info + " Möchten Sie das Protokoll anzeigen?", docType + " anzeigen", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Error) == System.Windows.Forms.DialogResult.Yes)
                            {
                                System.Diagnostics.Process.Start(report);
                            }
                        }
                        else
                        {
                            System.Windows.Forms.MessageBox.Show(info, docType + " anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        }
                        break;
                    // Error: the converter's exception, which may be null, is shown and logged.
                    case ConvertResult.Error:
                        this.RechnungFormat = EInvoiceValues.ERechnungFormat.None;
                        System.Windows.Forms.MessageBox.Show("Rechnung kann nicht angezeigt werden. " + e.ErrorException?.Message, docType + " anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                        Logger.Error(e.ErrorException, "Rechnung kann nicht angezeigt werden. " + e.ErrorException?.Message);
                        break;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void Konverter_Progress(object sender, ProgressChangedEventArgs e)
        {
            // Both converters and the analyzer write into the same progress value.
            this.ProgressProzent = e.ProgressPercentage;
        }

        /// <summary>
        /// Checks and analyzes the selected PDF in the background
        /// </summary>
        private void AnalyzerDoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                // Runs on the worker thread, with the full path passed by ShowInvoice as argument.
                // Property changes made from here raise PropertyChanged on that thread.
                string filePath = e.Argument.ToString();
                Logger.Debug("------------------------------------------------------------------------------------------------");
                // The step counter restarts for each file; ProgressNextStep turns it into a share
                // of StepsInSum.
                this._progressstep = 0;
                this.ProgressProzent = 0;
                this.ShowProgress = true;
                using (Stream fileStream = new FileStream(filePath, FileMode.Open, FileAccess.Read))
                {
                    Logger.Debug("check PDF: " + Path.GetFileName(filePath));
                    // PDFCorrection reports through three callbacks: whether the correction
                    // message is shown, whether the resolution warning applies, and progress
                    // steps. CheckPDF returns the stream to analyse and sets analyzable to false
                    // when no analysis is possible.
                    var correction = new PDFCorrection(x => { this.ShowMessageWhileCorrection = x; }, x => { this.ShowResolutionMessage = x; }, this.ProgressNextStep);
                    // RecognizerLevel is passed on, so the chosen level reaches the correction
                    // here and the parser in Search.
                    Stream checkedStream = correction.CheckPDF(fileStream, this.RecognizerLevel, out bool analyzable);
                    if (!analyzable)
                    {
                        // This is only a message; Search still runs on the returned stream
                        // afterwards.
                        System.Windows.Forms.MessageBox.Show("Die Rechnung kann nicht analysiert werden.", "Rechnung anzeigen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    }
                    if (fileStream != null)
                    {
                        this.Search(checkedStream);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            // Signals the reset event when the worker ends while a cancellation is pending.
            if (this.bckgrndAnalyzer.CancellationPending)
            {
                this._bckgrndCancelEvent.Set();
            }
        }

        /// <summary>
        /// Colors the fields after the analysis and suggests a project
        /// </summary>
        private void AnalyzerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            try
            {
                // Runs once the worker has ended. The colours come from the highest precisions
                // that Search stored, and a null precision (no candidate found) gives white.
                this.ArtDerBuchungColor = this.SetBackgroundByPrecision(this._adbClrPrecision);
                this.KundenNrColor = this.SetBackgroundByPrecision(this._knrClrPrecision);
                this.RechnungsNrColor = this.SetBackgroundByPrecision(this._rnrClrPrecision);
                this.BelegdatumColor = this.SetBackgroundByPrecision(this._belegdatumClrPrecision);
                this.MwstColor = this.SetBackgroundByPrecision(this._mwstClrPrecision);
                this.BetragColor = this.SetBackgroundByPrecision(this._btrgClrPrecision);
                // The same project rule as for e-invoices: the first option whose number the
                // database knows goes into the first post-calculation row.
                if (this.VerbuchenNachka)
                {
                    foreach (string projektNr in this.ProjektNrOptionen)
                    {
                        if (!string.IsNullOrEmpty(this.DbFunction.GetProjektSuchbegriff(projektNr)))
                        {
                            this.Nachkabeträge.Beträge[0].ProjektNr = projektNr;
                            System.Windows.Media.Color color = System.Windows.Media.Colors.LightGreen;
                            this.Nachkabeträge.Beträge[0].ProjektNrColor = new System.Windows.Media.SolidColorBrush(System.Windows.Media.Color.FromArgb(128, color.R, color.G, color.B));
                            break;
                        }
                    }
                }
                this.ShowProgress = false;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void AnalyzerProgress(object sender, ProgressChangedEventArgs e)
        {
            // Raised through ReportProgress from ProgressNextStep.
            this.ProgressProzent = e.ProgressPercentage;
        }
        #endregion

        private void ShowArchivPDF()
        {
            this.ShowHtml = false;
            // The previous document is closed first, so its file is not kept locked.
            if (this.DocumentStream != null)
            {
                this.DocumentStream.Close();
            }
            this.DocumentStream = new MemoryStream();

            // Only booked invoices with a DMS document id can be shown; in every other case the
            // viewer gets an empty stream.
            if (this.GebuchteRechnung != null && !string.IsNullOrEmpty(this.GebuchteRechnung.ArchivDMSGUID))
            {
                // Returns the path of the archived file; an empty result is reported below, with
                // DokuMan.LastError when it is set.
                var archivPDF = this.DokuMan.GetDokumentDatei(this.GebuchteRechnung.ArchivDMSGUID);
                if (!string.IsNullOrEmpty(archivPDF))
                {
                    // Only the XRechnung converter is stopped and waited for, since archived XML
                    // is rendered by that converter alone.
                    if (this.xRechnungKonverter.IsBusy == true)
                    {
                        this.xRechnungKonverter.StopAnalyse();
                    }
                    while (this.xRechnungKonverter.IsBusy == true)
                    {
                        Application.DoEvents();
                    }
                    if (Path.GetExtension(archivPDF).ToUpper() == ".XML")
                    {
                        // Archived XML is rendered to HTML by the converter, and the result
                        // arrives through Konverter_Completed.
                        this.ShowHtml = true;
                        this.ShowProgress = true;
                        this.xRechnungKonverter.CreateHTML(archivPDF);
                    }
                    else
                    {
                        // Opened read-only with FileShare.Read, so other readers of the archived
                        // file are not blocked.
                        this.DocumentStream = new FileStream(archivPDF, FileMode.Open, FileAccess.Read, FileShare.Read);
                    }
                }
                else
                {
                    this.DocumentStream = new MemoryStream();
                    if (this.DokuMan.LastError != null)
                    {
                        System.Windows.Forms.MessageBox.Show(this.DokuMan.LastError);
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show("Dokument nicht gefunden");
                    }
                }
            }
            else
            {
                this.DocumentStream = new MemoryStream();
            }
        }
        
        /// <summary>
        /// Clears all Fileds from the mask
        /// </summary>
        private void ClearFields()
        {
            // An empty file name tells the view to drop the HTML it shows.
            this.LoadHTML?.Invoke(this, new FileEventArgs(""));
            // Closing releases the previous invoice's file handle before the next file is opened,
            // booked or deleted.
            if (this.DocumentStream != null)
            {
                this.DocumentStream.Close();
            }
            this.DocumentStream = new MemoryStream();
            this.RechnungFormat = EInvoiceValues.ERechnungFormat.None;

            // Eigene Felder
            this.ArtDerBuchung = "";
            this.ArtDerBuchungColor = System.Windows.Media.Brushes.White;
            this.ArtDerBuchungOptionen = new List<string>();
            // Assigning an empty LieferantNr runs its setter, which queries the database and
            // resets discount, due days and payment type; these are set explicitly again below.
            this.LieferantNr = "";
            this.Lieferant = "";
            this.KundenNr = "";
            this.KundenNrColor = System.Windows.Media.Brushes.White;
            this.KundenNrOptionen = new List<string>();
            this.RechnungsNr = "";
            this.RechnungsNrColor = System.Windows.Media.Brushes.White;
            this.RechnungsNrOptionen = new List<string>();
            // The Betrag and Mwst setters still write into the old Nachkabeträge and SplitBeträge,
            // which are replaced by fresh objects at the end.
            this.Betrag = 0;
            this.BetragColor = System.Windows.Media.Brushes.White;
            this.BetragOptionen = new List<string>();
            this.Konto = "";
            // Today is the default document date. The due and discount dates copy it because their
            // day counts are zero.
            this.Belegdatum = DateTime.Today;
            this.BelegdatumColor = System.Windows.Media.Brushes.White;
            this.BelegdatumOptionen = new List<string>();
            this.Mwst = 0;
            this.MwstColor = System.Windows.Media.Brushes.White;
            this.MwstOptionen = new List<string>();
            this.FälligkeitDatum = this.Belegdatum;
            this.Fälligkeit = 0;
            this.SkontoTage = 0;
            this.Skonto = 0;
            this.SkontoDatum = this.Belegdatum;
            this.SkontoBetrag = 0;
            this.SkontoKonto = "";
            this.Bemerkung = "";
            this.Zahlungsart = "";
            this.Status = this.DefaultStatus;
            this.Zahlungsbedingungen = "";
            this.SachbearbeiterNummer = 0;

            // Check mode always starts new invoices as unchecked; booking mode uses the configured
            // default status and no clerk.
            if (!this.Rechnungsprüfung)
            {
                this.Status = this.DefaultStatus;
                this.SachbearbeiterNummer = 0;
            }
            else
            {
                this.Status = "ungeprüft";
            }
            //damit der Inhalt immer gleich ist, ist es egal, ob prfg oder nicht geprüft
            this.DMSBezeichnung = "";
            this.DMSSchlagwort = "";
            this.Notiz = "";
            this.NachkaVerbucht = false;
            this.ProjektNr = "";
            this.ProjektNrOptionen = new List<string>();
            // Each invoice gets fresh post-calculation and split objects, which receive database
            // and DMS access for their own lookups.
            this.Nachkabeträge = new Projektbeträge(this.DbFunction, this.DokuMan);
            this.SplitBeträge = new SplitBeträge(this.DbFunction);
            this.ZugferdAttachments = new List<string>();
        }

        /// <summary>
        /// Saves the Content form the PDFViewer to the DocumentStream
        /// </summary>
        private void SaveDocumentStream()
        {
            try
            {
                // Serialises the Aspose document, including the markups from CreateMarkup, into
                // memory and makes it the viewer's stream. It needs the editor that Search
                // created.
                MemoryStream stream = new MemoryStream();
                this.editor.Save(stream);
                this.DocumentStream = stream;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Rechnung kann nicht angezeigt werden. " + ex.Message, "Rechnung aktualisieren", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Starts the search for the values of the document
        /// </summary>
        /// <param name="pdfStream">PDF document as a stream</param>
        public void Search(Stream pdfStream)
        {
            try
            {
                // The document and editor are kept in fields so CreateMarkup and
                // SaveDocumentStream can use them after parsing.
                this.document = new Document(pdfStream);
                this.editor = new PdfContentEditor(this.document);

                // The parser receives the progress callback and a cancellation check, so it can
                // stop early when ShowInvoice or DeleteFile cancels the worker.
                InvoicePDFParser pdfParser = new InvoicePDFParser(this.ProfiBuchenSettings, this.DbFunction, this.ProgressNextStep, () => this.bckgrndAnalyzer.CancellationPending);
                InvoiceValues val = pdfParser.Parse(this.document, this.Rechnungsprüfung, this.RecognizerLevel);
                // A null result ends here without saving, so the viewer keeps the empty stream
                // that ClearFields set.
                if (val == null)
                    return;
                // The supplier is derived from the parsed values; its setter then loads the
                // address and payment terms.
                this.LieferantNr = val.SearchForLieferant();
                this.ProgressNextStep();
                // Cancellation is checked after each stage, so a newer selection is not
                // overwritten by stale results.
                if (this.bckgrndAnalyzer.CancellationPending)
                    return;

                #region eigene Werte

                this.ArtDerBuchung = val.ArtDerBuchung;
                this.ArtDerBuchungOptionen = val.ArtenDerBuchungContext;
                // Each field's precision is the highest among its candidates.
                // FirstOrDefault()?.Precision gives null when there are none, and
                // SetBackgroundByPrecision shows that as white. Candidates with 1, 50 and 100 give
                // 100, which is green.
                this._adbClrPrecision = val.ArtenDerBuchung.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                // The booking type is decided only by whether ArtDerBuchungOptionen holds any
                // entry: any entry gives Gutschrift, none gives Rechnung. This replaces the
                // parser's own value set above.
                if (this.ArtDerBuchungOptionen.Count() > 0)
                {
                    this.ArtDerBuchung = "Gutschrift";
                }
                else
                {
                    this.ArtDerBuchung = "Rechnung";
                }
                this.RechnungsNr = val.RechnungsNr;
                this.RechnungsNrOptionen = val.RechnungsNrContext;
                this._rnrClrPrecision = val.RechnungsNrs.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                this.KundenNr = val.KundenNr;
                this.KundenNrOptionen = val.KundenNrContext;
                this._knrClrPrecision = val.KundenNrs.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                this.Belegdatum = val.Rechnungsdatum;
                this.BelegdatumOptionen = val.RechnungsdatumContext;
                this._belegdatumClrPrecision = val.Rechnungsdatums.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                this.Mwst = val.Mwst;
                this.MwstOptionen = val.MwstContext;
                this._mwstClrPrecision = val.Mwsts.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                this.Betrag = val.Rechnungsbetrag;
                this.BetragOptionen = val.RechnungsbetragsContext;
                this._btrgClrPrecision = val.Rechnungsbetrags.OrderByDescending(a => a.Precision).FirstOrDefault()?.Precision;
                this.ProjektNr = val.ProjektNr;
                this.ProjektNrOptionen = val.ProjektNrContext;
                this.ProgressNextStep();
                if (this.bckgrndAnalyzer.CancellationPending)
                    return;

                // Found texts are marked in the document before it is saved, in colours that match
                // the field backgrounds.
                this.CreateMarkups(val);

                RechnungsprüfungsInfos info = null;
                // Values stored in the info file override recognised ones. Each differing value
                // replaces the field, is appended to its options and gets precision 100.
                if (File.Exists(this.InvoiceInfoFilePathAndName))
                {
                    info = new RechnungsprüfungsInfos();
                    using (StreamReader sr = new StreamReader(this.InvoiceInfoFilePathAndName))
                    {
                        info = JsonConvert.DeserializeObject<RechnungsprüfungsInfos>(sr.ReadToEnd());
                    }
                    if (!string.IsNullOrEmpty(info.Status))
                    {
                        this.Status = info.Status;
                    }
                    this.SachbearbeiterNummer = info.SachbearbeiterNr ?? 0;

                    if (!string.IsNullOrEmpty(info.Notiz))
                    {
                        this.Notiz = info.Notiz;
                    }

                    this.NachkaVerbucht = info.NachkaVerbucht ?? false;

                    this.VerbuchenNachkaMaterial = info.NachkaMaterial ?? false;

                    // Example: the parsed invoice number is "A1" and the info file says "A2". The
                    // field becomes "A2", "A2" joins the options, and the field turns green after
                    // completion.
                    if (!string.IsNullOrEmpty(info.RechnungsNr) && info.RechnungsNr != this.RechnungsNr)
                    {
                        this.RechnungsNr = info.RechnungsNr;
                        val.RechnungsNrContext.Add(info.RechnungsNr);
                        this.RechnungsNrOptionen = val.RechnungsNrContext;
                        this._rnrClrPrecision = 100;
                    }
                    if (info.Betrag != null && info.Betrag != this.Betrag)
                    {
                        this.Betrag = Convert.ToDouble(info.Betrag);
                        val.RechnungsbetragsContext.Add(info.Betrag.ToString());
                        this.BetragOptionen = val.RechnungsbetragsContext;
                        this._btrgClrPrecision = 100;
                    }
                    if (info.Mwst != null && info.Mwst != this.Mwst)
                    {
                        this.Mwst = Convert.ToDouble(info.Mwst);
                        val.MwstContext.Add(info.Mwst.ToString());
                        this.MwstOptionen = val.MwstContext;
                        this._mwstClrPrecision = 100;
                    }
                    if (info.Datum != null && info.Datum != this.Belegdatum)
                    {
                        this.Belegdatum = (DateTime)info.Datum;
                        // The option lists hold display strings, so the date is added in the short
                        // date format of the current culture.
                        val.RechnungsdatumContext.Add(((DateTime)info.Datum).ToShortDateString());
                        this.BelegdatumOptionen = val.RechnungsdatumContext;
                        this._belegdatumClrPrecision = 100;
                    }
                    if (!string.IsNullOrEmpty(info.Buchungsart))
                    {
                        this.ArtDerBuchung = info.Buchungsart;
                    }
                    if (!string.IsNullOrEmpty(info.LieferantNr))
                    {
                        this.LieferantNr = info.LieferantNr;
                    }
                    if (info.NachkaProjekte != null)
                    {
                        this.VerbuchenNachka = true;
                        this.Nachkabeträge.ClearBeträge();
                        foreach (Nachka nachka in info.NachkaProjekte)
                        {
                            Projektbetrag beträge = this.Nachkabeträge.AddBetrag();
                            beträge.ProjektNr = nachka.PrjNr;
                            beträge.ProjektSuchbegriff = this.DbFunction.GetProjektSuchbegriff(nachka.PrjNr);
                            beträge.Betrag = nachka.Betrag;
                        }
                    }
                }
                this.ProgressNextStep();
                if (this.bckgrndAnalyzer.CancellationPending)
                    return;
                // The edited document becomes the viewer's stream only after all steps; a
                // cancelled run returns earlier and keeps the empty stream.
                this.SaveDocumentStream();
                #endregion
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Rechnung kann nicht durchsucht werden. " + ex.Message, "Rechnungsdaten auslesen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                // After an error the document is still saved, so it can be shown without values.
                this.SaveDocumentStream();
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Sets the background color of a field at the document
        /// </summary>
        /// <param name="values">List of string values</param>
        private Brush SetBackground(List<StringValue> values)
        {
            // Uses the best precision among the candidates, or 0 (white) for an empty list.
            if (values.Count > 0)
                return SetBackgroundByPrecision(values.OrderByDescending(a => a.Precision).First().Precision);
            else
                return SetBackgroundByPrecision(0);
        }

        /// <summary>
        /// Sets the background color of a field at the document
        /// </summary>
        /// <param name="values">List of double values</param>
        private Brush SetBackground(List<DoubleValue> values)
        {
            // The same rule for number candidates.
            if (values.Count > 0)
                return SetBackgroundByPrecision(values.OrderByDescending(a => a.Precision).First().Precision);
            else
                return SetBackgroundByPrecision(0);
        }

        /// <summary>
        /// Sets the background color of a field at the document
        /// </summary>
        /// <param name="values">List of int values</param>
        private System.Windows.Media.Brush SetBackground(List<IntValue> values)
        {
            // The same rule for integer candidates.
            if (values.Count > 0)
                return SetBackgroundByPrecision(values.OrderByDescending(a => a.Precision).First().Precision);
            else
                return SetBackgroundByPrecision(0);
        }

        /// <summary>
        /// Sets the background color of a field at the document
        /// </summary>
        /// <param name="values">List of DateTime values</param>
        private Brush SetBackground(List<DateValue> values)
        {
            // The same rule for date candidates.
            if (values.Count > 0)
                return SetBackgroundByPrecision(values.OrderByDescending(a => a.Precision).First().Precision);
            else
                return SetBackgroundByPrecision(0);
        }

        /// <summary>
        /// Sets the background of a field by Precision
        /// </summary>
        /// <param name="Precision"></param>
        private Brush SetBackgroundByPrecision(double? Precision)
        {
            // Maps a precision to a half-transparent background: null or 0 is white, 1 light pink,
            // 100 light green, and any other value light goldenrod yellow. While the resolution
            // warning is shown, 100 is yellow too, so no field appears green.
            System.Windows.Media.Color color;
            switch (Precision)
            {
                case null:
                case 0:
                    color = System.Windows.Media.Colors.White;
                    break;
                case 1:
                    color = System.Windows.Media.Colors.LightPink;
                    break;
                case 100:
                    if (this.ShowResolutionMessage)
                    {
                        color = System.Windows.Media.Colors.LightGoldenrodYellow;
                    }
                    else
                    {
                        color = System.Windows.Media.Colors.LightGreen;
                    }
                    break;
                default:
                    color = System.Windows.Media.Colors.LightGoldenrodYellow;
                    break;
            }
            // Alpha 128 out of 255 makes the colour about half transparent.
            return new SolidColorBrush(System.Windows.Media.Color.FromArgb(128, color.R, color.G, color.B));
        }

        /// <summary>
        /// Sets the background of a field by Precision
        /// </summary>
        /// <param name="Precision"></param>
        private System.Drawing.Color SetColorByPrecision(double Precision)
        {
            // The same mapping for the PDF markups, with System.Drawing colours: 0 white, 1 red,
            // 100 green (orange under the resolution warning), and everything else orange. Unlike
            // the brush version it takes a non-null double.
            switch (Precision)
            {
                case 0:
                    return System.Drawing.Color.White;
                case 1:
                    return System.Drawing.Color.Red;
                case 100:
                    if (this.ShowResolutionMessage)
                    {
                        return System.Drawing.Color.Orange;
                    }
                    else
                    {
                        return System.Drawing.Color.Green;
                    }
                default:
                    return System.Drawing.Color.Orange;
            }
        }

        /// <summary>
        /// Creates markup in the document
        /// </summary>
        /// <param name="values">values for creating the markups</param>
        private void CreateMarkups(InvoiceValues values)
        {
            try
            {
                // Every found text of every candidate is marked, not only the chosen value, each
                // in the colour of its own candidate's precision.
                foreach (IValue val in values.ArtenDerBuchung)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.RechnungsNrs)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.KundenNrs)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.Rechnungsdatums)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.Rechnungsbetrags)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.Mwsts)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
                foreach (IValue val in values.ProjektNrs)
                {
                    foreach (var ftn in val.FoundTexts)
                    {
                        this.CreateMarkup(ftn.fragment, ftn.SegmentNr, this.SetColorByPrecision(val.Precision));
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Creates a markup in the document
        /// </summary>
        /// <param name="textFragment">textFragment of the PDFDocument</param>
        private void CreateMarkup(TextFragment textFragment, int SegmentNr, System.Drawing.Color MarkupColor)
        {
            try
            {
                System.Drawing.Rectangle rectangle;
                // SegmentNr -1 stands for the whole fragment; any other value frames only that
                // segment.
                if (SegmentNr == -1)
                {
                    // The rectangle is built from the lower-left corner: left edge truncated,
                    // bottom rounded, width plus 2 and height plus 1. LLX 100.7, LLY 200.4, width
                    // 50.2 and height 9.6 give (100, 200, 52, 11).
                    rectangle = new System.Drawing.Rectangle((int)textFragment.Rectangle.LLX, (int)Math.Round(textFragment.Rectangle.LLY), (int)Math.Round(textFragment.Rectangle.Width + 2), (int)Math.Round(textFragment.Rectangle.Height + 1));
                }
                else
                {
                    rectangle = new System.Drawing.Rectangle((int)textFragment.Segments[SegmentNr].Rectangle.LLX, (int)Math.Round(textFragment.Segments[SegmentNr].Rectangle.LLY), (int)Math.Round(textFragment.Segments[SegmentNr].Rectangle.Width + 2), (int)Math.Round(textFragment.Segments[SegmentNr].Rectangle.Height + 1));
                }

                // The markup is drawn on the fragment's page with empty text. A failure is logged
                // and the remaining markups continue.
                this.editor.CreateMarkup(rectangle, "", 0, textFragment.Page.Number, MarkupColor);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        public void SaveOpIniSettings()
        {
            // Stores the post-calculation flag per database number. The value is the one
            // remembered at the last booking, forwarding or check booking, or else the value read
            // in the constructor.
            this.IniSettings.SetOpIniNachkalkulation(this.DbFunction.DbNo, this.VerbuchenNachkaLastValue);
        }
        #endregion

        #region Properties
        public int RecognizerLevel
        {
            get
            {
                return this._recognizerLevel;
            }
            set
            {
                // A new level reruns ShowInvoice on the current file; assigning the same level
                // only raises PropertyChanged.
                if (this._recognizerLevel != value)
                {
                    this._recognizerLevel = value;
                    this.ShowInvoice();
                }
                this.OnPropertyChanged();
            }
        }

        public List<String> RecognizerLevels
        {
            get
            {

                return new List<string> { "Standard", "Höhere Erkennung", "Alle", "Korrektur" };
            }
        }

        /// <summary>
        /// Art der Buchung
        /// </summary>
        public string ArtDerBuchung
        {
            get
            {
                return this._adb;
            }
            set
            {
                this._adb = value;
                this.OnPropertyChanged();
            }
        }

        public Brush ArtDerBuchungColor
        {
            get
            {
                return this._adbClr;
            }
            set
            {
                this._adbClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> ArtDerBuchungOptionen
        {
            get
            {
                return this._adbOptionen;
            }
            set
            {
                this._adbOptionen = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Lieferantnr
        /// </summary>
        public string LieferantNr
        {
            get
            {
                return this._liefNr;
            }
            set
            {
                // The number is left-padded with zeros to seven characters, so "123" becomes
                // "0000123". The result is always seven characters long and keeps the last seven
                // of a longer input: "12345678" gives "2345678".
                if (!string.IsNullOrEmpty(value))
                {
                    this._liefNr = ("0000000" + value).Substring(value.Length);
                }
                else
                {
                    this._liefNr = "";
                }
                this.OnPropertyChanged();
                // Every assignment, even of the same number, reloads the address and payment terms
                // from the database and overwrites discount, due days and payment type. Callers
                // that need other values must set them afterwards.
                this.Lieferant = this.DbFunction.GetLieferantAdresse(this._liefNr);
                double skonto = 0;
                int skontoTage = 0;
                int zBedTage = 0;
                string zahlungsart = "";
                this.DbFunction.GetLieferantZBed(this._liefNr, out skonto, out skontoTage, out zBedTage, out zahlungsart);
                this.Skonto = skonto;
                this.Fälligkeit = zBedTage;
                this.SkontoTage = skontoTage;
                // The supplier's payment type is kept only if it is one of the configured entries;
                // otherwise it is cleared.
                this.Zahlungsart = this.Zahlungsarten.Contains(zahlungsart) ? zahlungsart : "";
            }
        }

        /// <summary>
        /// Lieferant
        /// </summary>
        public string Lieferant
        {
            get
            {
                return this._lieferant;
            }
            set
            {
                this._lieferant = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// KundenNr
        /// </summary>
        public string KundenNr
        {
            get
            {
                return this._knr;
            }
            set
            {
                this._knr = value;
                this.OnPropertyChanged();
            }
        }

        public Brush KundenNrColor
        {
            get
            {
                return this._knrClr;
            }
            set
            {
                this._knrClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> KundenNrOptionen
        {
            get
            {
                return this._knrOptionen;
            }
            set
            {
                this._knrOptionen = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// RechnungsNr
        /// </summary>
        public string RechnungsNr
        {
            get
            {
                return this._rnr;
            }
            set
            {
                // Null becomes "" and apostrophes are removed, so "12'34" becomes "1234". The DMS
                // keyword follows the number as "R-Nr: 1234".
                this._rnr = (value ?? "").Replace("'", "");
                this.DMSSchlagwort = "R-Nr: " + this._rnr;
                this.OnPropertyChanged();
            }
        }

        public Brush RechnungsNrColor
        {
            get
            {
                return this._rnrClr;
            }
            set
            {
                this._rnrClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> RechnungsNrOptionen
        {
            get
            {
                return this._rnrOptionen;
            }
            set
            {
                this._rnrOptionen = value;
                this.OnPropertyChanged();
            }
        }

        public string ProjektNr
        {
            get
            {
                return this._pnr;
            }
            set
            {
                this._pnr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> ProjektNrOptionen
        {
            get
            {
                return this._pnrOptionen;
            }
            set
            {
                this._pnrOptionen = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Betrag
        /// </summary>
        public double Betrag
        {
            get
            {
                return this._betrag;
            }
            set
            {
                // Post-calculation gets the net amount from the gross and the current VAT rate:
                // 119 with Mwst 19 gives 119 × 100 / 119 = 100. The split rows get the gross
                // amount. Both update only when the amount changes.
                if (this._betrag != value)
                {
                    this._betrag = value;
                    this.Nachkabeträge.Summe = this._betrag * 100 / (this.Mwst + 100);
                    this.SplitBeträge.Summe = this._betrag;
                }
                this.OnPropertyChanged();
                // Always recalculates, so assigning the same amount still refreshes SkontoBetrag
                // from Skonto.
                this.CalculateNewSkontoBetrag();
            }
        }

        public Brush BetragColor
        {
            get
            {
                return this._btrgClr;
            }
            set
            {
                this._btrgClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> BetragOptionen
        {
            get
            {
                return this._betragOptionen;
            }
            set
            {
                this._betragOptionen = value;
                this.OnPropertyChanged();
            }
        }

        #region KontenProperties
        public Dictionary<string, string> Konten
        {
            get
            {
                return this._konten;
            }
            set
            {
                this._konten = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> ArtenDerBuchung
        {
            get
            {
                return this._artenDerBuchung;
            }
            set
            {
                this._artenDerBuchung = value;
                this.OnPropertyChanged();
            }
        }

        public string Konto
        {
            get
            {
                return this._konto;
            }
            set
            {
                this._konto = value;
                // The value is booking key plus account number, the form stored in
                // KontoKontoNummern. A match takes Mwst from the account, which also updates the
                // net sums and the discount; an unknown value leaves Mwst unchanged.
                var konto = this.kontoKonten.Find(element => element.Buchungsschlüssel.ToString() + element.KontoNr.ToString() == value);
                if (konto != null)
                {
                    this.Mwst = konto.MWSt;
                }
                // SplitBeträge is null only before the first ClearFields.
                if (this.SplitBeträge != null)
                {
                    this.SplitBeträge.Konto = value;
                    this.SplitBeträge.UpdateKontoAndSkontoKonto();
                }
                this.OnPropertyChanged();
            }
        }
        #endregion

        #region DateProperties
        public DateTime Belegdatum
        {
            get
            {
                return this._belegdatum;
            }
            set
            {
                // Both dependent dates move with the document date by their day counts: 1 March
                // with 10 discount days and 30 due days gives 11 March and 31 March.
                this._belegdatum = value;
                this.OnPropertyChanged();
                this.SkontoDatum = this.Belegdatum.AddDays(this.SkontoTage);
                this.FälligkeitDatum = this.Belegdatum.AddDays(this.Fälligkeit);
            }
        }

        public Brush BelegdatumColor
        {
            get
            {
                return this.__belegdatumClr;
            }
            set
            {
                this.__belegdatumClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> BelegdatumOptionen
        {
            get
            {
                return this._belegdatumOptionen;
            }
            set
            {
                this._belegdatumOptionen = value;
                this.OnPropertyChanged();
            }
        }
        #endregion

        #region MwstProperties
        /// <summary>
        /// Mwst
        /// </summary>
        public double Mwst
        {
            get
            {
                return this._mwst;
            }
            set
            {
                if (this._betrag != value)
                {
                    // The net sum uses the new rate because _mwst is updated only afterwards:
                    // gross 107 at 7 gives 107 × 100 / 107 = 100. The split rows also receive the
                    // overall rate.
                    this.Nachkabeträge.Summe = this._betrag * 100 / (value + 100);
                    this.SplitBeträge.Summe = this._betrag;
                    this.SplitBeträge.OverallMwst = value;
                }
                // The field is stored after the net sum is computed, and the discount amount is
                // then refreshed with it.
                this._mwst = value;
                this.OnPropertyChanged();
                this.CalculateNewSkontoBetrag();
            }
        }

        public Brush MwstColor
        {
            get
            {
                return this._mwstClr;
            }
            set
            {
                this._mwstClr = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> MwstOptionen
        {
            get
            {
                return this._mwstOptionen;
            }
            set
            {
                this._mwstOptionen = value;
                this.OnPropertyChanged();
            }
        }
        #endregion

        #region Skonto
        public string FälligkeitDatumFormatted
        {
            get
            {
                // Formatted with the date format from ProfiBuchenSettings; FälligkeitDatum also
                // raises this name, so the text follows every change.
                return this._fälligdatum.ToString(this.ProfiBuchenSettings.Formats.DateFormat);
            }
        }

        public DateTime FälligkeitDatum
        {
            get
            {
                return this._fälligdatum;
            }
            set
            {
                this._fälligdatum = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("FälligkeitDatumFormatted");
            }
        }

        public int Fälligkeit
        {
            get
            {
                return this._fällig;
            }
            set
            {
                this._fällig = value;
                this.OnPropertyChanged();
                // Due date equals document date plus the due days, recomputed on every assignment.
                this.FälligkeitDatum = this.Belegdatum.AddDays(this.Fälligkeit);
            }
        }

        /// <summary>
        /// Skontotage
        /// </summary>
        public int SkontoTage
        {
            get
            {
                return this._skontotage;
            }
            set
            {
                this._skontotage = value;
                this.OnPropertyChanged();
                // Discount date equals document date plus the discount days.
                this.SkontoDatum = this.Belegdatum.AddDays(this.SkontoTage);
            }
        }

        /// <summary>
        /// Skonto
        /// </summary>
        public double Skonto
        {
            get
            {
                return this._skonto;
            }
            set
            {
                this._skonto = value;
                this.OnPropertyChanged();
                // Changing the percentage recomputes the discount amount from the current gross.
                this.CalculateNewSkontoBetrag();
            }
        }

        public string SkontoDatumFormatted
        {
            get
            {
                return this._skontodatum.ToString(this.ProfiBuchenSettings.Formats.DateFormat);
            }
        }

        /// <summary>
        /// Skontodatum
        /// </summary>
        public DateTime SkontoDatum
        {
            get
            {
                return this._skontodatum;
            }
            set
            {
                this._skontodatum = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("SkontoDatumFormatted");
            }
        }

        private void CalculateNewSkontoBetrag()
        {
            // Amount equals gross × percentage / 100: 119 at 2 % gives 2.38. The backing field is
            // written directly and the event raised by name, because the SkontoBetrag setter would
            // recompute and round the percentage the user just entered.
            this._skontobetrag = this.Betrag * this.Skonto / 100;
            this.OnPropertyChanged("SkontoBetrag");
        }

        private void CalculateNewSkonto()
        {
            // The inverse calculation: percentage equals amount × 100 / gross, rounded to two
            // decimals, so 2.38 of 119 gives 2.00. A gross of zero leaves the percentage unchanged
            // rather than dividing by zero. _skonto is written directly, so the Skonto setter does
            // not recompute the amount just entered.
            if (this.Betrag != 0)
            {
                this._skonto = Math.Round(this.SkontoBetrag * 100 / this.Betrag, 2);
                this.OnPropertyChanged("Skonto");
            }
        }

        /// <summary>
        /// Skontobetrag
        /// </summary>
        public double SkontoBetrag
        {
            get
            {
                return this._skontobetrag;
            }
            set
            {
                this._skontobetrag = value;
                this.OnPropertyChanged();
                // An amount entered by the user drives the percentage instead of the other way
                // round.
                this.CalculateNewSkonto();
            }
        }

        /// <summary>
        /// Skontokonten
        /// </summary>
        public Dictionary<string, string> SkontoKonten
        {
            get
            {
                return this._skontokonten;
            }
            set
            {
                this._skontokonten = value;
                this.OnPropertyChanged();
            }
        }

        public Dictionary<string, string> SkontoKontoNummern
        {
            get
            {
                return this._skontoKontoNummern;
            }
            set
            {
                this._skontoKontoNummern = value;
                this.OnPropertyChanged();
            }
        }

        public Dictionary<string, string> KontoKontoNummern
        {
            get
            {
                return this._kontoKontoNummern;
            }
            set
            {
                this._kontoKontoNummern = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Skontokonto
        /// </summary>
        public string SkontoKonto
        {
            get
            {
                return this._skontokonto;
            }
            set
            {
                this._skontokonto = value;
                // Passed on to the split rows just like Konto.
                if (this.SplitBeträge != null)
                {
                    this.SplitBeträge.SkontoKonto = value;
                    this.SplitBeträge.UpdateKontoAndSkontoKonto();
                }
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the bemerkung.
        /// </summary>
        /// <value>The bemerkung.</value>
        public string Bemerkung
        {
            get
            {
                return this._bemerkung;
            }
            set
            {
                this._bemerkung = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> Zahlungsarten
        {
            get
            {
                return this._zahlungsarten;
            }
            set
            {
                this._zahlungsarten = value;
                this.OnPropertyChanged();
            }
        }

        public string Zahlungsart
        {
            get
            {
                return this._zahlungsart;
            }
            set
            {
                this._zahlungsart = value;
                this.OnPropertyChanged();
            }
        }
        #endregion

        public List<string> Statusse
        {
            get
            {
                return this._statusse;
            }
            set
            {
                this._statusse = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        /// <value>The status.</value>
        public string Status
        {
            get
            {
                return this._status;
            }
            set
            {
                this._status = value;
                this.OnPropertyChanged();
            }
        }

        public Dictionary<int, string> Sachbearbeiters
        {
            get
            {
                return this._sachbearbeiters;
            }
            set
            {
                this._sachbearbeiters = value;
                this.OnPropertyChanged();
            }
        }

        public int SachbearbeiterNummer
        {
            get
            {
                return this._sachbearbeiterNummer;
            }
            set
            {
                this._sachbearbeiterNummer = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the dmsbezeichnung.
        /// </summary>
        /// <value>The dmsbezeichnung.</value>
        public string DMSBezeichnung
        {
            get
            {
                return this._dmsbezeichnung;
            }
            set
            {
                this._dmsbezeichnung = value;
                this.OnPropertyChanged();
            }
        }

        public string DMSSchlagwort
        {
            get
            {
                return this._dmsschlagwort;
            }
            set
            {
                this._dmsschlagwort = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether [verbuchen nachka].
        /// </summary>
        /// <value><c>true</c> if [verbuchen nachka]; otherwise, <c>false</c>.</value>
        public bool VerbuchenNachka
        {
            get
            {
                return this._nachka;
            }
            set
            {
                this._nachka = value;
                this.OnPropertyChanged();
            }
        }

        public bool VerbuchenNachkaMaterial
        {
            get
            {
                return this._nachkaMaterial;
            }
            set
            {
                this._nachkaMaterial = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// A snapshot of VerbuchenNachka taken by Verbuchen, Forward and VerbuchenRechnungsPrüfung,
        /// and written out by SaveOpIniSettings.
        /// </summary>
        private bool VerbuchenNachkaLastValue;

        /// <summary>
        /// Gets or sets the nachkabeträge.
        /// </summary>
        /// <value>The nachkabeträge.</value>
        public Projektbeträge Nachkabeträge
        {
            get
            {
                return this._beträge;
            }
            set
            {
                this._beträge = value;
                this.OnPropertyChanged();
            }
        }

        public SplitBeträge SplitBeträge
        {
            get
            {
                return this._splitbeträge;
            }
            set
            {
                this._splitbeträge = value;
                this.OnPropertyChanged();
            }
        }

        public SplitButtonViewModel MailImportSplitButtonVM { get; set; }

        #region Properties für PDF

        public Stream DocumentStream
        {
            get
            {
                return this._documentStream;
            }
            // The setter does not close the previous stream; ClearFields, ShowArchivPDF, Verbuchen
            // and the ShowGebuchteRechnungen setter close it before replacing it.
            set
            {
                this._documentStream = value;
                this.OnPropertyChanged();
            }
        }

        public Stream HtmlStream
        {
            get
            {
                return this._htmlStream;
            }
            set
            {
                this._htmlStream = value;
                this.OnPropertyChanged();
            }
        }

        public string HTMLUri
        {
            get
            {
                return this._htmlUri;
            }
            set
            {
                this._htmlUri = value;
                this.OnPropertyChanged();
            }
        }

        #endregion
        #region Dateien
        public string FolderPath
        {
            get
            {
                return this.folder;
            }
            set
            {
                // On a real change both converters get output and report folders under the new
                // path; during construction the converters are still null and are skipped.
                if (this.folder != value)
                {
                    if (this.xRechnungKonverter != null)
                    {
                        this.xRechnungKonverter.Settings = new KonverterSettings()
                        {
                            OutputFolder = Path.Combine(value, InfoSubFolder),
                            ReportFolder = Path.Combine(value, ErrorSubFolder)
                        };
                    }
                    if (this.zugferdKonverter != null)
                    {
                        this.zugferdKonverter.Settings = new KonverterSettings()
                        {
                            OutputFolder = Path.Combine(value, InfoSubFolder),
                            ReportFolder = Path.Combine(value, ErrorSubFolder)
                        };
                    }
                }
                // Every assignment, even of an unchanged path, reloads the file list.
                this.folder = value;
                this.LoadFiles();
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Template for an extra Infofolder
        /// </summary>
        private const string InfoSubFolder = "ProfiBuchen";

        /// <summary>
        /// Template for an errorfolder
        /// </summary>
        private const string ErrorSubFolder = "Fehlerberichte";
        #endregion

        public InvoicePDFFile InvoiceFile
        {
            get
            {
                return this._invoiceFile;
            }
            set
            {
                // Selecting a list entry passes its file name on, which shows the invoice; null
                // clears the form.
                this._invoiceFile = value;
                this.InvoiceFileName = this.InvoiceFile?.FileName;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Gets or sets the name of the invoice file.
        /// </summary>
        /// <value>The name of the invoice file.</value>
        public string InvoiceFileName
        {
            get
            {
                return this.fileName;
            }
            set
            {
                // Only a different name runs ShowInvoice, so selecting the same file again does
                // not reload it.
                if (this.fileName != value)
                {
                    this.fileName = value;
                    this.ShowInvoice();
                    this.OnPropertyChanged();
                }
            }
        }

        public EInvoiceValues.ERechnungFormat RechnungFormat
        {
            get
            {
                return this._rechnungsFormat;
            }
            set
            {
                // The four format flags are derived from this value, so their change events are
                // raised together with it.
                this._rechnungsFormat = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("FormatXrechnung");
                this.OnPropertyChanged("FormatZugferd");
                this.OnPropertyChanged("FormatNoErechnung");
                this.OnPropertyChanged("FormatZugferdPDFNotValid");
            }
        }

        public bool FormatXrechnung
        {
            get
            {
                // Hidden while a conversion is running, so the badge appears only with the final
                // format.
                return (!this.ShowProgress && this.RechnungFormat == EInvoiceValues.ERechnungFormat.XRechnung);
            }
        }

        public bool FormatZugferd
        {
            get
            {
                return (!this.ShowProgress && (this.RechnungFormat == EInvoiceValues.ERechnungFormat.ZUGFeRD || this.RechnungFormat == EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung));
            }
        }

        public bool FormatZugferdPDFNotValid
        {
            get
            {
                return (!this.ShowProgress && (this.RechnungFormat == EInvoiceValues.ERechnungFormat.ZUGFeRD_PDFNotValid || this.RechnungFormat == EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung_PDFNotValid));
            }
        }

        public bool FormatNoErechnung
        {
            get
            {
                // True only in overview mode, and only once a file is selected.
                return (this.Rechnungsübersicht && this.RechnungFormat == EInvoiceValues.ERechnungFormat.None && !string.IsNullOrEmpty(this.InvoiceFileName));
            }
        }

        public string DefaultResultionMessage { get { return "ACHTUNG  -  Auflösung zu gering! Verbessern Sie die Qualität Ihrer Datei auf mind. 300 DPI."; } }

        public bool ShowResolutionMessage
        {
            get { return this._showResolutionMessage; }
            set
            {
                this._showResolutionMessage = value;
                this.OnPropertyChanged();
            }
        }

        public ObservableCollection<InvoicePDFFile> InvoiceFiles
        {
            get
            {
                return this._files;
            }
            set
            {
                this._files = value;
                this.OnPropertyChanged();
            }
        }

        public bool NurVelvelorControlsVisible
        {
            get
            {
                // Mirrors Rechnungsübersicht.
                return (this.Rechnungsübersicht);
            }
        }

        public bool ShowProgress
        {
            get
            {
                return this._showProgress;
            }
            set
            {
                // Also raises the format flags that depend on the progress state.
                this._showProgress = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("FormatXrechnung");
                this.OnPropertyChanged("FormatZugferd");
            }
        }

        public bool ShowMessageWhileCorrection
        {
            get
            {
                return this._showMessage;
            }
            set
            {
                this._showMessage = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("ShowPDF");
            }
        }

        public bool ShowHtml
        {
            get
            {
                return this._showHtml;
            }
            set
            {
                this._showHtml = value;
                this.OnPropertyChanged();
                this.OnPropertyChanged("ShowPDF");
            }
        }

        /// <summary>
        /// The PDF viewer is visible only when neither the HTML view nor the correction message is
        /// shown; both of those setters raise ShowPDF.
        /// </summary>
        public bool ShowPDF { get { return !this.ShowHtml && !this.ShowMessageWhileCorrection; } }

        /// <summary>
        /// The number of ProgressNextStep calls counted as 100 %.
        /// </summary>
        private const int StepsInSum = 18;
        public double ProgressProzent
        {
            get
            {
                return this._progressProz;
            }
            set
            {
                this._progressProz = value;
                this.OnPropertyChanged();
            }
        }

        private void ProgressNextStep()
        {
            // Integer division gives whole percentages: step 1 is 100 / 18 = 5, and step 9 is 900
            // / 18 = 50. ReportProgress needs WorkerReportsProgress, which the constructor
            // enables, and it raises AnalyzerProgress.
            this._progressstep++;
            this.bckgrndAnalyzer.ReportProgress(this._progressstep * 100 / StepsInSum);
        }

        public GebuchteRechnung GebuchteRechnung
        {
            get
            {
                return this._gebuchteRechnung;
            }
            set
            {
                // Selecting a booked invoice first fills the form, which calls ClearFields, and
                // then loads its archived document. The stream opened there is therefore not
                // closed again by ClearFields.
                this._gebuchteRechnung = value;
                this.OnPropertyChanged();
                this.ShowGebuchteRechnungDetails();

                // Show PDF
                this.ShowArchivPDF();
            }
        }

        public ObservableCollection<GebuchteRechnung> GebuchteRechnungen
        {
            get
            {
                return this._gebuchteRechnungen;
            }
            set
            {
                this._gebuchteRechnungen = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Notiz für Sachbearbeiter
        /// </summary>
        public string Notiz
        {
            get
            {
                return this._notiz;
            }
            set
            {
                this._notiz = value;
                this.OnPropertyChanged();
            }
        }

        public bool NachkaVerbucht
        {
            get
            {
                return this._nachkaVerbucht;
            }
            set
            {
                this._nachkaVerbucht = value;
                this.OnPropertyChanged();
            }
        }

        public bool RechPrüfDirektVerbuchenControlsVisible
        {
            get;
        }

        public System.Windows.Media.ImageSource AppIcon
        {
            get
            {
                // Overview mode uses the e-invoice image resource; every other mode uses the
                // application icon.
                if (this.Rechnungsübersicht)
                {
                    return new System.Windows.Media.Imaging.BitmapImage(new Uri(@"pack://application:,,,/ProfiBuchen;component/Resources/E-Rechnung.png"));
                }

                return new System.Windows.Media.Imaging.BitmapImage(new Uri(@"pack://application:,,,/ProfiBuchen;component/Resources/WinPB.ico"));
            }
        }

        /// <summary>
        /// Breite der Spalten (ungebuchte Rechnungen)
        /// </summary>
        public List<double> UngebuchteRechnungenColumnWidth
        {
            get
            {
                return this._ungebuchteRechnungenColumnWidth;
            }
            set
            {
                this._ungebuchteRechnungenColumnWidth = value;
                this.OnPropertyChanged();
            }
        }

        /// <summary>
        /// Sortierung der Spalten (ungebuchte Rechnungen)
        /// </summary>
        public List<string> UngebuchteRechnungenSortOrder
        {
            get
            {
                return this._ungebuchteRechnungenSortOrder;
            }
            set
            {
                this._ungebuchteRechnungenSortOrder = value;
                this.OnPropertyChanged();
            }
        }

        public List<string> ZugferdAttachments
        {
            get
            {
                return this._zugferdAttachments;
            }
            set
            {
                this._zugferdAttachments = value;
                this.OnPropertyChanged();
            }
        }

        public string Zahlungsbedingungen
        {
            get
            {
                return this._zahlungsbedingungen;
            }
            set
            {
                this._zahlungsbedingungen = value;
                this.OnPropertyChanged();
            }
        }

        #region ProfiBuchen

        #region Commands
        /// <summary>
        /// Opens an Folder selector
        /// </summary>
        private void ChooseFolder()
        {
            // The dialog starts at the current folder. On OK the new path is applied, which
            // reloads the list, and stored as a user setting with UserScope.DiskLocalMachineOnly;
            // Cancel changes nothing.
            FolderBrowserDialog folderBrowserDialog = new FolderBrowserDialog();
            folderBrowserDialog.SelectedPath = this.FolderPath;
            if (folderBrowserDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                this.FolderPath = folderBrowserDialog.SelectedPath;
                this.OpSettings.WriteSetting("LieferantenRechnung_DokumenteAuswahlPfad", this.FolderPath, UserScope.DiskLocalMachineOnly);
            }
        }

        /// <summary>
        /// Find supplier in database
        /// </summary>
        private void LieferantSuchen()
        {
            // The search mask connects with the same server, user, password and company number as
            // DbFunction.
            var suchMasken = new SuchMaskeAdressen(new SuchMaskenEinstellungen
            {
                SQLServer = this.DbFunction.DataSource,
                SQLUser = this.DbFunction.UserID,
                SQLPassword = DbFunction.Password,
                FirmenNr = DbFunction.DbNo,
            });

            var result = suchMasken.AdressSuche(SuchMasken.EnumSettingsDB.OpenProdBasic, "SLIEFE", "Lieferant suchen", false, "", "", 104, true, 0);
            if (!string.IsNullOrEmpty(result))
            {
                // The mask returns a comma-separated result whose first part is the supplier
                // number, padded by the LieferantNr setter. An empty result leaves the supplier
                // unchanged.
                var liefNr = result.Split(',')[0];
                LieferantNr = liefNr;
            }
        }

        /// <summary>
        /// Bedingung für Buchung
        /// </summary>
        private bool VerbuchenOk { get { return (!string.IsNullOrEmpty(this.LieferantNr) && !string.IsNullOrEmpty(this.Lieferant) && !string.IsNullOrEmpty(this.RechnungsNr) && this.Betrag != 0); } }

        /// <summary>
        /// Bucht die abgeschlossene Rechnung
        /// </summary>
        private void Verbuchen()
        {
            // Remembered for SaveOpIniSettings.
            this.VerbuchenNachkaLastValue = this.VerbuchenNachka;

            System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
            if (this.DocumentStream != null)
            {
                // The viewer's stream is closed before VerbuchenClass.main works with the invoice,
                // so the viewer no longer holds the file open.
                this.DocumentStream.Close();
            }
            this.DocumentStream = new MemoryStream();
            // The whole view model is passed, so the booking reads the current field values from
            // these properties.
            this.VerbuchenClass.main(this);
            // The reload shows the folder as the booking left it.
            this.LoadFiles();
            System.Windows.Input.Mouse.OverrideCursor = null;
        }

        /// <summary>
        /// Bedingung für Weiterleiten
        /// </summary>
        private bool ForwardOk { get { return (this.SachbearbeiterNummer > 0); } }

        /// <summary>
        /// Leitet die Rechnung, ohne sie zu buchen, an den ausgewählten Sachbearbeiter weiter
        /// </summary>
        private void Forward()
        {
            try
            {
                this.VerbuchenNachkaLastValue = this.VerbuchenNachka;

                System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                // Forwarding stores the current form in the info file without booking. In check
                // mode or with the "only my invoices" filter, LoadFiles then lists the invoice
                // only for the clerk stored here.
                RechnungsprüfungsInfos info = new RechnungsprüfungsInfos();
                info.Status = this.Status;
                info.SachbearbeiterNr = this.SachbearbeiterNummer;
                info.Notiz = this.Notiz;
                // Always stored as not yet booked, whatever the form shows.
                info.NachkaVerbucht = false;
                info.Betrag = this.Betrag;
                info.Mwst = this.Mwst;
                info.Buchungsart = this.ArtDerBuchung;
                info.LieferantNr = this.LieferantNr;
                info.RechnungsNr = this.RechnungsNr;
                info.Datum = this.Belegdatum;
                if (this.VerbuchenNachka)
                {
                    info.NachkaMaterial = this.VerbuchenNachkaMaterial;
                    info.NachkaProjekte = new List<Nachka>();
                    foreach (Projektbetrag pBetrag in this.Nachkabeträge.Beträge)
                    {
                        // Only rows with a project number or a search term are stored; empty rows
                        // are dropped.
                        if (!string.IsNullOrEmpty(pBetrag.ProjektSuchbegriff) || !string.IsNullOrEmpty(pBetrag.ProjektNr))
                        {
                            info.NachkaProjekte.Add(new Nachka() { PrjNr = pBetrag.ProjektNr, Betrag = pBetrag.Betrag });
                        }
                    }
                }
                // The info file is overwritten (append is false), not merged with an older one.
                using (StreamWriter sw = new StreamWriter(this.InvoiceInfoFilePathAndName, false))
                {
                    sw.WriteLine(JsonConvert.SerializeObject(info));
                    sw.Close();
                }
                this.LoadFiles();
                System.Windows.Input.Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                System.Windows.Input.Mouse.OverrideCursor = null;
                System.Windows.Forms.MessageBox.Show("Rechnungen können nicht weitergeleitet werden. " + ex.Message, "Rechnungen weterleiten", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Splittet einen Betrag in mehrere Projekte/Material auf
        /// </summary>
        private void Splitt()
        {
            // Adds a split row. SplitBeträge exists after every ClearFields, so the message
            // appears only before the first one.
            if (this.SplitBeträge != null)
            {
                this.SplitBeträge.AddNewBetrag();
            }
            else
            {
                System.Windows.Forms.MessageBox.Show(String.Format("Kein Betrag erkannt, der gesplittet werden kann"), "Betrag splitten", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
            }
        }

        #endregion

        /// <summary>
        /// Variables
        /// </summary>
        private bool _canOpenMailImportTool = true;

        /// <summary>
        /// Loads the files from the selected folder
        /// </summary>
        private void LoadFiles()
        {
            try
            {
                // Makes sure both subfolders exist before they are listed below.
                this.CheckSubfolders();
                // A new collection replaces the old one, so bindings receive the rebuilt list as
                // one change.
                this.InvoiceFiles = new ObservableCollection<InvoicePDFFile>();
                foreach (var file in Directory.GetFiles(this.FolderPath, "*.pdf"))
                {
                    RechnungsprüfungsInfos infos = this.GetInfosAusInfoFile(file);

                    DateTime? PDFFileLastModDate = null;
                    //get Info about if the PDF was changed
                    //if InfofileName does not exist, then create File 
                    string PDFFileLastModFileName = this.GetDateTimeInfoFileNameFromPDFFileName(file);
                    // When a PDF is first seen, an empty .dt file is created and its timestamps
                    // are set to the PDF's write time, recording the version seen then.
                    if (!File.Exists(PDFFileLastModFileName))
                    {
                        using (StreamWriter sw = File.CreateText(PDFFileLastModFileName))
                        {
                            sw.Flush();
                        }
                        File.SetCreationTime(PDFFileLastModFileName, File.GetLastWriteTime(file));
                        File.SetLastWriteTime(PDFFileLastModFileName, File.GetLastWriteTime(file));
                    }
                    //Read lasmod Info from File
                    PDFFileLastModDate = File.GetLastWriteTime(PDFFileLastModFileName);

                    string Sachbearbeiter = "";
                    // Clerk names come from Sachbearbeiters; for an unknown number TryGetValue
                    // leaves the name null.
                    if (infos.SachbearbeiterNr != null)
                    {
                        this.Sachbearbeiters.TryGetValue((int)infos.SachbearbeiterNr, out Sachbearbeiter);
                    }

                    // PDFChanged compares the .dt timestamp with the PDF's current write time. A
                    // PDF edited after its first listing has a newer time and is flagged.
                    this.InvoiceFiles.Add(new InvoicePDFFile
                    {
                        FileName = Path.GetFileName(file),
                        HasInfoFile = File.Exists(this.GetInfoFileNameFromPDFFileName(file)),
                        UserID = infos.SachbearbeiterNr,
                        Status = infos.Status,
                        PDFChanged = (PDFFileLastModDate == null) ? true : PDFFileLastModDate != File.GetLastWriteTime(file),
                        Sachbearbeiter = Sachbearbeiter
                    });
                }

                //delete dt-files without pdf
                foreach (var file in Directory.GetFiles(Path.Combine(this.FolderPath, InfoSubFolder), "*.dt"))
                {
                    // .dt files whose PDF is no longer listed are deleted; names are compared
                    // ignoring case.
                    if (this.InvoiceFiles.Where(i => i.FileName.Equals(Path.GetFileName(this.GetPdfFileNameFromInfoFileName(file)), StringComparison.CurrentCultureIgnoreCase)).Count() == 0)
                    {
                        File.Delete(file);
                    }
                }

                if (this.ERechPaket)
                {
                    // XML invoices join the list only with ERechPaket. They have no .dt file and
                    // are never flagged as changed, and they share the info file of a PDF with the
                    // same base name.
                    foreach (var file in Directory.GetFiles(this.FolderPath, "*.xml"))
                    {
                        RechnungsprüfungsInfos infos = this.GetInfosAusInfoFile(file);
                        this.InvoiceFiles.Add(new InvoicePDFFile
                        {
                            FileName = Path.GetFileName(file),
                            HasInfoFile = File.Exists(this.GetInfoFileNameFromPDFFileName(file)),
                            UserID = infos.SachbearbeiterNr,
                            Status = infos.Status,
                            PDFChanged = false
                        });
                    }
                }
                //delete all html (outdated) and xml files without pdf or xml
                foreach (var file in Directory.GetFiles(Path.Combine(this.FolderPath, InfoSubFolder), "*.html"))
                {
                    // HTML renderings in the info folder are kept only for listed XML files.
                    // Without ERechPaket no XML is listed, so all of them are removed.
                    if (!this.InvoiceFiles.Any(i => i.FileName.Equals(Path.GetFileNameWithoutExtension(file) + ".xml", StringComparison.CurrentCultureIgnoreCase)))
                    {
                        File.Delete(file);
                    }
                }
                // Standard XML files are kept while an XML or PDF with the same base name is
                // listed.
                foreach (var file in Directory.GetFiles(Path.Combine(this.FolderPath, InfoSubFolder), "*.stdxml"))
                {
                    if (!this.InvoiceFiles.Any(i => i.FileName.Equals(Path.GetFileNameWithoutExtension(file) + ".xml", StringComparison.CurrentCultureIgnoreCase)))
                    {
                        if (!this.InvoiceFiles.Any(i => i.FileName.Equals(Path.GetFileNameWithoutExtension(file) + ".pdf", StringComparison.CurrentCultureIgnoreCase)))
                        {
                            File.Delete(file);
                        }
                    }
                }
                // Error reports are named "<name>-report.html", and cutting the seven characters
                // of "-report" gives back the base name: "R1-report.html" gives "R1". The report
                // stays while R1.xml or R1.pdf is listed.
                foreach (var file in Directory.GetFiles(Path.Combine(this.FolderPath, ErrorSubFolder), "*.html"))
                {
                    string filename = Path.GetFileNameWithoutExtension(file);
                    filename = filename.Substring(0, filename.Length - 7);
                    if (!this.InvoiceFiles.Any(i => i.FileName.Equals(filename + ".xml", StringComparison.CurrentCultureIgnoreCase)))
                    {
                        if (!this.InvoiceFiles.Any(i => i.FileName.Equals(filename + ".pdf", StringComparison.CurrentCultureIgnoreCase)))
                        {
                            File.Delete(file);
                        }
                    }
                }

                //infos without pdf or xml
                foreach (var file in Directory.GetFiles(Path.Combine(this.FolderPath, InfoSubFolder), "*.info"))
                {
                    // An info file is deleted only when neither a PDF nor an XML with its base
                    // name is listed.
                    if (this.InvoiceFiles.Where(i => i.FileName.Equals(Path.GetFileName(this.GetPdfFileNameFromInfoFileName(file)), StringComparison.CurrentCultureIgnoreCase)).Count() == 0
                        && this.InvoiceFiles.Where(i => i.FileName.Equals(Path.GetFileName(this.GetXmlFileNameFromInfoFileName(file)), StringComparison.CurrentCultureIgnoreCase)).Count() == 0)
                    {
                        File.Delete(file);
                    }
                }

                //Old Files
                foreach (var file in Directory.GetFiles(Path.Combine(new string[] { this.FolderPath }), "*.info"))
                {
                    // Sidecar files left in the main folder are moved into the info subfolder;
                    // Path.Combine with a single part just returns the folder itself.
                    this.MoveFileToSubfolder(file);
                }
                foreach (var file in Directory.GetFiles(Path.Combine(new string[] { this.FolderPath }), "*.dt"))
                { //should have no files, they should all be in the subfolder... just to make sure...
                    this.MoveFileToSubfolder(file);
                }
                foreach (var file in Directory.GetFiles(Path.Combine(new string[] { this.FolderPath }), "*.stdxml"))
                {
                    this.MoveFileToSubfolder(file);
                }
                foreach (var file in Directory.GetFiles(Path.Combine(new string[] { this.FolderPath }), "*.html"))
                {
                    this.MoveFileToSubfolder(file);
                }

                // This filter runs after the cleanup, so hidden files have already protected their
                // sidecars. Invoices without an info file stay visible to everyone; those with one
                // are shown only to the user named in it.
                if (this.Rechnungsprüfung || this.ProfibuchenNurMeineRechnungenFiltern)
                {
                    foreach (var file in this.InvoiceFiles.Where(a => a.HasInfoFile && a.UserID != this.VelvelorUserID).ToList())
                    {
                        this.InvoiceFiles.Remove(file);
                    }
                }

                // Tells subscribers that the unbooked list has been rebuilt.
                this.RefreshUngebuchteRechnungen?.Invoke(this, new EventArgs());
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Rechnungen können nicht gesucht werden. " + ex.Message, "Rechnungen laden", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// move file from mainfilder to Infofolder
        /// </summary>
        /// <param name="FilePath">Path inkl filename of file</param>
        private void MoveFileToSubfolder(string FilePath)
        {
            try
            {
                // If the subfolder already holds a file of that name, that copy is kept and the
                // file in the main folder is deleted.
                if (!File.Exists(Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileName(FilePath))))
                {
                    File.Move(FilePath, Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileName(FilePath)));
                }
                else
                {
                    File.Delete(FilePath);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Gets all the informations, that are saved in a .info-File
        /// </summary>
        /// <param name="PDFFileName">Filename of the pdf file</param>
        /// <returns></returns>
        private RechnungsprüfungsInfos GetInfosAusInfoFile(string PDFFileName)
        {
            try
            {
                // Only the base name of the argument counts, so PDF and XML names work alike.
                // Without an info file an empty object is returned instead of null, so LoadFiles
                // can read its fields directly.
                string infofile = this.GetInfoFileNameFromPDFFileName(PDFFileName);
                var infos = new RechnungsprüfungsInfos();
                if (File.Exists(infofile))
                {
                    using (StreamReader sr = new StreamReader(infofile))
                    {
                        infos = JsonConvert.DeserializeObject<RechnungsprüfungsInfos>(sr.ReadToEnd());
                    }
                }
                return infos;
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            // Empty infos on a read error, so one unreadable info file does not stop the whole
            // reload.
            return new RechnungsprüfungsInfos();
        }

        /// <summary>
        /// Gets the filename of the info file
        /// </summary>
        public string InvoiceInfoFilePathAndName { get { return this.GetInfoFileNameFromPDFFileName(this.InvoiceFileName); } }

        /// <summary>
        /// Gets the info filename for the pdf
        /// </summary>
        /// <param name="pdfFileName">filename without path</param>
        /// <returns>filename with path</returns>
        private string GetInfoFileNameFromPDFFileName(string pdfFileName)
        {
            // Uses only the base name, so a full path and a bare name give the same result:
            // "R1.pdf" maps to FolderPath\ProfiBuchen\R1.info.
            return Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileNameWithoutExtension(pdfFileName) + ".info");
        }

        private string GetPdfFileNameFromInfoFileName(string infoFileName)
        {
            // The reverse mapping into the main folder: "R1.info" maps to FolderPath\R1.pdf.
            return Path.Combine(this.FolderPath, Path.GetFileNameWithoutExtension(infoFileName) + ".pdf");
        }

        private string GetXmlFileNameFromInfoFileName(string infoFileName)
        {
            // The same reverse mapping for XML invoices, used together with the PDF mapping when
            // info files are pruned.
            return Path.Combine(this.FolderPath, Path.GetFileNameWithoutExtension(infoFileName) + ".xml");
        }


        /// <summary>
        /// Gets the Datetime info filename for the pdf
        /// This is to store the PDF-FileDate in a separate
        /// </summary>
        /// <param name="pdfFileName">filename without path</param>
        /// <returns>filename with path</returns>
        private string GetDateTimeInfoFileNameFromPDFFileName(string pdfFileName)
        {
            // The timestamp file behind PDFChanged, with the same base name and ".dt".
            return Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileNameWithoutExtension(pdfFileName) + ".dt");
        }

        private string GetHTMLFileNameFromFileName(string fileName)
        {
            // The cached HTML rendering whose write time ShowInvoice compares with the XML.
            return Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileNameWithoutExtension(fileName) + ".html");
        }

        private string GetStandardXMLFileNameFromFileName(string fileName)
        {
            // The cached standard XML that invoiceXMLParser reads and whose write time ShowInvoice
            // compares with the source file.
            return Path.Combine(this.FolderPath, InfoSubFolder, Path.GetFileNameWithoutExtension(fileName) + ".stdxml");
        }

        private string GetXRechnungFileNameFromHTMLFileName(string infoFileName)
        {
            // Maps a rendering's base name back to the XML file in the main folder.
            return Path.Combine(this.FolderPath, Path.GetFileNameWithoutExtension(infoFileName) + ".xml");
        }
        private string GetReportFileNameFromPDFFileName(string pdfFileName)
        {
            // The schema report that Konverter_Completed offers to open; LoadFiles strips the same
            // "-report" suffix when pruning.
            return Path.Combine(this.FolderPath, ErrorSubFolder, Path.GetFileNameWithoutExtension(pdfFileName) + "-report.html");
        }

        /// <summary>
        /// Bucht die geprüfte Rechnung
        /// </summary>
        private void VerbuchenRechnungsPrüfung()
        {
            try
            {
                // Remembered for SaveOpIniSettings.
                this.VerbuchenNachkaLastValue = this.VerbuchenNachka;

                System.Windows.Input.Mouse.OverrideCursor = System.Windows.Input.Cursors.Wait;
                // With the booked list shown, VerbuchenClass.main processes the selected booked
                // invoice and the list is reloaded.
                if (this.ShowGebuchteRechnungen)
                {
                    this.VerbuchenClass.main(this);
                    this.LoadGebuchteRechnungen();
                }
                else
                {
                    // For an unbooked invoice the check result goes into the info file. Booking
                    // fields are stored only where they can be edited: outside check mode, or with
                    // direct booking allowed.
                    RechnungsprüfungsInfos info = new RechnungsprüfungsInfos();
                    info.Status = this.Status;
                    info.SachbearbeiterNr = this.SachbearbeiterNummer;
                    info.Notiz = this.Notiz;
                    info.NachkaVerbucht = this.NachkaVerbucht;
                    info.Betrag = this.Betrag;
                    info.Mwst = this.Mwst;
                    if (!this.Rechnungsprüfung || this.RechPrüfDirektVerbuchenControlsVisible)
                    {
                        info.Buchungsart = this.ArtDerBuchung;
                        info.LieferantNr = this.LieferantNr;
                        info.RechnungsNr = this.RechnungsNr;
                        info.Datum = this.Belegdatum;
                    }
                    if (this.VerbuchenNachka)
                    {
                        info.NachkaMaterial = this.VerbuchenNachkaMaterial;
                        info.NachkaProjekte = new List<Nachka>();
                        foreach (Projektbetrag pBetrag in this.Nachkabeträge.Beträge)
                        {
                            if (!string.IsNullOrEmpty(pBetrag.ProjektSuchbegriff) || !string.IsNullOrEmpty(pBetrag.ProjektNr))
                            {
                                info.NachkaProjekte.Add(new Nachka() { PrjNr = pBetrag.ProjektNr, Betrag = pBetrag.Betrag });
                            }
                        }
                        // Direct booking of post-calculation runs only once: when it is allowed
                        // and not yet marked as done, the flag is set in the info and main is
                        // called before the file is written. The form's NachkaVerbucht property
                        // itself stays unchanged.
                        if (this.RechPrüfDirektVerbuchenControlsVisible && !this.NachkaVerbucht)
                        {
                            info.NachkaVerbucht = true;
                            this.VerbuchenClass.main(this);
                        }
                    }
                    // Overwrites the whole info file, then reloads the list, which may hide the
                    // invoice if the clerk changed.
                    using (StreamWriter sw = new StreamWriter(this.InvoiceInfoFilePathAndName, false))
                    {
                        sw.WriteLine(JsonConvert.SerializeObject(info));
                        sw.Close();
                    }
                    this.LoadFiles();
                }

                System.Windows.Input.Mouse.OverrideCursor = null;
            }
            catch (Exception ex)
            {
                System.Windows.Input.Mouse.OverrideCursor = null;
                System.Windows.Forms.MessageBox.Show("Rechnungen können nicht verbucht werden. " + ex.Message, "Rechnungen verbuchen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// bedingung für Verbuchen der Rechnungsprüfung
        /// </summary>
        private bool VerbuchenRechnungsPrüfungOk
        {
            get
            {
                // Booked list: a selection and a status are required. Unbooked list: a selected
                // file and a status, plus everything VerbuchenOk needs when direct booking is
                // allowed.
                if (this.ShowGebuchteRechnungen)
                {
                    return (this.GebuchteRechnung != null && !string.IsNullOrEmpty(this.Status));
                }
                else
                {
                    if (this.RechPrüfDirektVerbuchenControlsVisible)
                    {
                        return (!string.IsNullOrEmpty(this.InvoiceFileName) && !string.IsNullOrEmpty(this.Status) && this.VerbuchenOk);
                    }
                    else
                    {
                        return (!string.IsNullOrEmpty(this.InvoiceFileName) && !string.IsNullOrEmpty(this.Status));
                    }
                }
            }
        }

        /// <summary>
        /// checks the existence and creates subfolders if needed
        /// </summary>
        private void CheckSubfolders()
        {
            // A null or empty folder does nothing; missing subfolders are created under the
            // invoice folder.
            if (this.FolderPath == null || this.FolderPath == "")
                return;

            if (!Directory.Exists(Path.Combine(this.FolderPath, InfoSubFolder)))
            {
                Directory.CreateDirectory(Path.Combine(this.FolderPath, InfoSubFolder));
            }

            if (!Directory.Exists(Path.Combine(this.FolderPath, ErrorSubFolder)))
            {
                Directory.CreateDirectory(Path.Combine(this.FolderPath, ErrorSubFolder));
            }
        }

        /// <summary>
        /// Öffnet das PDF im aktuellen Standard PDF-Editor
        /// </summary>
        private void OpenPDFInEditor()
        {
            // Only PDFs that are not valid embedded-XML invoices open in the external editor,
            // while the not-valid variants still qualify. The extension check ignores case.
            if (!string.IsNullOrEmpty(this.InvoiceFileName) && (Path.GetExtension(this.InvoiceFileName).ToLower() == ".pdf") && (this.RechnungFormat != EInvoiceValues.ERechnungFormat.ZUGFeRD) && (this.RechnungFormat != EInvoiceValues.ERechnungFormat.ZUGFeRD_XRechnung))
            {
                PDFEditorHelper.OpenEditor(Path.Combine(this.FolderPath, this.InvoiceFileName));
            }
        }

        /// <summary>
        /// Löscht die aktuell gewählte Datei
        /// </summary>
        private void DeleteFile()
        {
            if (string.IsNullOrEmpty(this.InvoiceFileName))
            {
                return;
            }

            // The same stop-and-wait sequence as in ShowInvoice, so no worker or converter is
            // still reading the file when it is removed.
            if (this.bckgrndAnalyzer.IsBusy)
            {
                this.bckgrndAnalyzer.CancelAsync();
                this.bckgrndAnalyzer.Dispose();
            }
            if (this.xRechnungKonverter.IsBusy == true)
            {
                this.xRechnungKonverter.StopAnalyse();
            }
            if (this.zugferdKonverter.IsBusy == true)
            {
                this.zugferdKonverter.StopAnalyse();
            }
            while (this.bckgrndAnalyzer.IsBusy)
            {
                Application.DoEvents();
            }
            while (this.xRechnungKonverter.IsBusy == true)
            {
                Application.DoEvents();
            }
            while (this.zugferdKonverter.IsBusy == true)
            {
                Application.DoEvents();
            }
            if (System.Windows.Forms.MessageBox.Show("Möchten Sie die Datei " + this.InvoiceFileName + " löschen?", "Datei löschen", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Error) == System.Windows.Forms.DialogResult.Yes)
            {
                // ClearFields closes DocumentStream first, releasing the viewer's handle on the
                // file.
                this.ClearFields();
                // The file goes to the recycle bin, with only error dialogs shown; the following
                // LoadFiles removes its .dt and info sidecars.
                Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(Path.Combine(this.FolderPath, this.InvoiceFileName), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                this.LoadFiles();
            }
        }

        /// <summary>
        /// Öffnet Mailimport-UI und lädt .msg und .eml-Dateien aus dem Ordner
        /// </summary>
        private async Task OpenMailImportToolAsync()
        {
            // schließt doppelten Aufruf
            if (!this._canOpenMailImportTool)
            {
                return;
            }

            // The flag is set before the first await and reset in finally, so a second click while
            // the import is running returns at once.
            this._canOpenMailImportTool = false;

            try
            {
                if (string.IsNullOrEmpty(this.FolderPath))
                {
                    System.Windows.Forms.MessageBox.Show(String.Format("Bitte wählen sie einen Pfad für die Rechnungen aus."), "Eingangsrechnungen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    return;
                }
                this.OpSettings.TryReadSetting("LieferantenRechnung_OutlookFolderID", out string outlookFolderID);
                if (string.IsNullOrEmpty(outlookFolderID))
                {
                    System.Windows.Forms.MessageBox.Show(String.Format("Bitte wählen sie einen Outlook-Ordner für die Rechnungen aus."), "Eingangsrechnungen", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                    // A missing target folder switches the split button to its second item, the
                    // folder selection.
                    this.MailImportSplitButtonVM.CurrentButtonItem = this.MailImportSplitButtonVM.ButtonItems[1];
                    return;
                }

                // The folder is reloaded after the import so that new files show up.
                await this.MailImportHelper.OpenMailImportToolAsync(this.FolderPath, outlookFolderID);
                this.LoadFiles();
                return;
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Das Mail-Import-Tool kann nicht angezeigt werden.\n" + ex.Message, "Mail-Import", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
                return;
            }
            finally
            {
                this._canOpenMailImportTool = true;
            }
        }

        private void SelectOutlookFolder()
        {
            try
            {
                // The dialog gets OpSettings, from which OpenMailImportToolAsync later reads the
                // folder id.
                var viewModel = new OutlookOrdnerVM(this.OutlookHelper, this.OpSettings);
                this.DialogService.ShowDialog(this, viewModel);
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show("Fehler beim Auswählen des Outlook-Ordners\n" + ex.Message, "Outlook-Ordner-Auswahl", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error);
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        private void LoadGebuchteRechnungen()
        {
            // Loads the open bookings of the current user. The existing collection is cleared and
            // refilled rather than replaced, so bindings stay attached.
            List<BuchungenLieferanten> gebuchte = this.VerbuchenClass.getOffeneBuchungen(this.VelvelorUserID);
            this.GebuchteRechnungen.Clear();
            foreach (BuchungenLieferanten rech in gebuchte)
            {
                // Each entry gets DMS access and PDFEditorChangededEventHandler, through which it
                // reports edits of its archived PDF.
                this.GebuchteRechnungen.Add(new GebuchteRechnung(rech.BuchungsNr, rech.RechnungsNr, rech.LieferantNr, rech.LieferantName,
                    rech.LieferantStraße, rech.LieferantPLZ, rech.LieferantOrt, rech.Datum, rech.Betrag, rech.MWST, rech.StatusRechnung,
                    rech.BenutzerNummer, rech.ArchivDMSGUID, rech.Buchungsart, this.DokuMan, this.PDFEditorChangededEventHandler));
            }
        }

        private void PDFEditorChangededEventHandler(int opNr)
        {
            // Reloads the viewer only when the reported booking number belongs to the booking
            // shown.
            if (this.GebuchteRechnung.OPBuchungsNr == opNr)
            {
                // Show PDF
                this.ShowArchivPDF();
            }
        }

        private void ShowGebuchteRechnungDetails()
        {
            try
            {
                if (this.GebuchteRechnung != null)
                {
                    // ClearFields runs first, then the stored values are applied. LieferantNr is
                    // set before Lieferant because its setter loads the database address; the
                    // stored name then replaces it.
                    this.ClearFields();
                    this.ArtDerBuchung = this.GebuchteRechnung.Buchungsart;
                    this.LieferantNr = this.GebuchteRechnung.LieferantNr;
                    this.Lieferant = this.GebuchteRechnung.Lieferant;
                    this.RechnungsNr = this.GebuchteRechnung.RechnungsNr;
                    // Amounts are shown positive, so a stored -50 appears as 50.
                    this.Betrag = Math.Abs(this.GebuchteRechnung.Betrag);
                    // A missing date becomes DateTime.MinValue, and the due and discount dates
                    // move with it.
                    this.Belegdatum = this.GebuchteRechnung.Datum.HasValue ? this.GebuchteRechnung.Datum.Value : DateTime.MinValue;
                    this.Mwst = this.GebuchteRechnung.MWSt;
                    this.Status = this.GebuchteRechnung.Status;
                    this.SachbearbeiterNummer = this.GebuchteRechnung.UserNr;

                    // VerbuchenClass loads this booking's post-calculation rows into this object.
                    this.VerbuchenClass.getNachkabeträgeFuerBuchung(this, this.GebuchteRechnung.OPBuchungsNr);
                }
                else
                {
                    this.ClearFields();
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        #endregion

        /// <summary>
        /// Speichert die Breite und Sortierung der Datengrids
        /// </summary>
        public void SaveGridSettings()
        {
            // Written joined with pipes, the form the constructor splits, and stored with
            // UserScope.Program. Widths use the current culture's ToString, which matches
            // double.TryParse when reading back.
            this.OpSettingsGlobal.WriteSetting("ProfiBuchen_UngebuchteRechnungen_Sortierung", string.Join("|", this.UngebuchteRechnungenSortOrder.Select(x => x.ToString()).ToArray()), UserScope.Program);
            this.OpSettingsGlobal.WriteSetting("ProfiBuchen_UngebuchteRechnungen_Breiten", string.Join("|", this.UngebuchteRechnungenColumnWidth.Select(x => x.ToString()).ToArray()), UserScope.Program);
        }

        /// <summary>
        /// formatiert Sachbearbeiter
        /// </summary>
        /// <param name="fullName"></param>
        /// <returns></returns>
        private string FormatName(string fullName)
        {
            if (string.IsNullOrWhiteSpace(fullName))
                return fullName;

            // Moves the last word to the front: "A B C" gives "C, A B". Blank names and single
            // words come back unchanged. The split is on single spaces, so a double space produces
            // an empty part.
            var parts = fullName.Split(' ');

            if (parts.Length == 1)
                return fullName;

            return $"{parts.Last()}, {string.Join(" ", parts.Take(parts.Length - 1))}";
        }
        #endregion

        #region PropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Called when [property changed].
        /// </summary>
        /// <param name="name">The name.</param>
        protected void OnPropertyChanged([CallerMemberName] string name = null)
        {
            try
            {
                // CallerMemberName fills in the calling property's name. Handler exceptions are
                // logged and not passed on to the setter.
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(name));
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }
        #endregion

        #region Backing Fields
        /// <summary>
        /// Precision fields hold the best candidate precision per field from Search, where null
        /// means no candidate. ClearFields leaves them unchanged.
        /// </summary>
        private double? _adbClrPrecision = 0;
        private System.Windows.Media.Brush _adbClr = System.Windows.Media.Brushes.White;
        private List<string> _adbOptionen = new List<string>();
        /// <summary>
        /// Account lists from the database; the Konto setter searches kontoKonten by booking key
        /// plus number.
        /// </summary>
        private List<DataModel_DatevKonten> kontoKonten = new List<DataModel_DatevKonten>();
        private List<DataModel_DatevKonten> skontoKonten = new List<DataModel_DatevKonten>();
        private double? _knrClrPrecision = 0;
        private Brush _knrClr = System.Windows.Media.Brushes.White;
        private List<string> _knrOptionen = new List<string>();
        private double? _rnrClrPrecision = 0;
        private Brush _rnrClr = System.Windows.Media.Brushes.White;
        private List<string> _rnrOptionen = new List<string>();
        private List<string> _pnrOptionen = new List<string>();
        private double? _btrgClrPrecision = 0;
        private Brush _btrgClr = System.Windows.Media.Brushes.White;
        private List<string> _betragOptionen = new List<string>();
        private double? _belegdatumClrPrecision = 0;
        private Brush __belegdatumClr = System.Windows.Media.Brushes.White;
        private List<string> _belegdatumOptionen = new List<string>();
        private double? _mwstClrPrecision = 0;
        private Brush _mwstClr = System.Windows.Media.Brushes.White;
        private List<string> _mwstOptionen = new List<string>();
        private Dictionary<string, string> _skontokonten = new Dictionary<string, string>();
        /// <summary>
        /// The booked list is the one shown at start.
        /// </summary>
        private bool _showGebuchteRechnungen = true;
        private Dictionary<string, string> _skontoKontoNummern = new Dictionary<string, string>();
        private Dictionary<string, string> _kontoKontoNummern = new Dictionary<string, string>();

        /// <summary>
        /// folder
        /// </summary>
        private string folder = "";
        /// <summary>
        /// fileName
        /// </summary>
        private string fileName = "";
        #endregion

        #region InvoiceProperties
        #region NewProperties

        #region Properties

        #region Files
        /// <summary>
        /// The selected PDF
        /// </summary>
        private Stream _documentStream;

        /// <summary>
        /// The selected HTML file
        /// </summary>
        private Stream _htmlStream;

        /// <summary>
        /// Uri of the HTML file
        /// </summary>
        private string _htmlUri;

        private InvoicePDFFile _invoiceFile;

        #endregion

        #region Specials

        /// <summary>
        /// Czurrent used recognizer level
        /// </summary>
        int _recognizerLevel;

        /// <summary>
        /// Format of the current invoice
        /// </summary>
        private EInvoiceValues.ERechnungFormat _rechnungsFormat = EInvoiceValues.ERechnungFormat.None;

        /// <summary>
        /// Information for Non-Standard PDF
        /// </summary>
        private bool _showResolutionMessage;

        /// <summary>
        /// Replaced by a new collection on every LoadFiles.
        /// </summary>
        private ObservableCollection<InvoicePDFFile> _files;
        #endregion

        #region Fields

        /// <summary>
        /// Art der Buchung
        /// </summary>
        private string _adb = "";

        /// <summary>
        /// Lieferantnummer
        /// </summary>
        private string _liefNr = "";

        /// <summary>
        /// Lieferant
        /// </summary>
        private string _lieferant = "";

        /// <summary>
        /// KundenNr
        /// </summary>
        private string _knr = "";

        /// <summary>
        /// RechnungsNr
        /// </summary>
        private string _rnr = "";

        /// <summary>
        /// ProjektNr
        /// </summary>
        private string _pnr = "";

        /// <summary>
        /// Betrag
        /// </summary>
        private double _betrag;

        /// <summary>
        /// Konto
        /// </summary>
        private string _konto;

        /// <summary>
        /// Belegdatum
        /// </summary>
        private DateTime _belegdatum = DateTime.Today;

        /// <summary>
        /// Mwst
        /// </summary>
        private double _mwst;

        /// <summary>
        /// Fälligkeitsdatum
        /// </summary>
        private DateTime _fälligdatum = DateTime.Today;

        /// <summary>
        /// Fälligkeit
        /// </summary>
        private int _fällig;

        /// <summary>
        /// Skontotage
        /// </summary>
        private int _skontotage;

        /// <summary>
        /// Skonto
        /// </summary>
        private double _skonto;

        /// <summary>
        /// Skontodatum
        /// </summary>
        private DateTime _skontodatum = DateTime.Today;

        /// <summary>
        /// Skontobetrag
        /// </summary>
        private double _skontobetrag;

        /// <summary>
        /// Skontokonto
        /// </summary>
        private string _skontokonto;

        /// <summary>
        /// Bemerkung
        /// </summary>
        private string _bemerkung;

        /// <summary>
        /// Zahlungsart
        /// </summary>
        private string _zahlungsart;

        /// <summary>
        /// Status
        /// </summary>
        private string _status;

        /// <summary>
        /// Sachbearbeiter
        /// </summary>
        private int _sachbearbeiterNummer;

        /// <summary>
        /// DMS-Bezeichnung
        /// </summary>
        private string _dmsbezeichnung;

        /// <summary>
        /// DMS-Schlagworte
        /// </summary>
        private string _dmsschlagwort;
        /// <summary>
        /// Nachkalkulation vorhanden
        /// </summary>
        private bool _nachka;

        private List<string> _artenDerBuchung = new List<string>();
        private Dictionary<string, string> _konten = new Dictionary<string, string>();
        private List<string> _zahlungsarten = new List<string>();
        private List<string> _statusse = new List<string>();
        private Dictionary<int, string> _sachbearbeiters = new Dictionary<int, string>();

        /// <summary>
        /// Beträge für Nachkalkulation
        /// </summary>
        private Projektbeträge _beträge;

        /// <summary>
        /// Beträge für Splitten
        /// </summary>
        private SplitBeträge _splitbeträge;

        /// <summary>
        /// Show Progress
        /// </summary>
        private bool _showProgress = false;

        /// <summary>
        /// Show message while correction
        /// </summary>
        private bool _showMessage = false;

        /// <summary>
        /// Show HTML
        /// </summary>
        private bool _showHtml = false;

        private double _progressProz;
        /// <summary>
        /// Counts analysis stages for ProgressNextStep; reset to 0 at the start of every
        /// AnalyzerDoWork.
        /// </summary>
        private int _progressstep;

        private GebuchteRechnung _gebuchteRechnung;

        /// <summary>
        /// Notiz für Sachbearbeiter
        /// </summary>
        private string _notiz = "";

        /// <summary>
        /// Nachkalkulation verbucht
        /// </summary>
        private bool _nachkaVerbucht = false;

        /// <summary>
        /// Nachkalkulation alssolutbetrag vorhanden
        /// </summary>
        private bool _nachkaMaterial = true;

        /// <summary>
        /// Breite der Spalten (ungebuchte Rechnungen)
        /// </summary>
        private List<double> _ungebuchteRechnungenColumnWidth;

        /// <summary>
        /// Sortierung der Spalten (ungebuchte Rechnungen)
        /// </summary>
        private List<string> _ungebuchteRechnungenSortOrder;

        private ObservableCollection<GebuchteRechnung> _gebuchteRechnungen = new ObservableCollection<GebuchteRechnung>();

        /// <summary>
        /// Starts empty and is replaced from e-invoice values.
        /// </summary>
        private List<string> _zugferdAttachments = new List<string>();

        /// <summary>
        /// Zahlungsbedingungen aus dem ERechnung-XML
        /// </summary>
        private string _zahlungsbedingungen;

        #endregion
        #endregion

        #endregion
        #endregion
    }
}
