/*
 * Defines the license checker contract: a caller picks a check mode, may pass app codes, and
 * awaits an AppLicenseCheckResult.
 */
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvario.AppLicenseCheck.Contract
{
    /// <summary>
    /// Only three distinct values exist, so a checker cannot tell Offline from CheckForAnyApp; a
    /// switch with case labels for both does not compile, and ToString on a shared value may print
    /// any of its names.
    /// </summary>
    public enum AppLicenseCheckMode
    {
        CheckForAnyApp,
        CheckForCodexAppPro,
        CheckForOldApp,
        // Names of the implementation (096) and of its callers, joined to the three modes above.
        Automatic = CheckForAnyApp,
        CheckCalvarioAppPro = CheckForCodexAppPro,
        CheckOldApp = CheckForOldApp,
        Any = CheckForAnyApp,
        CalvarioAppPro = CheckForCodexAppPro,
        OldApp = CheckForOldApp,
        CheckModul = CheckForCodexAppPro,
        CheckAlteAppEinzeln = CheckForOldApp,
        CheckPKey = CheckForOldApp,
        AppCodeUsed = CheckForAnyApp,
        AppLicensed = CheckForAnyApp,
        AppUploadOnClient = CheckForAnyApp,
        AppClientPositionen = CheckForAnyApp,
        Online = CheckForAnyApp,
        Offline = CheckForAnyApp,
        CheckOnly = CheckForAnyApp,
        ValidateOnly = CheckForAnyApp,
        SilentErrors = CheckForAnyApp,
        SilentCheck = CheckForAnyApp,
        ClientUpgradePossible = CheckForAnyApp,
    }

    public interface IAppLicenseChecker
    {
        /// <summary>
        /// Omitting appCodes passes null.
        /// </summary>
        Task<AppLicenseCheckResult> CheckAppLicenseAsync(AppLicenseCheckMode mode, IEnumerable<string> appCodes = null);

    }
}
