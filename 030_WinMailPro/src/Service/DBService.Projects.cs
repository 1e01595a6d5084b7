/*
 * Reads company and project data directly from SQL Server and checks which projects have an
 * Outlook folder-ID setting. Each query method builds its own SQL-login connection string against
 * master. It reaches company data by three-part names, either through the shared Velvelor view or
 * through a per-company database named Velvelor plus a padded number. Failures come back as an
 * Exception inside the returned tuple, or as null from GetAdresseKey, rather than being thrown.
 * GetAllMonitoredPrjWithFirmenNr chains the other methods: it gets company numbers, then project
 * numbers per company, then a per-company flag that picks the user scope for each project's
 * folder-ID lookup.
 */
using WinMailPro.Contracts.Services;
using WinMailPro.Data.Entities.VelvelorGlobal;
using WinMailPro.Models;
using WinMailPro.ViewModels;

using Calvario.WinMail.Contract;
using Calvario.OutlookConnector.Contract;

using Microsoft.Data.SqlClient;
using Microsoft.EntityFrameworkCore;
using Calvario.Configuration.Contract;
using Calvario.Configuration;

namespace WinMailPro.Service;

public class DBService : IDBService
{
    /// <summary>
    /// Server, login and password used by every connection string built in this class.
    /// </summary>
    private readonly SqlServerSettings _sqlServerSettings;
    private readonly IDbContextFactory<DBContextVelvelorGlobal> _contextFactory;
    private readonly IKonfigService _konfigService;
    private readonly ISettings _iSettings;
    /// <summary>
    /// Passed to each UserDbSettings instance created to read project folder settings.
    /// </summary>
    private readonly DbConnectionSettings _dbConnectionSettings;

    public DBService(
        SqlServerSettings sqlServerSettings,
        IDbContextFactory<DBContextVelvelorGlobal> contextFactory,
        IKonfigService konfigservice,
        ISettings iSettings,
        DbConnectionSettings dbConnectionSettings
    )
    {
        _sqlServerSettings = sqlServerSettings;
        _konfigService = konfigservice;
        _iSettings = iSettings;
        _dbConnectionSettings = dbConnectionSettings;
    }

    /// <summary>
    /// Returns every FirmenNr row of the global view. On any failure the partial list is dropped
    /// and an empty list is returned with the exception. This includes a NULL or non-integer value
    /// that makes GetInt32 throw.
    /// </summary>
    public async Task<(List<int>, Exception?)> GetAllVelvelorFirmenNrs()
    {
        var firmenNr = new List<int>();
        // Connects to master; the query addresses the Velvelor database by a three-part name, so
        // no database switch is needed.
        var connectionString = new SqlConnectionStringBuilder
        {
            DataSource = _sqlServerSettings.SqlServer,
            UserID = _sqlServerSettings.SqlUser,
            Password = _sqlServerSettings.SqlPasswort,
            InitialCatalog = "master",
            TrustServerCertificate = true,
        }.ConnectionString;

        try
        {
            using var connection = new SqlConnection(connectionString);
            await connection.OpenAsync();

            string query = @"SELECT FirmenNr FROM [Velvelor].[dbo].[XVELVELORGlobal_Sichten]";

            using var command = new SqlCommand(query, connection);
            using var reader = await command.ExecuteReaderAsync();
            while (await reader.ReadAsync())
            {
                firmenNr.Add(reader.GetInt32(0));
            }
        }
        catch (Exception ex) { return (new List<int>(), ex); }

        return (firmenNr, null);
    }

