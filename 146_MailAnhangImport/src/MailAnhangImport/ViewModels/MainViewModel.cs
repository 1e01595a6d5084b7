/*
 * Runs a WPF screen that lists e-mail attachments from one Outlook folder, keeps their processing
 * state in a database, and lets the user preview, discard or import them, or build PDFs from their
 * mails. Loading, on navigation or by command, reads mails received since a computed start date,
 * maps each mail to one entry per attachment, filters by the configured extensions, inserts
 * entries the database lacks, and shows those still marked "Abgerufen". Discarding and importing
 * first tag the Outlook mails with a category, then update the database rows, and remove the tag
 * again if the database step throws. IsBusy is raised around loading, discarding, importing and
 * PDF creation, which disables all four commands; selecting one entry loads its PDF preview.
 */
using System.Collections.ObjectModel;
using System.Windows;
using Microsoft.Extensions.Logging;
using CommunityToolkit.Mvvm.ComponentModel;
using CommunityToolkit.Mvvm.Input;
using MailAnhangImport.Contracts.Services;
using MailAnhangImport.Contracts.ViewModels;
using MailAnhangImport.Core.Contracts.Mapping;
using MailAnhangImport.Core.Contracts.Services;
using MailAnhangImport.Core.Models;
using MailAnhangImport.Models;
using Syncfusion.Pdf;

namespace MailAnhangImport.ViewModels;

public partial class MainViewModel : ObservableObject, INavigationAware, ICloseWindow
{
    #region members

    private readonly IOutlookService _outlookService;
    private readonly AppConfig _appConfig;
    private readonly IMailAnhangService _mailAnhangService;
    /// <summary>
    /// The two mappers form a chain: an Outlook MailItem becomes a Mail, and a Mail becomes a list
    /// with one MailAnhang per attachment.
    /// </summary>
    private readonly IMapper<Microsoft.Office.Interop.Outlook.MailItem, Mail> _mailItemToMailMapper;
    private readonly IMapper<Mail, List<MailAnhang>> _mailToMailAnhangMapper;
    private readonly IFileService _fileService;
    private readonly IDirectoryService _directoryService;
    private readonly ILogger<MainViewModel> _logger;
    private readonly ISfPdfDocService _pdfDocService;
    private readonly IMailService _mailService;

    #endregion

    #region properties

    /// <summary>
    /// Setting this runs the generated OnSelectedItemChanged hook, which replaces PdfDocument with
    /// a preview of the newly selected attachment.
    /// </summary>
    [ObservableProperty]
    private MailAnhang? _selectedItem;

    [ObservableProperty] 
    private PdfDocumentBase? _pdfDocument;

    /// <summary>
    /// Invoked after an import when CloseAppOnImport is set; while it is null, nothing happens.
    /// </summary>
    public Action? CloseWindow { get; set; }

    public ObservableCollection<MailAnhang> MailAnhaenge { get; } = [];

    /// <summary>
    /// Holds the view's multi-selection as plain objects; SelektierteMailAnhaenge keeps only the
    /// MailAnhang items.
    /// </summary>
    [ObservableProperty]
    private ObservableCollection<object> _selectedItems = [];

    /// <summary>
    /// Each change re-queries CanExecute on the four listed commands, so their buttons are disabled
    /// while this is true.
    /// </summary>
    [ObservableProperty]
    [NotifyCanExecuteChangedFor(nameof(MailsAbrufenCommand))]
    [NotifyCanExecuteChangedFor(nameof(VerwerfenCommand))]
    [NotifyCanExecuteChangedFor(nameof(ImportierenCommand))]
    [NotifyCanExecuteChangedFor(nameof(CreatePdfFromMailCommand))]
    private bool _isBusy;
    
    public bool CanCloseWindow { get; set; } = true;

    #endregion

