using Microsoft.Data.SqlClient;
using System;

namespace Calvario.Configuration.Helpers
{
    /// <summary>
    /// Picks the catalog: global databases use "Velvelor", company databases add the company number
    /// as three digits, e.g. 7 gives "Velvelor007".
    /// </summary>
    internal class ConnectionStringBuilder
    {
        private readonly DbConnectionSettings _dDbConnectionSettings;
        private readonly string _dbName;
        private readonly int _firmenNr;

        public ConnectionStringBuilder(DbConnectionSettings dbConnectionSettings, string dbName, int firmenNr)
        {
            _dDbConnectionSettings = dbConnectionSettings;
            _dbName = dbName;
            _firmenNr = firmenNr;
        }

        public string GetConnectionString()
        {
            // Any provider other than SqlServer yields an empty string, and opening a connection
            // with it fails.
            if (_dDbConnectionSettings.DbProvider == DbProvider.SqlServer)
            {
                var connStringBuilder = new SqlConnectionStringBuilder
                {
                    DataSource = _dDbConnectionSettings.Server,
                    UserID = _dDbConnectionSettings.UserId,
                    Password = _dDbConnectionSettings.Password,
                    TrustServerCertificate = true,
                    InitialCatalog = "Velvelor" + (IsGlobalDB(_dbName) ? "" : _firmenNr.ToString("000"))
                };
                return connStringBuilder.ConnectionString;
            }
            else
                return "";

        }

        /// <summary>
        /// Global means "Velvelor", "cd" followed by digits only, or a name starting with X that
        /// contains "Global" after the first character, e.g. "XPASGLOBAL" but not "XPAS".
        /// </summary>
        private bool IsGlobalDB(string dbName)
        {
            if (string.IsNullOrEmpty(dbName))
                return false;
            if (string.Equals(dbName, "Velvelor", StringComparison.OrdinalIgnoreCase) ||  
                dbName.StartsWith("cd", StringComparison.OrdinalIgnoreCase) && int.TryParse(dbName.Substring(2), out _))
                return true;
            else
                return dbName.StartsWith("X", StringComparison.OrdinalIgnoreCase) && dbName.IndexOf("Global", StringComparison.OrdinalIgnoreCase) > 0;
        }
    }
}
