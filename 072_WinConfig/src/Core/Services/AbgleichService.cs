using Ardalis.Result;
using Calvario.AbgleichLauncher;
using Calvario.AbgleichLauncher.Contract;
using WinConfig.Contracts.Services;
using WinConfig.Core.Contracts.Services;
using WinConfig.Models;

namespace WinConfig.Core.Services;

/// <summary>Starts the sync console through the Abgleich launcher (133) with the customer, SQL Server and paths of
/// this run.</summary>
public class AbgleichService(AppConfig appConfig, ICustomerService customerService) : IAbgleichService
{
    public async Task<Result> RunAbgleich(int firmenNr, bool performDbUpdate, bool performAbgleich, bool hideConsole, bool closeConsoleOnError)
    {
        var settings = new LauncherSettings
        {
            CalvarioKundenNr = customerService.GetKundeNr(),
            FirmenNr = firmenNr,
            SqlServer = appConfig.SqlServerSettings.SqlServer,
            SqlUser = appConfig.SqlServerSettings.SqlUser,
            SqlPassword = appConfig.SqlServerSettings.SqlPasswort,
            VelvelorServerPath = appConfig.PathSettings.VelvelorServerPath,
            DokuPath = appConfig.PathSettings.DokuPath,
            // a console that stays open on error must be visible (the launcher closes a hidden one on error)
            ShowConsole = !hideConsole || !closeConsoleOnError,
            PerformDbUpdate = performDbUpdate,
            PerformAbgleich = performAbgleich,
        };
        try
        {
            var exitCode = await new Calvario.AbgleichLauncher.AbgleichService(settings).RunAbgleich();
            return exitCode == 0 ? Result.Success() : Result.Error($"Der Abgleich endete mit dem Code {exitCode}.");
        }
        catch (Exception ex)
        {
            return Result.Error(ex.Message);
        }
    }
}
