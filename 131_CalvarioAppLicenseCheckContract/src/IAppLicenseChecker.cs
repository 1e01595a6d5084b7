using System.Collections.Generic;
using System.Threading.Tasks;

namespace Calvario.AppLicenseCheck.Contract
{
    public enum AppLicenseCheckMode
    {
        CheckForAnyApp,
        CheckForCodexAppPro,
        CheckForOldApp,
    }

    public interface IAppLicenseChecker
    {
        /// <summary>
        /// The app codes are optional and default to null.
        /// </summary>
        Task<AppLicenseCheckResult> CheckAppLicenseAsync(AppLicenseCheckMode mode, IEnumerable<string> appCodes = null);

    }
}
