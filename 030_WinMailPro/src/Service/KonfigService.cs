/*
 * Loads a per-company INI file from a fixed folder and reads the mail-monitoring flag from it.
 * Load and parse problems are returned as exceptions instead of being thrown.
 */
using WinMailPro.Contracts.Services;
using Microsoft.Extensions.Configuration;

namespace WinMailPro.Service;

public class KonfigService(string konfigFolderPath) : IKonfigService
{
    private readonly string _konfigFolderPath = konfigFolderPath;
    public (MandantenKonfig?, Exception?) MandantenKonfigFactory(int firmenNr)
    {
        // Company 7 gives Konfig007.ini and company 42 gives Konfig042.ini.
        var fileName = "Konfig" + firmenNr.ToString().PadLeft(3, '0') + ".ini";
        (var configRoot, var exception) = GetConfigRoot(fileName);
        if (exception is not null || configRoot is null)
        {
            return (null, exception);
        }
        return (new MandantenKonfig(configRoot), null);
    }

    private (IConfigurationRoot?, Exception?) GetConfigRoot(string fileName)
    {
        try
        {
            // AddIniFile is called without the optional flag, so a missing file throws during
            // Build and is returned as the exception.
            var iConfigRoot = new ConfigurationBuilder()
            .SetBasePath(_konfigFolderPath)
            .AddIniFile(fileName)
            .Build();
            return (iConfigRoot, null);
        }
        catch (Exception ex)
        {
            return (null, ex);
        }
    }
}


public class MandantenKonfig(IConfigurationRoot iConfigRoot)
{
    private readonly IConfigurationRoot _iConfigRoot = iConfigRoot;


    /// <summary>
    /// Returns true for -1 or 1, and false for 0 or a missing key, with no error in either case.
    /// Any other integer, or text that int.TryParse rejects, returns false together with an
    /// exception. Callers must therefore check the exception before relying on a false result.
    /// </summary>
    public (bool, Exception?) MailÜberwachungBenutzerSpez()
    {
        string? mailÜberwachungBenutzerSpez = _iConfigRoot["WinArchiv:MailUeberwachungBenutzerSpez"];
        if (mailÜberwachungBenutzerSpez == null)
            return (false, null);

        if (int.TryParse(mailÜberwachungBenutzerSpez, out int setting))
        {
            if (setting == -1 || setting == 1)
                return (true, null);
            else if (setting == 0)
                return (false, null);
            else
                return (false, new Exception($"result of _iConfigRoot[\"WinArchiv:MailUeberwachungBenutzerSpez\"] parsing is unexpected this: {setting}"));
        }
        else
            return (false, new Exception("parsing of _iConfigRoot[\\\"WinArchiv:MailUeberwachungBenutzerSpez\\\"] fehlgeschlagen\""));
    }
}
