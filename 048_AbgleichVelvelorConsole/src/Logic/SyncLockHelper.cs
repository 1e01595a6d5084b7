/*
 * Decides whether a run may start and holds the lock for it while it runs. AquireSyncPermission
 * checks the stored start time first, then tries the lock without waiting, and keeps the handle
 * that ResetSyncPermission later disposes. SyncTimeInterval has the form "days", "days time" or
 * "days time1 time2". Both HasNextSyncStartTimeReached and WriteNextSyncStartTime turn it into a
 * new NextSyncStartTime in the global settings database. Program calls WriteNextSyncStartTime
 * after a granted acquire and ResetSyncPermission in its finally block.
 */
using System;
using AbgleichVelvelor.Shared;
using Calvario.Configuration;
using Medallion.Threading;
using Medallion.Threading.FileSystem;

namespace AbgleichVelvelor.Console.Logic
{
    /// <summary>
    /// Guards a run by two conditions: the stored next start time and an exclusive file lock named
    /// "AbgleichVelvelor".
    /// </summary>
    public class SyncLockHelper
    {
        /// <summary>
        /// Every instance asks the provider for this same name, so at most one holder at a time per
        /// lock provider.
        /// </summary>
        private const string SyncLockName = "AbgleichVelvelor";

        private readonly ILogger _logger;
        private readonly IDistributedLockProvider _syncProvider;
        /// <summary>
        /// Null until a lock is acquired; only AquireSyncPermission sets it.
        /// </summary>
        private IDistributedSynchronizationHandle? _syncHandle;
        private readonly UserDbSettings _settings;

        public SyncLockHelper(ILogger logger, IDistributedLockProvider syncProvider, UserDbSettings settings)
        {
            _logger = logger;
            _syncProvider = syncProvider;
            _settings = settings;
        }

        /// <summary>
        /// Fordert die Berechtigung zum Abgleich-Vorgang
        /// </summary>
        public bool AquireSyncPermission()
        {
            // When this check passes it has already stored a new NextSyncStartTime, even if the
            // lock below is then not obtained.
            if (!HasNextSyncStartTimeReached()) return false;

            // TimeSpan.Zero makes this a single attempt; a lock held elsewhere gives null at once
            // instead of waiting.
            IDistributedSynchronizationHandle? handle = _syncProvider.TryAcquireLock(SyncLockName, TimeSpan.Zero);
            if (handle == null) return false;

            _syncHandle = handle;
            return true;
        }

        /// <summary>
        /// Gibt die Berechtigung zum Abgleich-Vorgang frei
        /// </summary>
        public void ResetSyncPermission()
        {
            // Disposing the handle releases the lock; without a handle only the separator lines
            // are written.
            if (_syncHandle != null) _syncHandle.Dispose();

            _logger.Log($" ------ ", Severity.Debug);
            _logger.Log($" ------ ", Severity.Debug);
            _logger.Log($" ------ ", Severity.Debug);
            _logger.Log($" ------ ", Severity.Debug);
            _logger.Log($" ------ ", Severity.Debug);
        }

        /// <summary>
        /// Returns false only when a stored NextSyncStartTime exists and lies after now. In every
        /// other case it returns true, and when the interval parses it first stores a new start
        /// time computed by the same rules as WriteNextSyncStartTime.
        /// </summary>
        public bool HasNextSyncStartTimeReached()
        {
            // A missing or unreadable stored time counts as reached.
            if (_settings.TryReadDbSetting<DateTime>(SyncGlobalSetting.NextSyncStartTime, out DateTime storedNextSyncStartTime))
            {
                DateTime currentDateTime = DateTime.Now;
                int diff = DateTime.Compare(currentDateTime, storedNextSyncStartTime);
                if (diff < 0)
                {
                    return false;
                }

            }
            _settings.TryReadDbSetting<string>(SyncGlobalSetting.SyncTimeInterval, out string syncTimeInterval);
            // A missing or empty interval is treated as "1", one day ahead.
            if (string.IsNullOrEmpty(syncTimeInterval))
            {
                syncTimeInterval = "1";
            }

            // Split on single spaces, so a double space yields an empty part and that branch
            // stores nothing; more than three parts match no case and store nothing either.
            string[] values = syncTimeInterval.Split(' ');
            switch (values.Length)
            {
                case 1:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        if (daysParse)
                        {
                            // Example: "1" gives midnight at the start of tomorrow; "0" gives
                            // midnight today, which has already passed.
                            DateTime nextSyncStartTime = DateTime.Now.AddDays(days).Date;
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                            return true;
                        }
                        return true;
                    }
                case 2:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        var timeStringParse = values[1];
                        if (daysParse && !string.IsNullOrEmpty(timeStringParse))
                        {
                            // The date is formatted with the current culture's short date pattern
                            // and parsed back with the time appended, so "1 06:00" gives tomorrow
                            // at 06:00; a time that does not parse throws FormatException.
                            DateTime nextSyncStartTime = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse}");
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                            return true;
                        }
                        return true;
                    }
                case 3:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        var timeStringParse1 = values[1];
                        var timeStringParse2 = values[2];
                        if (daysParse && !string.IsNullOrEmpty(timeStringParse1) && !string.IsNullOrEmpty(timeStringParse2))
                        {
                            var d1 = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse1}");
                            var d2 = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse2}");
                            DateTime nextSyncStartTime = d1;
                            // Example "0 06:00 18:00": at 05:00 and at 10:00 the start is today
                            // 06:00, and at 20:00, after d2, it moves to tomorrow 06:00.
                            if (DateTime.Now < d1) nextSyncStartTime = d1;
                            if (DateTime.Now > d2) nextSyncStartTime = d1.AddDays(1);
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                            return true;
                        }
                        return true;
                    }
            }
            return true;
        }

        /// <summary>
        /// Errechnet die nächste Startzeit und schreibt diese
        /// </summary>
        public void WriteNextSyncStartTime()
        {
            _settings.TryReadDbSetting<string>(SyncGlobalSetting.SyncTimeInterval, out string syncTimeInterval);
            if (string.IsNullOrEmpty(syncTimeInterval))
            {
                syncTimeInterval = "1";
            }

            string[] values = syncTimeInterval.Split(' ');
            switch (values.Length)
            {
                case 1:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        if (daysParse)
                        {
                            DateTime nextSyncStartTime = DateTime.Now.AddDays(days).Date;
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                        }
                        break;
                    }
                case 2:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        var timeStringParse = values[1];
                        if (daysParse && !string.IsNullOrEmpty(timeStringParse))
                        {
                            DateTime nextSyncStartTime = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse}");
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                        }
                        break;
                    }
                case 3:
                    {
                        var daysParse = int.TryParse(values[0], out int days);
                        var timeStringParse1 = values[1];
                        var timeStringParse2 = values[2];
                        if (daysParse && !string.IsNullOrEmpty(timeStringParse1) && !string.IsNullOrEmpty(timeStringParse2))
                        {
                            var d1 = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse1}");
                            var d2 = DateTime.Parse($"{DateTime.Now.AddDays(days).ToShortDateString()} {timeStringParse2}");
                            DateTime nextSyncStartTime = d1;
                            if (DateTime.Now < d1) nextSyncStartTime = d1;
                            if (DateTime.Now > d2) nextSyncStartTime = d1.AddDays(1);
                            _settings.TryUpdateDbSetting(SyncGlobalSetting.NextSyncStartTime, nextSyncStartTime);
                        }
                        break;
                    }
            }
        }
    }
}
