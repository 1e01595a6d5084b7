/*
 * Answers whether a customer holds an active BauApp licence, returning the answer inside an
 * Ardalis Result so that failures come back as error results instead of exceptions.
 * BauAppLizenzPruefenAsync reads the velvelor user name from settings, checks internet access and
 * then scans the customer's licences from the admin service. IstBauAppLizenzAktiv judges a single
 * licence by its count and expiry date. BauAppErkennung checks a single app code, reading a static
 * per-code value first and calling BauAppLizenzPruefenAsync when that value is 0.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Calvario.BauAppLizenzPruefung.Contract;
using Calvario.AdminServiceClient.Contract;
using Calvario.INetConCheck.Contract;
using Calvario.Configuration.Contract;
using Ardalis.Result;
using Calvario.ErrorHandling;

namespace Calvario.BauAppLizenzPruefung;

public class BauAppLizenzPruefer : IBauAppLizenzPruefer
{
    private readonly IAdminServiceClient _adminService;
    private readonly IINetConChecker _iNetConChecker;
    private readonly ISettings _velvelorGlobalSettings;
    /// <summary>
    /// Static, so it is shared by all instances. A value of 0 makes BauAppErkennung run the licence
    /// check, and a positive value counts as licensed.
    /// </summary>
    private static readonly Dictionary<string, int> _appErkennungDict = new()
    {
        {"F", 0},
        {"T", 0},
        {"A", 0},
        {"O", 0}
    };

    public BauAppLizenzPruefer(IAdminServiceClient adminService, IINetConChecker iNetConChecker, ISettings velvelorGlobalSettings)
    {
        _adminService = adminService;
        _iNetConChecker = iNetConChecker;
        _velvelorGlobalSettings = velvelorGlobalSettings;
    }

    /// <summary>
    /// Prüft, ob eine aktive BauApp-Lizenz für einen Kunden vorliegt.
    /// </summary>
    /// <param name="calvarioKundeGuid">Guid des Calvario-Kunden</param>
    /// Mögliche AppCodes: F, T, A und O
    /// <param name="appCodes">Eine Auflistung von App-Codes.
    /// Wenn null, werden alle möglichen BauApp-App-Codes verwendet.
    /// </param>
    /// <returns>(IsSucess=true, Value= false) wenn keine aktive BauApp-Lizenz vorliegt,
    /// (IsSucess=true, Value= true) wenn eine aktive BauApp-Lizenz vorliegt,
    /// (IsSucess=false, Error= Fehler) wenn ein Fehler aufgetreten ist.</returns>
    public async Task<Result<bool>> BauAppLizenzPruefenAsync(string calvarioKundeGuid, IEnumerable<string>? appCodes = null)
    {
        try
        {
            // When null is passed, all four codes are checked.
            appCodes ??= new HashSet<string> { "F", "T", "A", "O" };

            // The bool return is ignored and only the out value is checked below.
            _velvelorGlobalSettings.TryReadSetting<string>("AbgleichVelvelor", "Benutzername", out var velvelorBenutzerName);

            // Wenn velvelor nicht aktiv ist, BauApp-Lizenz nicht möglich.
            if (string.IsNullOrEmpty(velvelorBenutzerName))
            {
                // Converts implicitly to a successful Result whose Value is false.
                return false;
            }

            // This comes before the admin call, so being offline yields an error rather than
            // false.
            if (!_iNetConChecker.IsConnectedToInternet())
            {
                return Result<bool>.Error("Kein Internet verfügbar");
            }

            var lizenzListResult = await _adminService.GetLicensesByCustomerIDAsync(calvarioKundeGuid);
            if (!lizenzListResult.IsSuccess)
            {
                return Result<bool>.Error(new ErrorList(lizenzListResult.Errors));
            }

            // A null list is treated as empty, which gives false.
            var lizenzList = lizenzListResult.Value ?? new List<AppLizenzen>();
            foreach (var eachAppLizenz in lizenzList)
            {
                // The first matching, active licence ends the loop with true, so licence order
                // does not change the answer.
                if (appCodes.Contains(eachAppLizenz.AppCode))
                {
                    if (IstBauAppLizenzAktiv(eachAppLizenz))
                    {
                        return true;
                    }
                }
            }

            return false;
        }
        catch(Exception ex)
        {
            return Result<bool>.Error(ErrorHelper.GetErrMsg(ex, false));
        }

    }

    /// <summary>
    /// Zero licences means inactive. An expiry date only counts if it is after today: a licence
    /// expiring today at 15:00 gives Date == Today and therefore false. Having no expiry date means
    /// active.
    /// </summary>
    private bool IstBauAppLizenzAktiv(AppLizenzen bauAppLizenz)
    {
        if (bauAppLizenz.AnzahlLizenzen == 0)
        {
            return false;
        }
        if (bauAppLizenz.AblaufDatum.HasValue)
        {
            return bauAppLizenz.AblaufDatum.Value.Date > DateTime.Today;
        }
        return true;
    }

    public async Task<Result<bool>> BauAppErkennung(string calvarioKundeGuid, string appCode)
    {
        try
        {
            //gecached?
            int lizenzErkannt = _appErkennungDict[appCode];
            if (lizenzErkannt == 0)
            {
                var apiLizenzErkennung = await BauAppLizenzPruefenAsync(calvarioKundeGuid, new string[] { appCode });
                if(apiLizenzErkennung.IsSuccess)
                {
                    // Maps the answer to 1 or -1, so the line below gives true only for 1.
                    lizenzErkannt = apiLizenzErkennung.Value ? 1 : -1;
                }
                else
                {
                    return Result<bool>.Error(new ErrorList(apiLizenzErkennung.Errors));
                }
                
            }

            return lizenzErkannt > 0;
        }
        catch (Exception ex)
        {
            return Result<bool>.Error(ErrorHelper.GetErrMsg(ex, false));
        }
    }

}