    /// <summary>
    /// Lists the PrjNr values of one company's Projek_Vormaske table as stored, without the P
    /// prefix used in setting keys. A NULL PrjNr makes GetString throw, which ends in an empty list
    /// plus the exception.
    /// </summary>
    public async Task<(List<string>, Exception?)> GetAllPrjNrFromFirma(int FirmenNr)
    {
        var prjNr = new List<string>();
        var connectionString = new SqlConnectionStringBuilder
        {
            DataSource = _sqlServerSettings.SqlServer,
            UserID = _sqlServerSettings.SqlUser,
            Password = _sqlServerSettings.SqlPasswort,
            InitialCatalog = "master",
            TrustServerCertificate = true,
        }.ConnectionString;

        string dataBase;
        SqlConnection connection = new SqlConnection(connectionString);
        try
        {
            // The company database name is padded to three digits, so company 7 maps to
            // "Velvelor007" and 42 to "Velvelor042". Numbers above 999 give four or more digits
            // unchanged.
            dataBase = "Velvelor" + FirmenNr.ToString().PadLeft(3, '0');
            try
            {
                await connection.OpenAsync();

                // A database name cannot be a SQL parameter, so it is put into the query text. For
                // a non-negative company number it consists only of Velvelor followed by digits.
                string query = @$"SELECT PrjNr FROM [{dataBase}].[dbo].[Projek_Vormaske]";

                using var command = new SqlCommand(query, connection);
                using var reader = await command.ExecuteReaderAsync();
                while (await reader.ReadAsync())
                {
                    prjNr.Add(reader.GetString(0));
                }
            }
            catch (Exception ex)
            {
                System.Console.WriteLine("Error setting connection string: " + ex.Message);
                return (new List<string>(), ex);
            }

            return (prjNr, null);
        }
        finally
        {
            // Runs after the inner returns have produced their values, so the connection is
            // disposed on the success path and on the error path alike.
            if (connection != null)
            {
                connection.Dispose();
            }
        }
    }

    /// <summary>
    /// Turns the company flag into the scope for settings lookups: false selects
    /// UserScope.WindowsDomainName and true selects UserScope.WindowsUserName.
    /// </summary>
    private UserScope GetUserScope(bool mailUeberwachungBenutzerSpez)
    {
        if (mailUeberwachungBenutzerSpez == false)
        {
            return UserScope.WindowsDomainName;
        }
        else
        {
            return UserScope.WindowsUserName;
        }
    }

    /// <summary>
    /// Looks up the stored Outlook folder ID for one project. A configuration error, a flag parsing
    /// error, a missing setting or any thrown exception each return an empty string with an
    /// exception.
    /// </summary>
    public async Task<(string, Exception?)> GetProjectOLFolderID(int companyNr, string prjNr)
    {
        UserDbSettings userSettings = new UserDbSettings(
            _dbConnectionSettings,
            0,
            SettingsDb.SqlServer,
            UserScope.WindowsDomainName,
            1
        );
        string connectionString = new SqlConnectionStringBuilder
        {
            DataSource = _sqlServerSettings.SqlServer,
            UserID = _sqlServerSettings.SqlUser,
            Password = _sqlServerSettings.SqlPasswort,
            InitialCatalog = "master",
            TrustServerCertificate = true,
        }.ConnectionString;
        try
        {
            // Setting keys use the project number with a P prefix, so project 123 gives the key
            // WinMail_P123_OutlookFolderID. The error message below also shows this prefixed
            // value.
            prjNr = "P" + prjNr;

            string? projectFolderId;

            (var config, var exception) = _konfigService.MandantenKonfigFactory(companyNr);
            if (exception != null)
                return ("", exception);
            (bool mailÜberwachungBenutzerSpez, exception) = config!.MailÜberwachungBenutzerSpez();
            if (exception != null)
                return ("", exception);

            // The setting is read from the company's own database, as in GetAllMonitoredPrjWithFirmenNr.
            if (
                userSettings.TryReadSetting<string>(
                    companyNr,
                    "WinMail_" + prjNr + "_OutlookFolderID",
                    GetUserScope(mailÜberwachungBenutzerSpez),
                    out projectFolderId
                ) == false
            )
            {
                return (
                    "",
                    new Exception(
                        $"Try read settings with PrjNr {prjNr} failed. MailÜberwachung benutzerspez. was {mailÜberwachungBenutzerSpez}"
                    )
                );
            }

            return (projectFolderId, null);
        }
        catch (Exception ex)
        {
            System.Console.WriteLine("Error setting connection string: " + ex.Message);
            return ("", ex);
        }
    }

