/*
 * Decides whether the customer holds a license for the requested apps by dispatching to one of two
 * checkers. One asks the admin web service by customer GUID. The other counts active registrations
 * by registration key and customer number. The constructor validates and keeps the shared
 * settings, the connectivity checker and both customer identifiers, and each check then builds a
 * fresh checker with only the values it needs. Both checkers receive GetRegErrMsg as a callback,
 * so the not-registered message is built here whichever path ran.
 */
using Calvario.AppLicenseCheck.Contract;
using Calvario.AppLicenseCheck.OldApp;
using Calvario.AppLicenseCheck.CalvarioAppPro;
using Calvario.Configuration.Contract;
using Calvario.INetConCheck.Contract;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using static Calvario.AppLicenseCheck.CalvarioAppPro.CalvarioAppProLicenseChecker;

namespace Calvario.AppLicenseCheck
{
    public class AppLicenseChecker
        : IAppLicenseChecker
    {
        private readonly ISettings? _pasGlobalSettings;
        private readonly string _calvarioKundenGUID;
        private readonly string _calvarioKundenNr;
        private readonly IINetConChecker _iNetConChecker;
        private readonly ISettings _velvelorGlobalSettings;

        /// <summary>
        /// Rejects null or empty customer identifiers and null dependencies, so the checkers built
        /// later can rely on them; the two string checks run before the null checks on the
        /// services.
        /// </summary>
        public AppLicenseChecker(IINetConChecker iNetConChecker, ISettings velvelorGlobalSettings, ISettings pasGlobalSettings, string calvarioKundenGUID, string calvarioKundenNr)
        {
            if (string.IsNullOrEmpty(calvarioKundenGUID))
            {
                throw new ArgumentException($"\"{nameof(calvarioKundenGUID)}\" kann nicht NULL oder leer sein.", nameof(calvarioKundenGUID));
            }

            if (string.IsNullOrEmpty(calvarioKundenNr))
            {
                throw new ArgumentException($"\"{nameof(calvarioKundenNr)}\" kann nicht NULL oder leer sein.", nameof(calvarioKundenNr));
            }

            _calvarioKundenGUID = calvarioKundenGUID;
            _calvarioKundenNr = calvarioKundenNr;
            _iNetConChecker = iNetConChecker ?? throw new ArgumentNullException(nameof(iNetConChecker));
            _velvelorGlobalSettings = velvelorGlobalSettings ?? throw new ArgumentNullException(nameof(velvelorGlobalSettings));
            _pasGlobalSettings = pasGlobalSettings ?? throw new ArgumentNullException(nameof(pasGlobalSettings));
        }

        /// <inheritdoc />
        public async Task<AppLicenseCheckResult> CheckAppLicenseAsync(AppLicenseCheckMode mode, IEnumerable<string> appCodes = null)
        {
            // An enum value outside the three handled modes reaches the default branch and throws
            // instead of returning a failed result.
            switch (mode)
            {
                case AppLicenseCheckMode.CheckOldApp:
                    return await CheckOldAppLicenseAsync(appCodes);
                case AppLicenseCheckMode.CheckCalvarioAppPro:
                    return await CheckCalvarioAppProLicenseAsync(appCodes);
                // Automatic mode tries the web service first, but only when the Velvelor user name
                // is configured.
                case AppLicenseCheckMode.Automatic:
                    if (GetIstCalvarioAppProEingerichtet())
                    {
                        var licenseCheckResult = await CheckCalvarioAppProLicenseAsync(appCodes);
                        // A web service error (Success false) and an unlicensed answer both fall
                        // through; the old-style check then decides alone and the web service
                        // message is dropped.
                        if (licenseCheckResult.Success && licenseCheckResult.Licensed)
                        {
                            return licenseCheckResult;
                        }
                    }

                    return await CheckOldAppLicenseAsync(appCodes);
                default:
                    throw new ArgumentOutOfRangeException(nameof(mode));
            }
        }

        /// <summary>
        /// Baut die Fehlertext abhängig von den angegebenen Appcodes.
        /// </summary>
        private string GetRegErrMsg(IEnumerable<string> appCodes = null)
        {
            // Each code is named first; duplicate names are removed after, so two codes that map to
            // the same app name produce one entry. A null list gives an empty list and the "no apps
            // registered" text.
            var lstAppNames = appCodes is null ? new List<string>() : appCodes.Select(strAppCode => CodexAppCode.GetAppName(strAppCode)).ToList();

            // Index i still matches the position in appCodes here because duplicates are only
            // removed after the loop, which keeps the ElementAt fallback pointing at the right
            // code.
            for (var i = 0; i < lstAppNames.Count(); i++)
            {
                var aName = lstAppNames[i];

                // Example: a name "Foo" becomes "Foo-App", while "FooApp" is left as is; the
                // suffix test is case-sensitive.
                if (!string.IsNullOrEmpty(aName) && !aName.EndsWith("App"))
                {
                    aName = $"{aName}-App";
                }

                // An unknown code gives an empty name; the fallback shows that code.
                if (string.IsNullOrEmpty(aName))
                {
                    aName = $"App (AppCode: {appCodes.ElementAt(i)})";
                }

                lstAppNames[i] = aName;
            }
            lstAppNames = lstAppNames.Distinct().ToList();

            string retVal;
            // Zero names give the general text, one name the singular sentence, and two or more a
            // comma-separated list such as "Foo-App, Bar-App".
            if (lstAppNames.Count <= 0)
            {
                retVal = "Es wurden keine Apps registriert.";
            }
            else if (lstAppNames.Count == 1)
            {
                retVal = $"Die {lstAppNames[0]} wurde nicht registriert.";
            }
            else
            {
                retVal = $"Es wurde keine der folgenden Apps registriert: {string.Join(", ", lstAppNames)}";
            }

            return retVal;
        }

        private async Task<AppLicenseCheckResult> CheckCalvarioAppProLicenseAsync(IEnumerable<string> appCodes)
        {
            // The method group converts to the checker's own delegate type, so the message text
            // still comes from this class; a new checker, and with it a new web service client, is
            // created on every call.
            var calvarioAppProLicenseChecker = new CalvarioAppProLicenseChecker(_iNetConChecker, _velvelorGlobalSettings, _pasGlobalSettings, _calvarioKundenGUID, GetRegErrMsg);
            return await calvarioAppProLicenseChecker.CheckAppLicenseAsync(appCodes);
        }

        private async Task<AppLicenseCheckResult> CheckOldAppLicenseAsync(IEnumerable<string> appCodes)
        {
            // Only the customer number goes to this path; the GUID and the Velvelor settings are
            // used by the web service path alone.
            var oldAppLicenseChecker = new OldAppLicenseChecker(_iNetConChecker, _pasGlobalSettings, _calvarioKundenNr, GetRegErrMsg);
            return await oldAppLicenseChecker.CheckAppLicenseAsync(appCodes);
        }

        /// <summary>
        /// Prüft, ob die CalvarioApp Pro eingerichtet ist.
        /// </summary>
        private bool GetIstCalvarioAppProEingerichtet()
        {
            // Only a non-empty Velvelor user name counts as set up. The same test is repeated
            // inside the web service checker.
            _velvelorGlobalSettings.TryReadSetting("AbgleichVelvelor", "Benutzername", out string? strVelvelorBenutzername);
            return !string.IsNullOrEmpty(strVelvelorBenutzername);
        }
    }
}
