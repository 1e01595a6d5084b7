/*
 * Keeps the delimiter lists and the selected mailbox folder IDs in the settings store under the
 * WinMailPro section, as comma-joined strings written in user scope. Reads turn a missing value
 * into an empty list and report no error. Reading the full delimiter list writes a default when
 * nothing usable is stored, and that also replaces the selected list.
 */
using Calvario.Configuration.Contract;

using Microsoft.Extensions.Logging;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Helpers;
using WinMailPro.Models;

namespace WinMailPro.Service
{
    public class SettingsService
    {
        private ISettings _iSettings;
        private ILogger<SettingsService> _iLogger;
        private SqlServerSettings _sqlServerSettings;
        private IDBService? iDBService;

        public SettingsService(ISettings iSettings, ILogger<SettingsService> iLogger, SqlServerSettings sqlServerSettings, IDBService? iDBService)
        {
            _iSettings = iSettings;
            _iLogger = iLogger;
            _sqlServerSettings = sqlServerSettings;
        }

        #region Delimiters

        private (List<SelectedDelimiterSetting>, Exception? error) GetAllSelectedDelimiterFromDB()
        {
            var list = new List<SelectedDelimiterSetting>();
            return (list, null);
        }

        /// <summary>
        /// The boolean result of the read is not used; a missing setting becomes an empty list
        /// through ConvertToList, and the error is always null.
        /// </summary>
        public (List<string> selectedDelimiters, Exception? error) GetSelectedDelimitersFromDB()
        {
            _iSettings.TryReadSetting("WinMailPro", "Selected_Delimiter", out string? selectedDelimiters);
            return (ConvertToList(selectedDelimiters), null);
        }

        /// <summary>
        /// Seeds "Velvelor" as the only delimiter, and selects it, when the setting is missing or
        /// empty, so detection always has at least one pattern after this call.
        /// </summary>
        public List<string> GetAllDelimitersFromDB()
        {
            _iSettings.TryReadSetting("WinMailPro", "delimiters", out string? delimiters);
            if (delimiters == null)
            {
                var delimitersTmp = new List<string> { "Velvelor" };
                SaveAllDelimiters(delimitersTmp);
                var selectedDelimiters = new List<string> { "Velvelor" };
                SaveSelectedDelimiters(selectedDelimiters);
                return new List<string> { "Velvelor" };
            }
            else
            {
                var allDelimiters = ConvertToList(delimiters);
                if (allDelimiters.Count == 0)
                {
                    // Reached when the stored value is an empty string; writing the default
                    // replaces both keys.
                    allDelimiters.Add("Velvelor");
                    SaveAllDelimiters(allDelimiters);
                    var selectedDelimiters = new List<string> { "Velvelor" };
                    SaveSelectedDelimiters(selectedDelimiters);
                }

                return allDelimiters;
            }
        }

        /// <summary>
        /// A delimiter that contains a comma comes back as two entries on the next read.
        /// </summary>
        public void SaveAllDelimiters(List<string> delimiters)
        {
            string delimitersString = ConvertToString(delimiters);
            _iSettings.WriteSetting("WinMailPro", "delimiters", delimitersString, UserScope.User);
        }

        public void SaveSelectedDelimiters(List<string> selectedDelimiters)
        {
            // Selections are saved in user scope, like the full delimiter list.
            _iSettings.WriteSetting("WinMailPro", "Selected_Delimiter", ConvertToString(selectedDelimiters), UserScope.User);
        }

        /// <summary>
        /// Removes only the first equal entry from the caller's list, which is changed in place,
        /// then rewrites the whole list. The selected list is left as is, so a deleted delimiter
        /// can stay selected.
        /// </summary>
        public void DeleteDelimiter(string toBeDeleteDelimiter, List<string> allDelimiters)
        {
            allDelimiters.Remove(toBeDeleteDelimiter);
            SaveAllDelimiters(allDelimiters);
        }

        #endregion Delimiters

        #region Outlook Folder

        /// <summary>
        /// Always returns null. An empty list is stored as an empty string, which reads back as no
        /// monitored folders.
        /// </summary>
        public Exception? SafeOLMailBoxSelection(List<string> OLFolderIDs)
        {
            _iSettings.WriteSetting("WinMailPro", "Selected_Mailboxes", ConvertToString(OLFolderIDs), UserScope.User);
            return null;
        }

        public (List<string> mailFolderEntryIds, Exception? error) GetMonitoredOLFolderIds()
        {
            // A missing setting means that no mailbox is monitored.
            _iSettings.TryReadSetting("WinMailPro", "Selected_Mailboxes", out string? mailFolderEntryIds);
            if (mailFolderEntryIds == null)
            {
                return (new List<string>(), null);
            }
            return (ConvertToList(mailFolderEntryIds), null);
        }

        private (List<OlFolderSelectionSettings>, Exception? error) GetAllOlFolderSelectionSettingsFromDB()
        {
            _iSettings.TryReadSetting("WinMailPro", "Selected_Mailboxes", out string? selectedMailboxes);
            if (selectedMailboxes == null)
            {
                return (new List<OlFolderSelectionSettings>(), null);
            }
            var list = new List<OlFolderSelectionSettings>();
            return (list, null);
        }

        #endregion Outlook Folder

        #region Zeitraum

        public void saveSelectedLookBackPeriod(int lookBackPeriod)
        {
        }

        #endregion Zeitraum

        #region List and String handling

        /// <summary>
        /// Example: ["A", "Nr."] gives "A,Nr."; null or an empty list gives an empty string.
        /// </summary>
        public static string ConvertToString(List<string> stringList)
        {
            var separator_string = ",";
            if (stringList == null || !stringList.Any())
                return string.Empty;
            return string.Join(separator_string.ToString(), stringList);
        }

        /// <summary>
        /// Splits on every comma without trimming, so "a, b" gives "a" and " b", and "a,,b" has an
        /// empty middle entry.
        /// </summary>
        public static List<string> ConvertToList(string singleString)
        {
            if (string.IsNullOrEmpty(singleString))
                return new List<string>();
            return singleString.Split(",").ToList();
        }

        #endregion List and String handling
    }
}