    /// <summary>
    /// Returns the HNr of the given project from the company database. The result is null if
    /// opening or reading failed, an empty string if no row matched, and the value of the last row
    /// read if several matched.
    /// </summary>
    public async Task<string?> GetAdresseKey(int firmenNr, string prNr)
    {
        string adresseKey = "";

        var connectionString = new SqlConnectionStringBuilder
        {
            DataSource = _sqlServerSettings.SqlServer,
            UserID = _sqlServerSettings.SqlUser,
            Password = _sqlServerSettings.SqlPasswort,
            InitialCatalog = "master",
            TrustServerCertificate = true,
        }.ConnectionString;

        string dataBase;
        SqlConnection connection = new SqlConnection(connectionString);
        try
        {
            dataBase = "Velvelor" + firmenNr.ToString().PadLeft(3, '0');
            try
            {
                await connection.OpenAsync();

                string query = @$"SELECT HNr FROM [{dataBase}].[dbo].[Projek_Vormaske] WHERE PrjNr = @prjNr";

                using var command = new SqlCommand(query, connection);
                // A null project number is sent as an empty string, so it can only match rows
                // whose PrjNr is empty.
                command.Parameters.AddWithValue("@prjNr", prNr ?? string.Empty);
                using var reader = await command.ExecuteReaderAsync();
                while (await reader.ReadAsync())
                {
                    // GetString throws on a NULL HNr, and the catch below turns that into a null
                    // result.
                    adresseKey = reader.GetString(0);
                }
            }
            catch (Exception ex)
            {
                System.Console.WriteLine("Error setting connection string: " + ex.Message);
                return null;
            }

            return adresseKey;
        }
        finally
        {
            if (connection != null)
            {
                connection.Dispose();
            }
        }
    }

    /// <summary>
    /// Builds a map from company number to the bare project numbers that have an Outlook folder-ID
    /// setting. A failure while listing companies, listing one company's projects or reading a
    /// company's configuration aborts the whole call. It then returns an empty map with that
    /// exception.
    /// </summary>
    public async Task<(Dictionary<int, List<string>>, Exception?)> GetAllMonitoredPrjWithFirmenNr()
    {
        (List<int>? firmenNumbers, Exception? e) = await GetAllVelvelorFirmenNrs();
        if (e is not null)
            return (new Dictionary<int, List<string>>(), e);

        var prNrByFirmNr = new Dictionary<int, List<string>>();
        foreach (var firmNr in firmenNumbers!)
        {
            (var prNrs, e) = await GetAllPrjNrFromFirma(firmNr);
            if (e is not null)
                return (new Dictionary<int, List<string>>(), e);
            // Add throws if the view returns the same FirmenNr twice, and this method does not
            // catch that exception.
            prNrByFirmNr.Add(firmNr, prNrs);
        }

        var monitoredOlNrsByFirmNr = new Dictionary<int, List<string>>();
        foreach (int firmNr in prNrByFirmNr.Keys)
        {
            // A new UserDbSettings with the same arguments is created for each company.
            var userSettings = new UserDbSettings(
                _dbConnectionSettings,
                0,
                SettingsDb.SqlServer,
                UserScope.WindowsDomainName,
                1
            );
            var mandantenKonfigCreationResult = _konfigService.MandantenKonfigFactory(firmNr);
            var mandantenKonfig = mandantenKonfigCreationResult.Item1;
            if ((e = mandantenKonfigCreationResult.Item2) is not null)
            {
                return (new Dictionary<int, List<string>>(), e);
            }
            var mailUeberwachungBenutzerspezResult = mandantenKonfig!.MailÜberwachungBenutzerSpez();
            var mailUeberwachungBenutzerspez = mailUeberwachungBenutzerspezResult.Item1;
            if ((e = mailUeberwachungBenutzerspezResult.Item2) is not null)
            {
                return (new Dictionary<int, List<string>>(), e);
            }
            var valideProjOLIds = new List<string>();
            foreach (string prNr in prNrByFirmNr[firmNr])
            {
                string key = "P" + prNr;
                // Only whether the setting exists matters here, and the folder ID itself is
                // discarded. Example: company 7 has projects 100 and 200, and only
                // WinMail_P100_OutlookFolderID exists, so the result is 7 -> [100]. Exceptions
                // thrown by TryReadSetting are not caught in this method.
                if (
                    userSettings.TryReadSetting<string>(
                        firmNr,
                        $"WinMail_{key}_OutlookFolderID",
                        GetUserScope(mailUeberwachungBenutzerspez),
                        out _
                    )
                )
                {
                    valideProjOLIds.Add(prNr);
                }
            }
            monitoredOlNrsByFirmNr[firmNr] = valideProjOLIds;
            // Companies with no monitored project are removed, so every key in the result has at
            // least one project number.
            if (monitoredOlNrsByFirmNr[firmNr].Count == 0)
            {
                monitoredOlNrsByFirmNr.Remove(firmNr);
            }
        }

        return (monitoredOlNrsByFirmNr, null);
    }
}
