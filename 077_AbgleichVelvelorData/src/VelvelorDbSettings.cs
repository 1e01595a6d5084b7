using Microsoft.Data.SqlClient;

namespace AbgleichVelvelor.Data
{
    public class VelvelorDbSettings
    {
        /// <summary>
        /// IP-Adresse des Velvelor-Servers
        /// </summary>
        public string Server { get; }

        /// <summary>
        /// Benutzername für die Verbindung
        /// </summary>
        public string UserId { get; }

        /// <summary>
        /// Passwort für die Verbindung
        /// </summary>
        public string Password { get; }

        public VelvelorDbSettings(string server, string userId, string password)
        {
            Server = server;
            UserId = userId;
            Password = password;
        }

        /// <summary>
        /// Erstellt eine neue SqlConnectionStringBuilder-Instanz mit den Basis-Einstellungen
        /// </summary>
        private SqlConnectionStringBuilder CreateConnectionStringBuilder()
        {
            return new SqlConnectionStringBuilder
            {
                DataSource = Server,
                UserID = UserId,
                Password = Password,
                ConnectTimeout = 30,
                Encrypt = false,
                TrustServerCertificate = true
            };
        }

        /// <summary>
        /// Erstellt den ConnectionString für die globale Velvelor-Datenbank
        /// </summary>
        public string ConnectionStringVelvelorGlobal
        {
            get
            {
                var builder = CreateConnectionStringBuilder();
                builder.InitialCatalog = "Velvelor";
                return builder.ConnectionString;
            }
        }

        /// <summary>
        /// Erstellt den ConnectionString für eine spezifische Firma
        /// </summary>
        /// <param name="firmenNr">Firmennummer (wird mit führenden Nullen auf 3 Stellen formatiert)</param>
        public string ConnectionStringVelvelorFirma(int firmenNr)
        {
            var builder = CreateConnectionStringBuilder();
            builder.InitialCatalog = $"Velvelor{firmenNr:000}";
            return builder.ConnectionString;
        }

        /// <summary>
        /// Erstellt den ConnectionString für das Dokumentenmanagement
        /// </summary>
        public string ConnectionStringDms
        {
            get
            {
                var builder = CreateConnectionStringBuilder();
                builder.InitialCatalog = "Dokumentenmanagement";
                return builder.ConnectionString;
            }
        }
    }
}
