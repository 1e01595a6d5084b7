/*
 * Polls the monitored mail folders in an endless background loop, with a 60-second pause between
 * cycles. It picks out mails whose subject matches a regex built from the selected delimiters and
 * copies each one into the Outlook folder of the matching company project. For each mail the path
 * is: subject normalisation, number extraction, prefix resolution against all stored project
 * numbers, lookup of the owning companies, folder lookup, copy, then a sync of that project
 * folder. The root folders and delimiter lists are read in the constructor and shared with the
 * loop, so they must be set before the loop starts. Every 30th cycle, starting with the first, all
 * monitored project folders are also synced.
 */
using Calvario.OutlookConnector.Contract;
using Calvario.OutlookConnector.Contract.Models;
using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime;
using System.Text.RegularExpressions;
using System.Threading.Tasks;
using System.Windows;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Data.Repositories.VelvelorGlobal;
using WinMailPro.Models;

namespace WinMailPro.Service
{
    public class MailDetectionService
    {
        #region Properties

        private readonly IOutlookHandler _outlookHandler;
        private readonly ILogger<MailDetectionService> _iLogger;
        private readonly SettingsService _settingsService;
        private readonly MiscService _miscService;
        private readonly IDBService _iDBService;
        private readonly FirmenRepository _firmenRepository;
        private readonly IDMSSyncService _dMSSyncService;

        private List<string> _allDelimiters;

        /// <summary>
        /// Refreshed from settings by RefreshAllDelimiters; the detection cycle builds its regex
        /// from SelectedDelimiters, not from this list.
        /// </summary>
        public List<string> AllDelimiters
        {
            get { return _allDelimiters; }
            set { _allDelimiters = value; }
        }

        private List<string> _selectedDelimiters;

        /// <summary>
        /// Read again at the start of every cycle, so assigning a new list takes effect from the
        /// next cycle on.
        /// </summary>
        public List<string> SelectedDelimiters
        {
            get { return _selectedDelimiters; }
            set { _selectedDelimiters = value; }
        }

        /// <summary>
        /// Clearing it stops the loop, which checks it before and after each cycle. A stop takes
        /// effect once the running cycle or the running 60-second delay ends.
        /// </summary>
        private bool _emailDetectionRunning = true;
        /// <summary>
        /// Pause between the end of one cycle and the start of the next, so cycles start 60 s plus
        /// their own run time apart.
        /// </summary>
        private int _emailSampleRateInMS = 60000;
        /// <summary>
        /// Used as a modulus on a counter that starts at 0, so cycles 0, 30, 60 and so on sync.
        /// With 60 s pauses that is roughly every half hour, stretched by cycle run time.
        /// </summary>
        private int _olFolderSampleRateInMin = 30; //every 30th email sync cycle call SyncMailsInOLFolder

        public bool EmailDetectionRunning
        {
            get { return _emailDetectionRunning; }
            set { _emailDetectionRunning = value; }
        }

        /// <summary>
        /// Filled once in the constructor and only read afterwards; empty if Outlook could not be
        /// read then.
        /// </summary>
        private List<Folder> _olAccountRootFolders;

        public List<Folder> OLAccountRootFolders
        {
            get { return _olAccountRootFolders; }
        }

        private int _lookBackWeeksSelected;

        /// <summary>
        /// Converted to days by IntWeeksToTimeSpan on every cycle; the constructor sets 1, which
        /// gives 7 days.
        /// </summary>
        public int LookBackWeeksSelected
        {
            get { return _lookBackWeeksSelected; }
            set { _lookBackWeeksSelected = value; }
        }

        #endregion Properties

        #region Constructor

