/*
 * Checks app licenses against the admin web service for one customer GUID. The constructor
 * validates its inputs and builds the service client once, reading the base address from the PAS
 * settings. CheckAppLicenseAsync then tests the Velvelor setup, the internet connection and
 * finally the license list, stopping at the first step that decides. Any exception, including a
 * failed HTTP call or unreadable JSON, becomes a result with Success false instead of being
 * thrown. The not-licensed message comes from the callback the caller supplies.
 */
using Calvario.AppLicenseCheck.CalvarioAppPro.AdminWebService;
using Calvario.AppLicenseCheck.Contract;
using Calvario.Configuration.Contract;
using Calvario.ErrorHandling;
using Calvario.INetConCheck.Contract;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace Calvario.AppLicenseCheck.CalvarioAppPro
{
    /// <summary>
    /// Prüft, ob die CalvarioApp Pro lizenziert ist.
    /// </summary>
    internal  class CalvarioAppProLicenseChecker
    {
        private readonly IINetConChecker _iNetConChecker;
        private readonly ISettings _velvelorGlobalSettings;
        private readonly string _calvarioKundenGUID;
        private readonly AdminWebServiceClient _adminWebServiceClient;

        /// <summary>
        /// Same signature as the caller's message builder, so a method group can be passed in; it
        /// is invoked only when no matching active license is found.
        /// </summary>
        public delegate string GetRegErrMsgDelegate(IEnumerable<string> appCodes);

        public GetRegErrMsgDelegate GetRegErrMsg { get; }

        public CalvarioAppProLicenseChecker(IINetConChecker iNetConChecker, ISettings velvelorGlobalSettings, ISettings pasGlobalSettings, string calvarioKundenGUID, GetRegErrMsgDelegate getRegErrMsg)
        {
            // pasGlobalSettings is only used to build the client and is not kept as a field.
            if (pasGlobalSettings is null)
            {
                throw new ArgumentNullException(nameof(pasGlobalSettings));
            }

            if (string.IsNullOrEmpty(calvarioKundenGUID))
            {
                throw new ArgumentException($"\"{nameof(calvarioKundenGUID)}\" kann nicht NULL oder leer sein.", nameof(calvarioKundenGUID));
            }

            _calvarioKundenGUID = calvarioKundenGUID;

            _iNetConChecker = iNetConChecker  ?? throw new ArgumentNullException(nameof(iNetConChecker));
            _velvelorGlobalSettings = velvelorGlobalSettings ?? throw new ArgumentNullException(nameof(velvelorGlobalSettings));
            GetRegErrMsg = getRegErrMsg ?? throw new ArgumentNullException(nameof(getRegErrMsg));
            _adminWebServiceClient = CreateAdminWebServiceClient(pasGlobalSettings);
        }

        /// <summary>
        /// Erstellt einen Client zum Zugriff auf den Admin-Webdienst.
        /// </summary>
        /// <param name="pasGlobalSettings">Einstellungen für PAS.</param>
        private AdminWebServiceClient CreateAdminWebServiceClient(ISettings pasGlobalSettings)
        {
            string baseUrl = GetAdminWebServiceBaseUrl(pasGlobalSettings);

            var configuration = new AdminWebServiceClientConfiguration
            {
                Endpoint = baseUrl
            };
            var adminWebServiceClient = new AdminWebServiceClient(configuration);
            return adminWebServiceClient;
        }

        /// <summary>
        /// Gibt die Basis-Url des Admin-Webdienstes zurück.
        /// </summary>
        /// <param name="pasGlobalSettings">Einstellungen für PAS.</param>
        private string GetAdminWebServiceBaseUrl(ISettings pasGlobalSettings)
        {
            string retVal;
            // A missing or empty setting falls back to the built-in address. The value is used as
            // a plain prefix, so it must end with a slash for the API path to join correctly.
            pasGlobalSettings.TryReadSetting("AdminWebServiceBaseUrl", out retVal);
            if (string.IsNullOrEmpty(retVal))
            {
                retVal = "https://admin-production.example:2256/";
            }
            return retVal;
        }

        /// <summary>
        /// Prüft die App-Lizensierung.
        /// </summary>
        public async Task<AppLicenseCheckResult> CheckAppLicenseAsync(IEnumerable<string> appCodes = null)
        {
            try
            {
                // Without codes, a fixed set of four codes is checked, and the same set is handed
                // to the message builder.
                if (appCodes is null)
                {
                    appCodes = new[] { "F", "T", "A", "O" };
                }

                _velvelorGlobalSettings.TryReadSetting("AbgleichVelvelor", "Benutzername", out string strVelvelorBenutzername);
                // Not being set up counts as a successful check with Licensed false, unlike a
                // missing connection, which reports Success false.
                if (string.IsNullOrEmpty(strVelvelorBenutzername))
                {
                    return new AppLicenseCheckResult { Success = true, Licensed = false, Message = "Der App-Datenabgleich wurde noch nicht eingerichtet" };
                }

                if (!_iNetConChecker.IsConnectedToInternet())
                {
                    return new AppLicenseCheckResult { Success = false, Licensed = false, Message = "Keine Internetverbindung" };
                }

                var appLicenses = await _adminWebServiceClient.GetLicensesByCustomerIDV1Async(_calvarioKundenGUID);
                // One license is enough if its app code is in the list and it is still active; a
                // null list from the service throws here and lands in the catch.
                foreach (var appLicense in appLicenses)
                {
                    if (appCodes.Contains(appLicense.AppCode) && GetIsAppLicenseActive(appLicense))
                    {
                        return new AppLicenseCheckResult { Success = true, Licensed = true };
                    }
                }

                var strMessage = GetRegErrMsg(appCodes);
                return new AppLicenseCheckResult { Success = true, Licensed = false, Message = strMessage };
            }
            catch (Exception ex)
            {
                return new AppLicenseCheckResult { Success = false, Licensed = false, Message = ErrorHelper.GetErrMsg(ex, false) };
            }
        }

        /// <summary>
        /// Prüft, ob die App-Lizenz noch gültig ist.
        /// </summary>
        /// <param name="appLicense">App-Lizenz.</param>
        private bool GetIsAppLicenseActive(AppLizenzen appLicense)
        {
            // A non-zero count is required, and an expiry date must lie strictly after today,
            // compared by date only. Expiring today gives false, tomorrow gives true, and no date
            // means active without end.
            if (appLicense.AnzahlLizenzen != 0)
            {
                if (appLicense.AblaufDatum != null)
                {
                    return appLicense.AblaufDatum.Value.Date > DateTime.Today;
                }
                else
                {
                    return true;
                }
            }
            return false;
        }
    }
}
