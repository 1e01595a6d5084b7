using Ardalis.Result;

namespace WinConfig.Core.Contracts.Services;

public interface IAbgleichService
{
    /// <summary>Runs the sync console (AbgleichVelvelor.Console) for a company (0: every company with AbgleichCloud)
    /// and completes when it ends; an exit code other than 0 or a missing program is an error.</summary>
    Task<Result> RunAbgleich(int firmenNr, bool performDbUpdate, bool performAbgleich, bool hideConsole, bool closeConsoleOnError);
}
