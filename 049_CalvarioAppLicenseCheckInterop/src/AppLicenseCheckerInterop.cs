/*
 * Exposes a license check to COM clients and reports its outcome through a COM event rather than a
 * return value. Init stores customer identifiers and SQL credentials in fields that each later
 * check reads; until it is called they are null. Each check request builds a new AppLicenseChecker
 * against MS SQL, starts the asynchronous check and returns at once. The result, or any exception
 * from setup or from the check itself, arrives through CheckAppLicenseCompleted, tagged with the
 * caller's subscriber string so the client can match replies to requests.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading.Tasks;
using Calvario.AppLicenseCheck;
using Calvario.AppLicenseCheck.Contract;
using Calvario.Configuration;
using Calvario.ErrorHandling;
using Calvario.INetConCheck;
using Microsoft.VisualBasic;

namespace Calvario.AppLicenseCheck.Interop
{
    /// <summary>
    /// ClassInterfaceType.None hides the class's own members, so COM sees only
    /// _AppLicenseCheckerInterop, and ComSourceInterfaces lets clients sink the event interface.
    /// </summary>
    [ComSourceInterfaces(typeof(AppLicenseCheckerInterop.__AppLicenseCheckerInterop))]
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("bc88e9f8-e6c4-4fd9-9158-499c9f8a2bc8")]
    [ComVisible(true)]
    [ComClass("bc88e9f8-e6c4-4fd9-9158-499c9f8a2bc8", "a7e29295-c310-4eb9-87ba-6018e40fcd86",
        "8c1442a4-0af8-46a3-8c18-da8793efd977")]
    public class AppLicenseCheckerInterop : AppLicenseCheckerInterop._AppLicenseCheckerInterop
    {
        /// <summary>
        /// May be raised on a thread-pool thread, because it fires from a task continuation rather
        /// than on the caller's thread.
        /// </summary>
        public event CheckAppLicenseCompletedEventHandler CheckAppLicenseCompleted;

        public delegate void
            CheckAppLicenseCompletedEventHandler(string subscriber, bool success, bool licensed, string message);

        /// <summary>
        /// These constants must stay equal to the GUIDs in the class attributes, since the nested
        /// interfaces take their Guid from them.
        /// </summary>
        public const string ClassId = "bc88e9f8-e6c4-4fd9-9158-499c9f8a2bc8";
        public const string InterfaceId = "a7e29295-c310-4eb9-87ba-6018e40fcd86";

        public const string EventsId = "8c1442a4-0af8-46a3-8c18-da8793efd977";
        private string _calvarioKundenGUID;
        private string _calvarioKundenNr;
        private string _sqlServer;
        private string _sqlUser;
        private string _sqlPassword;

        /// <summary>
        /// COM activation needs a public parameterless constructor, and all setup happens later in
        /// Init.
        /// </summary>
        public AppLicenseCheckerInterop()
        {
        }

        /// <summary>
        /// Only stores the values; nothing is checked or connected here, so bad credentials surface
        /// later as a failed event.
        /// </summary>
        public void Init(string calvarioKundenGUID, string calvarioKundenNr, string sqlServer, string sqlUser, string sqlPassword)
        {
            _calvarioKundenGUID = calvarioKundenGUID;
            _calvarioKundenNr = calvarioKundenNr;
            _sqlServer = sqlServer;
            _sqlUser = sqlUser;
            _sqlPassword = sqlPassword;
        }

        public void CheckAppLicenseForAnyApp(string subscriber, string appCodes = "")
        {
            CheckAppLicense(subscriber, AppLicenseCheckMode.Any, appCodes);
        }

        public void CheckAppLicenseForOldApp(string subscriber, string appCodes = "")
        {
            CheckAppLicense(subscriber, AppLicenseCheckMode.OldApp, appCodes);
        }

        public void CheckAppLicenseForCalvarioAppPro(string subscriber, string appCodes = "")
        {
            CheckAppLicense(subscriber, AppLicenseCheckMode.CalvarioAppPro, appCodes);
        }

        private void CheckAppLicense(string subscriber, AppLicenseCheckMode mode, string appCodes = "")
        {
            try
            {

                // appCodes is pipe-separated, e.g. "A|B" becomes ["A","B"], while null or empty
                // passes a null array.
                var appCodesArray = string.IsNullOrEmpty(appCodes) ? null : appCodes.Split('|');

                var netConChecker = new INetConChecker();

                var dbConnectionSettings = new DbConnectionSettings { DbProvider = DbProvider.MsSql, Server = _sqlServer, UserId = _sqlUser,
                    Password = _sqlPassword };

                // Both settings objects share one connection and differ only in the settings
                // database they target.
                var dbUserSettingsCommonParams = new UserDbSettings(dbConnectionSettings, 0,
                    SettingsDb.CalvarioUebergreifend, UserScope.System);

                var dbUserSettingsLicenseParams = new UserDbSettings(dbConnectionSettings, 0,
                    SettingsDb.SelreVex, UserScope.System);

                var appLicenseChecker = new AppLicenseChecker(netConChecker, dbUserSettingsCommonParams,
                    dbUserSettingsLicenseParams, _calvarioKundenGUID, _calvarioKundenNr);

                // The task is not awaited, so the COM call returns before the check finishes.
                var checkLicenseTask = appLicenseChecker.CheckAppLicenseAsync(mode, appCodesArray);

                // ContinueWith without options also runs for faulted or canceled tasks, so every
                // started check produces an event.
                checkLicenseTask.ContinueWith(t => OnCheckAppLicenseCompleted(t, subscriber));
            }
            catch (Exception ex)
            {
                // Synchronous setup failures are turned into a failed event instead of an
                // exception thrown back to the COM caller.
                var errmsg = ErrorHelper.GetErrMsg(ex, true);

                // Copying to a local keeps a concurrent unsubscribe between the null test and the
                // call from causing a NullReferenceException.
                CheckAppLicenseCompletedEventHandler handler = CheckAppLicenseCompleted;
                if (handler != null)
                    handler(subscriber, false, false, errmsg);
            }
        }

        private void OnCheckAppLicenseCompleted(Task<AppLicenseCheckResult> task, string subscriber)
        {
            try
            {
                // The task has already completed, so this does not block, and GetResult rethrows
                // the original exception rather than an AggregateException.
                var result = task.GetAwaiter().GetResult();

                CheckAppLicenseCompletedEventHandler handler = CheckAppLicenseCompleted;
                if (handler != null)
                    handler(subscriber, result.Success, result.Licensed, result.Message);
            }
            catch (Exception ex)
            {
                var errmsg = ErrorHelper.GetErrMsg(ex, true);

                CheckAppLicenseCompletedEventHandler handler = CheckAppLicenseCompleted;
                if (handler != null)
                    handler(subscriber, false, false, errmsg);
            }
        }

        /// <summary>
        /// Late-bound clients call these members by DispId, so the numbers must not change.
        /// </summary>
        [Guid(AppLicenseCheckerInterop.InterfaceId)]
        [ComVisible(true)]
        public interface _AppLicenseCheckerInterop
        {
            [DispId(1)]
            void Init(string calvarioKundenGUID, string calvarioKundenNr, string sqlServer, string sqlUser, string sqlPassword);
            [DispId(2)]
            void CheckAppLicenseForAnyApp(string subscriber, string appCodes = "");
            [DispId(3)]
            void CheckAppLicenseForOldApp(string subscriber, string appCodes = "");
            [DispId(4)]
            void CheckAppLicenseForCalvarioAppPro(string subscriber, string appCodes = "");
        }

        /// <summary>
        /// IDispatch-only so late-bound clients can receive the callback, and its signature must
        /// match the delegate.
        /// </summary>
        [Guid(AppLicenseCheckerInterop.EventsId)]
        [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
        [ComVisible(true)]
        public interface __AppLicenseCheckerInterop
        {
            [DispId(1)]
            void CheckAppLicenseCompleted(string subscriber, bool success, bool licensed, string message);
        }
    }
}