    public MainViewModel(IOutlookService outlookService, AppConfig appConfig, IMailAnhangService mailAnhangService,
        IMapper<Microsoft.Office.Interop.Outlook.MailItem, Mail> mailItemToMailMapper, IMapper<Mail, List<MailAnhang>> mailToMailAnhangMapper,
        IFileService fileService, IDirectoryService directoryService, ILogger<MainViewModel> logger, 
        ISfPdfDocService pdfDocService, IMailService mailService)
    {
        _outlookService = outlookService;
        _appConfig = appConfig;
        _mailAnhangService = mailAnhangService;
        _mailItemToMailMapper = mailItemToMailMapper;
        _mailToMailAnhangMapper = mailToMailAnhangMapper;
        _fileService = fileService;
        _directoryService = directoryService;
        _logger = logger;
        _pdfDocService = pdfDocService;
        _mailService = mailService;
    }

    /// <summary>
    /// Builds a new list on every read. OnVerwerfen and OnImportieren loop over such a copy, so
    /// removing entries from MailAnhaenge during the loop does not disturb the iteration.
    /// </summary>
    public List<MailAnhang> SelektierteMailAnhaenge => SelectedItems.OfType<MailAnhang>().ToList();

    /// <summary>
    /// All four commands share the same rule: they are enabled only while no action is running.
    /// </summary>
    private bool CanMailsAbrufen => !IsBusy;
    private bool CanVerwerfen => !IsBusy;
    private bool CanImportieren => !IsBusy;
    private bool CanCreatePdfFromMail => !IsBusy;

    public bool IsDebugMode
    {
        get { return false; }
    }

    #region INavigationAware implementation

    /// <summary>
    /// async void because the navigation interface returns void; exceptions here are not observed
    /// by the caller, so they are logged here.
    /// </summary>
    public async void OnNavigatedTo(object? parameter)
    {
        // Raised before the first await, so the commands stay disabled during the initial load.
        IsBusy = true;
        try
        {
            await MailsAbrufenAsync();
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Fehler beim Abrufen der Mail-Anhänge");
        }
        finally
        {
            IsBusy = false;
        }
    }

    public void OnNavigatedFrom()
    {
    }

    #endregion
    
    #region methods

    partial void OnSelectedItemChanged(MailAnhang? value)
    {
        PdfDokumentLaden(value);
    }

    private void PdfDokumentLaden(MailAnhang? mailAnhang)
    {
        try
        {
            // Cleared first, so a non-PDF selection, a missing attachment or an exception leaves
            // no preview of the previously selected entry.
            PdfDocument = null;
            // Only names ending in ".pdf" are previewed, ignoring case; for example "Rechnung.PDF"
            // qualifies, while "scan.tif" leaves the preview empty.
            if (mailAnhang != null && mailAnhang.AttachmentFileName != null
                    && mailAnhang.AttachmentFileName.EndsWith(".pdf", StringComparison.OrdinalIgnoreCase))
            {
                var attachment = _outlookService.GetAttachment(mailAnhang.MailEntryIDNeu, mailAnhang.AttachmentFileName, mailAnhang.AttachmentIndex);
                if (attachment != null)
                {
                    _directoryService.CreateDirectory(_appConfig.TempPath);
                    // Every preview is written to the same file name under TempPath, so each
                    // selection overwrites the previous preview file before loading it.
                    var attachmentFilePath = _appConfig.TempPath + "\\PdfDocPreview.pdf";
                    attachment.SaveAsFile(attachmentFilePath);
                    PdfDocument = _pdfDocService.LoadPdfDoc(attachmentFilePath);
                }
            }
        }
        catch (Exception ex)
        {
            // Errors are only logged; the preview stays empty because it was cleared at the start.
            _logger.LogError(ex, "Fehler beim Laden des PDF-Dokuments zur Mail mit dem Betreff \"" + mailAnhang?.Subject + "\"");
        }
    }

    [RelayCommand(CanExecute = nameof(CanMailsAbrufen))]
    private async Task OnMailsAbrufen()
    {
        // The finally block resets IsBusy even when loading throws. The exception itself is not
        // caught here.
        IsBusy = true;
        try
        {
            await MailsAbrufenAsync();
        }
        finally
        {
            IsBusy = false;
        }
    }

