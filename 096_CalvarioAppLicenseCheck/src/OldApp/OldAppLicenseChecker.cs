/*
 * Checks app licenses the older way, using a registration key stored in the PAS settings together
 * with the customer number. CheckAppLicenseAsync reads the key and checks the internet connection.
 * It then counts active registrations in the database through WebRegistrationRepository on a
 * thread-pool thread. Exceptions become a failed result whose message carries a fixed prefix and
 * the truncated error text.
 */
using Calvario.AppLicenseCheck.Contract;
using Calvario.Configuration.Contract;
using Calvario.ErrorHandling;
using Calvario.INetConCheck.Contract;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvario.AppLicenseCheck.OldApp
{
    /// <summary>
    /// Prüft, ob eine alte Calvario-App lizenziert ist.
    /// </summary>
    internal  class OldAppLicenseChecker
    {
        private readonly IINetConChecker _iNetConChecker;
        private readonly ISettings _pasGlobalSettings;
        private readonly string _calvarioKundenNr;

        public delegate string GetRegErrMsgDelegate(IEnumerable<string> appCodes);

        public GetRegErrMsgDelegate GetRegErrMsg { get; }

        public OldAppLicenseChecker(IINetConChecker iNetConChecker, ISettings pasGlobalSettings, string calvarioKundenNr, GetRegErrMsgDelegate getRegErrMsg)
        {
            if (string.IsNullOrEmpty(calvarioKundenNr))
            {
                throw new ArgumentException($"\"{nameof(calvarioKundenNr)}\" kann nicht NULL oder leer sein.", nameof(calvarioKundenNr));
            }

            _calvarioKundenNr = calvarioKundenNr;
            _iNetConChecker = iNetConChecker ?? throw new ArgumentNullException(nameof(iNetConChecker));
            _pasGlobalSettings = pasGlobalSettings ?? throw new ArgumentNullException(nameof(pasGlobalSettings));
            GetRegErrMsg = getRegErrMsg ?? throw new ArgumentNullException(nameof(getRegErrMsg));
        }

        /// <summary>
        /// Prüft die App-Lizensierung.
        /// </summary>
        public async Task<AppLicenseCheckResult> CheckAppLicenseAsync(IEnumerable<string> appCodes = null)
        {
            try
            {
                string strRegKeyCode = GetRegKeyCode();
                // A missing key is reported as a successful but unlicensed check, before any
                // connection test is made.
                if (string.IsNullOrEmpty(strRegKeyCode))
                {
                    return new AppLicenseCheckResult { Success = true, Licensed = false, Message = "Es wurden keine Calvario-Apps registriert: Fehlender Registrierungsschlüssel" };
                }
                if (!_iNetConChecker.IsConnectedToInternet())
                {
                    return new AppLicenseCheckResult { Success = false, Licensed = false, Message = "Keine Internetverbindung" };
                }
                // appCodes is passed on unchanged. With null or empty codes, any active
                // registration for this key and customer counts, and the message builder then
                // gives its general no-apps text.
                if (!await RegistrierungCheckRegKeyCodeAsync(strRegKeyCode, _calvarioKundenNr, appCodes))
                {
                    var strMessage = GetRegErrMsg(appCodes);
                    return new AppLicenseCheckResult { Success = true, Licensed = false, Message = strMessage };
                }

                return new AppLicenseCheckResult { Success = true, Licensed = true };
            }
            catch (Exception ex)
            {
                var strMessage = ErrorHelper.GetErrMsg(ex, false);
                // Unlike the web service path, the error text here is truncated and prefixed, and
                // the newline puts it on its own line.
                return new AppLicenseCheckResult { Success = false, Licensed = false, Message = $"Fehler beim Überprüfen des Registrierungsschlüssels:\n{ErrorHelper.TruncateErrMsg(strMessage)}" };
            }
        }

        /// <summary>
        /// Gibt den Registrierungsschlüssel aus der globalen Einstellung zurück.
        /// </summary>
        private string? GetRegKeyCode()
        {
            // The value may be null or empty when the setting is absent; the caller treats both
            // alike.
            _pasGlobalSettings.TryReadSetting("RegKeyCode", out string? retVal);
            return retVal;
        }

        /// <summary>
        /// Prüft den RegKeyCode.
        /// </summary>
        /// <param name="regKeyCode">Registrierungsschlüssel.</param>
        /// <param name="appCodes">Liste der zu prüfenden App-Codes.</param>
        private bool RegistrierungCheckRegKeyCode(string regKeyCode, string calvarioKundenNr, IEnumerable<string> appCodes)
        {
            var webRegistrationRepository = new WebRegistrationRepository();
            // Licensed means at least one matching row; each check uses a new repository and
            // therefore a new connection.
            return webRegistrationRepository.GetCountActiveAppRegistrations(regKeyCode, calvarioKundenNr, appCodes) > 0;
        }

        private async Task<bool> RegistrierungCheckRegKeyCodeAsync(string regKeyCode, string calvarioKundenNr, IEnumerable<string> appCodes)
        {
            // Task.Run moves the blocking database call off the calling thread so the check can be
            // awaited.
            return await Task.Run(() => RegistrierungCheckRegKeyCode(regKeyCode, calvarioKundenNr, appCodes));
        }
    }
}