        public MailDetectionService(IOutlookHandler iOutlookHandler, ILogger<MailDetectionService> iLogger, SettingsService settingsService, MiscService miscService, IDBService dbService, FirmenRepository firmenRepository, IDMSSyncService dmsSyncService)
        {
            _outlookHandler = iOutlookHandler;
            _iLogger = iLogger;
            _settingsService = settingsService;
            _miscService = miscService;
            _iDBService = dbService;
            _firmenRepository = firmenRepository;
            _dMSSyncService = dmsSyncService;

            // Must happen before the loop starts, since GetMonitoredMailBoxes walks this list on
            // every cycle.
            _olAccountRootFolders = GetOlAccountRootFolders();

            AllDelimiters = _settingsService.GetAllDelimitersFromDB();

            LookBackWeeksSelected = 1;

            var sel_delimiters = _settingsService.GetSelectedDelimitersFromDB();
            SelectedDelimiters = sel_delimiters.selectedDelimiters;
            var sel_delimiters_error = sel_delimiters.error;
            // A failed read is only logged; SelectedDelimiters keeps whatever list the tuple
            // carried.
            if (sel_delimiters_error != null)
            {
                _iLogger.LogError(sel_delimiters_error.Message);
            }
            // Fire and forget
            _ = StartEmailDetectionLoop();
        }

        #endregion Constructor

        #region Private Functions