    /// <summary>
    /// Chooses the start date in this order: the earliest received time of rows still "Abgerufen",
    /// else the latest received time on record, else midnight seven days before today. With an
    /// empty database, the filter therefore covers the last seven days plus today.
    /// </summary>
    private async Task MailsAbrufenAsync()
    {
        //Frühestes Empfangsdatum der abgerufenen Mail-Anhänge aus der Datenbank ermitteln
        DateTime? minReceivedTime = await _mailAnhangService.GetMinReceivedTimeAsync("Abgerufen");

        //Falls diese Datum nicht vorhanden ist, dann das max. Datum ermitteln
        minReceivedTime ??= await _mailAnhangService.GetMaxReceivedTimeAsync();

        //Falls dieses Datum auch nicht vorhanden ist, dann ein Datum für die aktuelle Woche ermitteln
        minReceivedTime ??= DateTime.Today.AddDays(-7);

        // The Outlook lookups run through Task.Run, off the UI thread; the later mapping and list
        // updates continue after the await.
        var folder = await Task.Run(() => _outlookService.GetFolderById(_appConfig.OutlookFolderEntryID));
        if (folder == null)
        {
            MessageBox.Show($"Das Postfach mit der ID {_appConfig.OutlookFolderEntryID} wurde nicht gefunden.", "Hinweis", MessageBoxButton.OK);
            return;
        }

        // Builds an Outlook restriction string with minute precision in the format dd.MM.yyyy
        // HH:mm. Seconds are dropped, so mails from the same minute as the start date are
        // included.
        var filter = $"[ReceivedTime] >= '{minReceivedTime.Value:dd.MM.yyyy HH:mm}'";
        var mailItems = await Task.Run(() => _outlookService.GetMails(folder.FolderPath, filter));
        var mails = new List<Mail>();
        mailItems.ForEach(mailItem => mails.Add(_mailItemToMailMapper.Create(mailItem)));

        var mailAnhaengeAusOutook = new List<MailAnhang>();
        mails.ForEach(mail => mailAnhaengeAusOutook.AddRange(_mailToMailAnhangMapper.Create(mail)));
        // Folder id, folder path and the configured import path are stamped on every entry before
        // filtering and comparing.
        foreach (var mailAnhang in mailAnhaengeAusOutook)
        {
            mailAnhang.FolderEntryIDNeu = folder.EntryID;
            mailAnhang.FolderPath = folder.FolderPath;
            mailAnhang.ImportPfad = _appConfig.ImportPath;
        }

        var fileExtensions = _appConfig.AttachmentFileExtensions?.Split(',').ToList();
        // Entries without a file name are dropped. Each configured extension is matched as "."
        // plus the extension at the end of the name, ignoring case; with "pdf,xml", "a.PDF" and
        // "b.xml" stay and "c.docx" is dropped.
        mailAnhaengeAusOutook = mailAnhaengeAusOutook.Where(x => !string.IsNullOrEmpty(x.AttachmentFileName)
            && fileExtensions.Any(fileExt => x.AttachmentFileName.EndsWith("." + fileExt, StringComparison.OrdinalIgnoreCase))).ToList();

        // An entry's identity is MailEntryIDNeu together with AttachmentIndex; Outlook entries
        // with no database row matching both are treated as new.
        var mailAnhaengeAusDb = await _mailAnhangService.GetMailAnhaengeByReceivedTimeAsync(minReceivedTime);
        var insertMailAnhaenge = mailAnhaengeAusOutook.Where(x => !mailAnhaengeAusDb.Any(y => y.MailEntryIDNeu == x.MailEntryIDNeu && y.AttachmentIndex == x.AttachmentIndex)).ToList();
        if (insertMailAnhaenge.Count > 0)
        {
            // All rows inserted in one pass share a single timestamp.
            var now = DateTime.Now;
            foreach (var mailAnhang in insertMailAnhaenge)
            {
                mailAnhang.Status = "Abgerufen";
                mailAnhang.GespeichertAm = now;
                mailAnhang.GespeichertVon = _appConfig.Benutzer;
            }
            await _mailAnhangService.InsertMailAnhaengeAsync(insertMailAnhaenge);
            // Read again after inserting, so the new rows are found in the lookup below with their
            // database RecordNr.
            mailAnhaengeAusDb = await _mailAnhangService.GetMailAnhaengeByReceivedTimeAsync(minReceivedTime);
        }

        // Only entries whose database row is missing or still "Abgerufen" are shown; "Importiert"
        // and "Verworfen" rows stay hidden. The shown objects are the Outlook-side entries, which
        // carry the database RecordNr, or 0 when no row matches.
        MailAnhaenge.Clear();
        foreach (var mailAnhang in mailAnhaengeAusOutook)
        {
            var mailAnhangAusDb = mailAnhaengeAusDb.FirstOrDefault(x => x.MailEntryIDNeu == mailAnhang.MailEntryIDNeu && x.AttachmentIndex == mailAnhang.AttachmentIndex);
            if (mailAnhangAusDb == null || mailAnhangAusDb.Status == "Abgerufen")
            {
                mailAnhang.RecordNr = mailAnhangAusDb == null ? 0 : mailAnhangAusDb.RecordNr;
                MailAnhaenge.Add(mailAnhang);
            }
        }
    }

    [RelayCommand(CanExecute = nameof(CanVerwerfen))]
    private async Task OnVerwerfen()
    {
        if (SelektierteMailAnhaenge.Count == 0)
        {
            MessageBox.Show("Bitte selektieren Sie die E-Mail-Anhänge, die Sie in verwerfen möchten.", "Kein E-Mail-Anhang selektiert", MessageBoxButton.OK, MessageBoxImage.Information);
            return;
        }

        IsBusy = true;
        var result = await MailsVerwerfenAsync(SelektierteMailAnhaenge);
        IsBusy = false;

        if (result)
        {
            MessageBox.Show("Die E-Mail-Anhänge wurden verworfen.", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information);
        }
    }

    /// <summary>
    /// Works in two phases: Outlook tagging, then one database update for the whole batch. The gray
    /// "Verworfen" category is created if missing. Mails already tagged "Importiert" do not get
    /// "Verworfen", but their rows are still set to "Verworfen". Mails Outlook cannot find are only
    /// logged and are still updated in the database. The method returns false if the update throws;
    /// on success the entries leave the list.
    /// </summary>
    private async Task<bool> MailsVerwerfenAsync(List<MailAnhang> mailAnhaenge)
    {
        if (_outlookService.GetCategory("Verworfen") == null)
        {
            _outlookService.AddCategory("Verworfen", Microsoft.Office.Interop.Outlook.OlCategoryColor.olCategoryColorGray);
        }

        foreach (var mailAnhang in mailAnhaenge)
        {
            var mailItem = _outlookService.GetMailItemByEntryID(mailAnhang.MailEntryIDNeu);
            if (mailItem != null)
            {
                if (!_outlookService.GetIsCategoryAssigned(mailItem, "Importiert"))
                {
                    _outlookService.AssignCategory(mailItem, "Verworfen");
                }
            }
            else
            {
                _logger.LogInformation($"Mail mit Betreff '{mailAnhang.Subject}' in Outlook nicht gefunden.");
            }
        }

        try
        {
            var now = DateTime.Now;
            foreach (var mailAnhang in mailAnhaenge)
            {
                mailAnhang.Status = "Verworfen";
                mailAnhang.GespeichertAm = now;
                mailAnhang.GespeichertVon = _appConfig.Benutzer;
            }
            await _mailAnhangService.UpdateMailAnhaengeAsync(mailAnhaenge);
        }
        catch (Exception ex)
        {
            _logger.LogError(ex, "Fehler beim Verwerfen der Mail-Anhänge");
            MessageBox.Show("Fehler beim Verwerfen der Mail-Anhänge\n" + ex.Message, "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);

            // The rollback removes "Verworfen" from every mail of the batch that Outlook still
            // finds.
            foreach (var mailAnhang in mailAnhaenge)
            {
                var mailItem = _outlookService.GetMailItemByEntryID(mailAnhang.MailEntryIDNeu);
                if (mailItem != null)
                {
                    _outlookService.RemoveCategoryAssignment(mailItem, "Verworfen");
                }
            }

            return false;
        }

        // Entries leave the visible list only after the database update succeeded.
        foreach (var mailAnhang in mailAnhaenge)
        {
            MailAnhaenge.Remove(mailAnhang);
        }

        return true;
    }

    [RelayCommand(CanExecute = nameof(CanImportieren))]
    private async Task OnImportieren()
    {
        if (SelektierteMailAnhaenge.Count == 0)
        {
            MessageBox.Show("Bitte selektieren Sie die E-Mail-Anhänge, die Sie importieren möchten.", "Kein E-Mail-Anhang selektiert", MessageBoxButton.OK, MessageBoxImage.Information);
            return;
        }

        IsBusy = true;
        var result = await MailsImportierenAsync(SelektierteMailAnhaenge);
        IsBusy = false;

        if (result)
        {
            MessageBox.Show($"Die E-Mail-Anhänge wurden in folgenden Ordner übertragen:\n{_appConfig.ImportPath}", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information);
        }

        // Closing depends on the setting alone, whether or not the import succeeded.
        if (_appConfig.CloseAppOnImport)
        {
            CloseWindow?.Invoke();
        }
    }

    /// <summary>
    /// Tags first: the green "Importiert" category is created if missing, and each mail that is
    /// found loses "Verworfen" and gains "Importiert". Then each attachment is saved under
    /// ImportPath, with invalid file-name characters replaced by "_" and the path made unique, and
    /// its row is updated on its own. Attachments Outlook cannot return are collected and reported,
    /// which makes the result false, and their mails keep the "Importiert" tag.
    /// </summary>
    private async Task<bool> MailsImportierenAsync(List<MailAnhang> mailAnhaenge)
    {
        if (_outlookService.GetCategory("Importiert") == null)
        {
            _outlookService.AddCategory("Importiert", Microsoft.Office.Interop.Outlook.OlCategoryColor.olCategoryColorGreen);
        }

        foreach (var item in mailAnhaenge)
        {
            var mailItem = _outlookService.GetMailItemByEntryID(item.MailEntryIDNeu);
            if (mailItem != null)
            {
                _outlookService.RemoveCategoryAssignment(mailItem, "Verworfen");
                _outlookService.AssignCategory(mailItem, "Importiert");
            }
            else
            {
                _logger.LogInformation($"Mail mit Betreff '{item.Subject}' in Outlook nicht gefunden.");
            }
        }

        // These are declared outside the try so the catch knows which entry failed and which file
        // to delete. filePath is reset for each entry, so a file from an earlier, finished entry
        // is never deleted.
        List<MailAnhang> mailAnhaengeFehler = [];
        MailAnhang? mailAnhang = null;
        string filePath = "";

        try
        {
            var now = DateTime.Now;

            foreach (var item in mailAnhaenge)
            {
                mailAnhang = item;
                filePath = "";
                var attachment = _outlookService.GetAttachment(mailAnhang.MailEntryIDNeu, mailAnhang.AttachmentFileName, mailAnhang.AttachmentIndex);
                if (attachment != null)
                {
                    _directoryService.CreateDirectory(_appConfig.ImportPath);
                    var attachmentFileName = _fileService.ReplaceInvalidFileNameChars(mailAnhang.AttachmentFileName, "_");
                    filePath = _appConfig.ImportPath + "\\" + attachmentFileName;
                    filePath = _fileService.CreateUniqueFilePath(filePath);
                    attachment.SaveAsFile(filePath);
                    mailAnhang.Status = "Importiert";
                    mailAnhang.ImportPfad = _appConfig.ImportPath;
                    mailAnhang.GespeichertAm = now;
                    mailAnhang.GespeichertVon = _appConfig.Benutzer;
                    // Each attachment is stored on its own, so on an exception the attachments
                    // handled before it stay imported; the current one and those after it are rolled back.
                    await _mailAnhangService.UpdateMailAnhangAsync(mailAnhang);
                    MailAnhaenge.Remove(mailAnhang);
                }
                else
                {
                    mailAnhaengeFehler.Add(mailAnhang);
                }
            }
        }
        catch (Exception ex)
        {
            var message = $"Fehler beim Importieren des Mail-Anhangs (Betreff: {mailAnhang?.Subject})";
            _logger.LogError(ex, message);
            MessageBox.Show($"{message}\n{ex.Message}", "Fehlermeldung", MessageBoxButton.OK, MessageBoxImage.Error);

            // The attachment that failed and those not yet handled lose their "Importiert" tag;
            // earlier ones were already saved and recorded.
            if (mailAnhang != null)
            {
                // Skip starts at the failing entry; for example, with five entries and the third
                // failing, entries three to five lose the tag.
                foreach (var offen in mailAnhaenge.Skip(mailAnhaenge.IndexOf(mailAnhang)))
                {
                    var mailItem = _outlookService.GetMailItemByEntryID(offen.MailEntryIDNeu);
                    if (mailItem != null)
                    {
                        _outlookService.RemoveCategoryAssignment(mailItem, "Importiert");
                    }
                }
            }

            // Only a file that exists at the failing entry's path is deleted. If deletion fails,
            // that is logged but not shown to the user.
            if (_fileService.FileExists(filePath) && !_fileService.TryDeleteFile(filePath, out Exception? deleteEx))
            {
                _logger.LogError(deleteEx, $"Datei {filePath} konnte nicht gelöscht werden");
            }
            return false;
        }

        // Attachments that could not be returned stay in the list, and the message names each one
        // by file name and subject.
        if (mailAnhaengeFehler.Count > 0)
        {
            MessageBox.Show($"Folgende Mail-Anhänge konnten nicht importiert werden:\n{string.Join('\n', mailAnhaengeFehler.Select(x => $"{x.AttachmentFileName} (Betreff: {x.Subject})"))}", "Achtung", MessageBoxButton.OK, MessageBoxImage.Information);
            return false;
        }

        return true;
    }

    /// <summary>
    /// For each selected entry, the mail is fetched and mapped again, and a PDF is written to
    /// TempPath only when CheckSubjectHasPrjNrAsync returns true. The file name is the subject with
    /// invalid characters replaced and ".pdf" appended, made unique. Two selected attachments of
    /// the same mail therefore produce two PDFs under different names. No message is shown when the
    /// loop finishes.
    /// </summary>
    [RelayCommand(CanExecute = nameof(CanCreatePdfFromMail))]
    private async Task OnCreatePdfFromMail()
    {
        IsBusy = true;
        foreach (var mailAnhang in SelektierteMailAnhaenge)
        {
            var mailItem = _outlookService.GetMailItemByEntryID(mailAnhang.MailEntryIDNeu);
            if (mailItem != null)
            {
                var mail = _mailItemToMailMapper.Create(mailItem);
                if (await _mailService.CheckSubjectHasPrjNrAsync(mail))
                {
                    _directoryService.CreateDirectory(_appConfig.TempPath);
                    var fileName = _fileService.ReplaceInvalidFileNameChars(mailAnhang.Subject, "_");
                    var filePath = _fileService.CreateUniqueFilePath(_appConfig.TempPath + "\\" + fileName + ".pdf");
                    _pdfDocService.CreatePdfFromMail(filePath, mail);
                }
            }
            else
            {
                _logger.LogInformation($"Mail mit Betreff '{mailAnhang.Subject}' in Outlook nicht gefunden.");
            }
        }
        IsBusy = false;
    }

    #endregion
}