        /// <summary>
        /// Matches stored entry IDs only against subfolders one level below each account root,
        /// naming each mailbox after its root folder; deeper folders are never found. An ID stored
        /// twice yields two MailBox objects. New MailBox objects are built on every call.
        /// </summary>
        private List<MailBox> GetMonitoredMailBoxes()
        {
            var monitoredMailBoxesEntryIds = _settingsService.GetMonitoredOLFolderIds();
            var mailFolderEntryIDs = monitoredMailBoxesEntryIds.mailFolderEntryIds;

            var _exception = monitoredMailBoxesEntryIds.error;
            // On a settings error the user sees a message box and the cycle proceeds with no
            // mailboxes.
            if (_exception != null)
            {
                mailFolderEntryIDs = new List<string>();
                _iLogger.LogCritical(_exception.Message);
                MessageBox.Show($"Fehler beim abrufen von ausgewählten Postfächern zum Überwachen.\n\n{_exception.Message}\n\n{_exception.InnerException?.Message}", "WinMailPro - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return new List<MailBox>();
            }
            var mailBoxes = new List<MailBox>();
            foreach (var rootFolder in _olAccountRootFolders)
            {
                foreach (var subFolder in rootFolder.SubFolders)
                {
                    foreach (var stored_entryId in mailFolderEntryIDs)
                    {
                        if (subFolder.EntryID == stored_entryId)
                        {
                            var newMailBox = new MailBox(subFolder.EntryID, rootFolder.Name);
                            mailBoxes.Add(newMailBox);
                        }
                    }
                }
            }
            return mailBoxes;
        }

        /// <summary>
        /// Returns an empty list instead of null when Outlook reports an error or no folders, after
        /// logging and a message box, so callers can iterate it directly.
        /// </summary>
        private List<Folder> GetOlAccountRootFolders()
        {
            var (folders, error) = _outlookHandler.GetAllMailFolders();
            if (error is not null || folders == null)
            {
                _iLogger.LogCritical(error?.Exception, error?.ErrorType.ToString() + ": " + error?.Exception?.Message);
                MessageBox.Show($"Fehler beim abrufen von Outlook\n\n{error?.Exception?.Message}\n\n{error?.Exception?.InnerException?.Message}", "WinMailPro - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return new List<Folder>();
            }
            return folders;
        }

        /// <summary>
        /// Started by the constructor without awaiting. Everything up to the first await that does
        /// not complete synchronously runs on the constructor's thread before the constructor
        /// returns, including the first mailbox lookup and any message box it shows.
        /// </summary>
        public async Task StartEmailDetectionLoop()
        {
            try
            {
                _iLogger.LogError("starting detection");
            }
            catch (Exception ex)
            {
                System.Windows.MessageBox.Show($"Fehler beim Starten der Email-Erfassung\n\n{ex.Message}\n\n{ex.InnerException?.Message}", "WinMailPro - Fehler", MessageBoxButton.OK, MessageBoxImage.Error);
                return;
            }
            var olUeberwachungCounter = 0;

            while (true)
            {
                if (_emailDetectionRunning == false)
                {
                    _iLogger.LogError("stopping detection");
                    break;
                }
                // Exceptions from a cycle are caught and logged, so one failing cycle does not end
                // the loop.
                try
                {
                    // The look-back and delimiters are read fresh here, so changes made through
                    // the properties apply to the next cycle.
                    await DetectAndHandleEmails(IntWeeksToTimeSpan(_lookBackWeeksSelected), _selectedDelimiters);
                    if (olUeberwachungCounter % _olFolderSampleRateInMin == 0)
                    {
                        await SyncMailsInOLFolder();
                    }
                }
                catch (Exception ex)
                {
                    _iLogger.LogError(ex, "Error during email detection cycle: " + ex.Message);
                }

                // Checked again so a stop requested during the cycle ends the loop without waiting
                // another 60 s.
                if (_emailDetectionRunning == false) { return; }
                await Task.Delay(_emailSampleRateInMS);
                olUeberwachungCounter++;
            }
        }

        /// <summary>
        /// Failed folders are logged one by one and then as one comma-joined summary; nothing is
        /// rethrown.
        /// </summary>
        private async Task SyncMailsInOLFolder()
        {
            var exceptions = await _dMSSyncService.SyncAllOLUeberwachungsOrdner();
            if (exceptions.Count > 0)
            {
                foreach (var ex in exceptions) { _iLogger.LogError(ex.Message, ex.StackTrace); }
                _iLogger.LogError("Errors during OL folder sync: " + string.Join(", ", exceptions.Select(e => e.Message)));
            }
        }

        /// <summary>
        /// Works in two passes: the first collects filtered mails from every monitored mailbox, the
        /// second handles each collected mail. A failure for one mail is logged and only that mail
        /// is skipped. The same regex string is used by Outlook to filter and by MiscService to
        /// extract the number.
        /// </summary>
        public async Task DetectAndHandleEmails(TimeSpan lookbackPeriod, List<string> delimiters)
        {
            var startTimeSaveEmailsInDMS = DateTime.Now;
            var mailBoxes = GetMonitoredMailBoxes();
            string regExFilter = BuildRegExStringFromDelimiters(delimiters);
            _iLogger.LogInformation("before GetFilteredMailsFromFolder with regex: " + regExFilter);
            DateTime startGetFilteredMails = DateTime.Now;

            foreach (var mailBox in mailBoxes)
            {
                _iLogger.LogInformation("before GetFilteredMailsFromFolder for " + mailBox.Name + " with folderEntryId: " + mailBox.FolderEntryId);
                try
                {
                    // A non-empty error list discards this mailbox's mails for the cycle, even if
                    // some mails came back.
                    var (filteredMails, errorList) = _outlookHandler.GetFilteredMailsFromFolder(mailBox.FolderEntryId, lookbackPeriod, regExFilter);
                    if (errorList.Count > 0)
                    {
                        foreach (var error in errorList)
                        {
                            _iLogger.LogError(error.Exception, error.ErrorType.ToString() + ": " + error.Exception.Message);
                        }
                        continue;
                    }
                    mailBox.MailList.AddRange(filteredMails);
                }
                catch (Exception ex)
                {
                    _iLogger.LogError("error when looking into looking " + mailBox.Name);
                    _iLogger.LogError(ex.Message + ex.StackTrace);
                }
            }
            DateTime endGetFilteredMails = DateTime.Now;
            _iLogger.LogInformation($"Time taken to get filtered mails: {endGetFilteredMails - startGetFilteredMails}");

            _iLogger.LogInformation("before copy mails ");
            foreach (var mailBox in mailBoxes)
            {
                for (int i = 0; i < mailBox.MailList.Count; i++)
                {
                    var mail = mailBox.MailList[i];
                    DateTime startMailVerschiebung = DateTime.Now;
                    _iLogger.LogInformation("before GetPrjIdFromMailSubject ");

                    // Removes one space after "Projekt" so the subject lines up with the pattern
                    // built for the "Velvelor" delimiter.
                    NormMailSubjectWithProjekt(ref mail);
                    // Example with only the keyword delimiter selected: "Re: Projekt P4711
                    // Angebot" becomes "Re: ProjektP4711 Angebot", the optional P is consumed, and
                    // capture group 1 yields "4711". No match gives null.
                    string? prjNr = _miscService.GetPrjIdFromMailSubject(mail.Subject, regExFilter);

                    if (prjNr == null)
                    {
                        _iLogger.LogInformation("No valid project number found from mail subject: " + mail.Subject);
                        continue;
                    }

                    _iLogger.LogInformation("before ResolvePrjNr ");
                    (prjNr, var ex) = await ResolvePrjNr(prjNr);
                    if (ex != null) { _iLogger.LogInformation(ex.Message, ex.StackTrace); continue; }

                    _iLogger.LogInformation("before ResolvGetFirmenNrFromPrjNrePrjNr ");
                    // Collects every company whose project list contains the resolved number
                    // exactly.
                    var (firmNrWithPrjNrMatch, error) = await GetFirmenNrFromPrjNr(prjNr);
                    if (error != null) { _iLogger.LogError(error.Message); continue; }

                    if (firmNrWithPrjNrMatch.Count == 0)
                    {
                        _iLogger.LogInformation("No valid company found for project number: " + prjNr);
                        continue;
                    }
                    // Several owners are ambiguous; the first company in repository order is used
                    // and the rest only logged.
                    if (firmNrWithPrjNrMatch.Count > 1)
                    {
                        _iLogger.LogInformation(
                        $"More than one valid company found for project number: {prjNr}. " +
                        $"The companies are : " +
                        $"{string.Join(", ", firmNrWithPrjNrMatch.Select(c => $"'{c}'"))} ");
                        firmNrWithPrjNrMatch = new List<int> { firmNrWithPrjNrMatch.First() };
                    }
                    var (olFolderId, err) = await _iDBService.GetProjectOLFolderID(firmNrWithPrjNrMatch[0], prjNr);
                    if (err != null)
                    {
                        _iLogger.LogError(err.Message);
                        continue;
                    }

                    var errror = _outlookHandler.CopyMailToOLFolder(mail.EntryId, olFolderId, lookbackPeriod);
                    if (errror != null)
                    {
                        // Continue inside each case leaves the switch and moves to the next mail,
                        // so a failed copy never reaches the folder sync below. A mail that
                        // already exists is logged only as information.
                        switch (errror.ErrorType)
                        {
                            case OCErrorType.NoOutlookProjectFolder:
                            {
                                var msg = errror.ErrorType.ToString() + ": " + errror.Exception.Message.ToString() + " .The Project folder with the project id: " + prjNr + " does not exist!";
                                _iLogger.LogError(errror.Exception, msg);
                                continue;
                            }
                            case OCErrorType.MailAlreadyExists:
                            {
                                _iLogger.LogInformation($" .The mail with the subject: {mail.Subject} and Firmen number {firmNrWithPrjNrMatch[0]} already exists in the target folder!");
                                continue;
                            }
                            default:
                            {
                                var msg = errror.ErrorType.ToString() + ": " + errror.Message + " /// " + errror.Exception.Message.ToString();
                                _iLogger.LogError(errror.Exception, msg);
                                continue;
                            }
                        }
                    }
                    // Syncs the target project folder only after a successful copy. The per-mail
                    // timing is logged only when that sync succeeds.
                    var exc = await _dMSSyncService.StartOLFolderSync(firmNrWithPrjNrMatch[0], prjNr);
                    if (exc != null)
                    {
                        _iLogger.LogError(exc.Message);
                        continue;
                    }
                    else
                    {
                        DateTime endMailVerschiebung = DateTime.Now;
                        _iLogger.LogInformation($"Time taken to copied mail to project folder: {endMailVerschiebung - startMailVerschiebung}");
                    }
                }
            }
            // Measures the whole call, both collection and handling.
            DateTime startTimeSaveEmailsInDMSNow = DateTime.Now;
            _iLogger.LogInformation($"Time taken to save emails in DMS: {startTimeSaveEmailsInDMSNow - startTimeSaveEmailsInDMS}");
        }

        /// <summary>
        /// Builds one case-insensitive alternation with one capture group per delimiter, so group
        /// i+1 holds the number for delimiter i. Plain delimiters are escaped and may be followed
        /// by P or R. The capture runs until the first character outside its class, such as a
        /// space. Example for the keyword and "Nr.": (?i)Projekt\s*[PR]?(...)|Nr\.[PR]?(...). An
        /// empty list gives just (?i), which matches any subject without capturing anything.
        /// </summary>
        private string BuildRegExStringFromDelimiters(List<string> delimiters)
        {
            string regEx = "(?i)";
            for (var i = 0; i < delimiters.Count; i++)
            {
                string str = "";
                // "Velvelor" is a keyword, not literal text: it matches "Projekt" with optional
                // whitespace and an optional P or R.
                if (delimiters[i] == "Velvelor")
                {
                    str = @"Projekt\s*[PR]?";
                }
                else
                {
                    str = Regex.Escape(delimiters[i]) + @"[PR]?";
                }
                regEx += str;

                string detection_string_pattern = @"([a-zA-Z0-9_\~“#%&*:<>?/{|}]+)";
                regEx += detection_string_pattern;

                if (i < delimiters.Count - 1)
                {
                    regEx += "|";
                }
            }
            return regEx;
        }

        /// <summary>
        /// Looks only at the first, case-sensitive occurrence and removes at most one space
        /// directly after it. The subject is changed on the local mail variable passed by
        /// reference.
        /// </summary>
        private void NormMailSubjectWithProjekt(ref Mail mail)
        {
            if (mail.Subject.Contains("Projekt"))
            {
                var index = mail.Subject.IndexOf("Projekt") + ("Projekt".Length);
                if (index < mail.Subject.Length && mail.Subject[index].CompareTo(' ') == 0)
                {
                    mail.Subject = mail.Subject.Remove(index, 1);
                }
            }
        }

        #endregion Private Functions

        #region Public Functions

        /// <summary>
        /// Example: 1 week gives 7 days, 4 weeks give 28 days.
        /// </summary>
        private static TimeSpan IntWeeksToTimeSpan(int weeks)
        {
            return new TimeSpan(weeks * 7, 0, 0, 0);
        }

        /// <summary>
        /// Only the stored list is reread; the detection regex does not use it.
        /// </summary>
        public void RefreshAllDelimiters()
        {
            _allDelimiters = _settingsService.GetAllDelimitersFromDB();
        }

        public void RefreshAllSelectedDelimiters()
        {
            var selected_delimiters = _settingsService.GetSelectedDelimitersFromDB();
            _selectedDelimiters = selected_delimiters.selectedDelimiters;
        }

        #endregion Public Functions

        #region Regex Detection methods

        /// <summary>
        /// Searches companies and their projects in database order and stops at the first project
        /// number that starts with the subject number. For example, subject 4711 with 47110 stored
        /// before 4711 returns 47110. Any database error ends the search with an empty number and
        /// that error.
        /// </summary>
        private async Task<(string prjNr, Exception? error)> ResolvePrjNr(string subjectPrjNr)
        {
            var (firmenNrs, fehler) = await _iDBService.GetAllVelvelorFirmenNrs();
            if (fehler != null)
            {
                return ("", fehler);
            }
            foreach (var firmenNr in firmenNrs)
            {
                var (prjNrs, fehler1) = await _iDBService.GetAllPrjNrFromFirma(firmenNr);
                if (fehler1 != null)
                {
                    return ("", fehler1);
                }
                foreach (var prjNr in prjNrs)
                {
                    if (prjNr.StartsWith(subjectPrjNr))
                    {
                        return (prjNr, null);
                    }
                }
            }
            return ("", new Exception("No Project number found for partial PrjNJr " + subjectPrjNr));
        }

        /// <summary>
        /// Company numbers come synchronously from the repository, and matches are exact. Every
        /// owning company is collected, but one failed project query discards all matches. An empty
        /// company list is reported as an error.
        /// </summary>
        private async Task<(List<int> firmNrWithPrjNrMatch, Exception? error)> GetFirmenNrFromPrjNr(string prj)
        {
            var (firmenNrs, error) = _firmenRepository.GetAllVelvelorFirmenNrs();
            if (error != null)
            {
                return (new List<int>(), error);
            }
            if (firmenNrs.Count == 0)
            {
                return (new List<int>(), new Exception("No company numbers found in the database"));
            }

            var firmNrWithPrjNrMatch = new List<int>();
            foreach (var firmenNr in firmenNrs)
            {
                var (projekt_nrs, error1) = await _iDBService.GetAllPrjNrFromFirma(firmenNr);
                if (error1 != null)
                {
                    return (new List<int>(), error1);
                }
                if (projekt_nrs.Contains(prj))
                {
                    firmNrWithPrjNrMatch.Add(firmenNr);
                }
            }

            return (firmNrWithPrjNrMatch, null);
        }

        #endregion Regex Detection methods
    }
}
