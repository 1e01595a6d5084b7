using Calvario.Configuration.DataClasses;
using Calvario.Configuration.Helpers;
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace Calvario.Configuration.Repositories
{
    internal class EinstellungenRepositoryAdoNet : IEinstellungenRepository
    {
        private readonly string _ConnectionString;
        private readonly string _DbName;

        /// <summary>
        /// Both the table prefix and the catalog derive from dbName, and the connection string is
        /// built once here, so a repository stays bound to one database and company number. For
        /// providers other than SqlServer the builder returns an empty string.
        /// </summary>
        public EinstellungenRepositoryAdoNet(DbConnectionSettings dbConnectionSettings, string dbName, int firmenNr)
        {
            _DbName = dbName;
            _ConnectionString = (new ConnectionStringBuilder(dbConnectionSettings, dbName, firmenNr)).GetConnectionString();
        }

        /// <summary>
        /// Returns true when a new row was inserted and false when an existing row was updated; the
        /// row count from Update is not passed on.
        /// </summary>
        public bool EinstellungSpeichern(string einstellung, string wert, string userId)
        {
            bool result;
            var localEinstellung = GetByEinstellungUserId(einstellung, userId);
            // Change stamp written with every save: the machine name and the Windows user name
            // joined by a backslash.
            var computerUser = Environment.MachineName + "\\" + Environment.UserName;
            if (localEinstellung != null)
            {
                localEinstellung.Wert = wert;
                localEinstellung.GeändertWann = DateTime.Now;
                localEinstellung.GeändertWer = computerUser;
                Update(localEinstellung);
                result = false;
            }
            else
            {
                localEinstellung = new Einstellungen
                {
                    Einstellung = einstellung,
                    UserID = userId,
                    Wert = wert,
                    GeändertWann = DateTime.Now,
                    GeändertWer = computerUser
                };
                Insert(localEinstellung);
                result = true;
            }
            return result;
        }

        /// <summary>
        /// Returns the first matching row, or null. An empty or null argument also matches rows
        /// where that column is NULL, so UserID "" finds both '' and NULL entries. There is no
        /// ORDER BY, so with several matches the server decides which row comes first.
        /// </summary>
        public Einstellungen GetByEinstellungUserId(string einstellung, string userId)
        {
            // The table name is built from the database name, e.g. "XPAS" gives
            // XPAS_Einstellungen; values go in as parameters. The setting name is compared
            // exactly, so % and _ in it have no special meaning.
            var sql = $"SELECT * FROM {_DbName}_Einstellungen WHERE ([Einstellung] = @Einstellung" +
                (string.IsNullOrEmpty(einstellung) ? " OR [Einstellung] IS NULL)" : ")") +
                " AND  ([UserID] = @UserID" +
                (string.IsNullOrEmpty(userId) ? " OR [UserID] IS NULL)" : ")");

            // Keys match the @-names in the SQL above because GetEntities prefixes each key with
            // @.
            var parameters = new Dictionary<string, object>
            {
                { nameof(Einstellungen.Einstellung), einstellung },
                { nameof(Einstellungen.UserID), userId },
            };

            return GetEntities(sql, parameters).FirstOrDefault();
        }

        public void Insert(Einstellungen entity)
        {
            var sql = $"INSERT INTO {_DbName}_Einstellungen (Einstellung, Wert, UserID, GeändertWer, GeändertWann) VALUES (@Einstellung, @Wert, @UserID, @GeändertWer, @GeändertWann)";
            var parameters = CreateParamsDictFromEntity(entity);
            // The INSERT has no @RecordNr, so that entry is dropped; a new entity carries RecordNr
            // 0, and the column value is left to the database.
            parameters.Remove(nameof(Einstellungen.RecordNr));
            ExecuteNonQuery(sql, parameters);
        }

        /// <summary>
        /// Matches by RecordNr only, so the entity must come from a read, as in
        /// EinstellungSpeichern; an entity built by hand has RecordNr 0. All five columns are
        /// overwritten, and the method returns true when at least one row changed.
        /// </summary>
        public bool Update(Einstellungen entity)
        {
            var sql = $"UPDATE  {_DbName}_Einstellungen SET Einstellung=@Einstellung, Wert=@Wert, UserID=@UserID, GeändertWer=@GeändertWer, GeändertWann=@GeändertWann WHERE RecordNr = @RecordNr";

            var parameters = CreateParamsDictFromEntity(entity);
            var rowCount = ExecuteNonQuery(sql, parameters);
            return rowCount > 0;
        }

        /// <summary>
        /// Opens a fresh connection per call and reads all rows into the list before the reader and
        /// connection are disposed, so the list stays usable after return.
        /// </summary>
        private List<Einstellungen> GetEntities(string sql, Dictionary<string, object> parameters)
        {
            using var conn = new SqlConnection(_ConnectionString);
            conn.Open();
            using var cmd = new SqlCommand(sql, conn);
            if (parameters != null)
            {
                foreach (var param in parameters)
                {
                    // AddWithValue infers the SQL type from the .NET value; null is mapped to
                    // DBNull.Value, which SqlClient sends as SQL NULL.
                    cmd.Parameters.AddWithValue("@" + param.Key, param.Value ?? DBNull.Value);
                }
            }
            var result = new List<Einstellungen>();
            using (var reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    var entity = CreateEntityFromDataReader(reader);
                    result.Add(entity);
                }
            }
            return result;
        }

        private int ExecuteNonQuery(string sql, Dictionary<string, object> parameters)
        {
            using var connection = new SqlConnection(_ConnectionString);
            connection.Open();
            using var command = new SqlCommand(sql, connection);
            if (parameters != null)
            {
                foreach (var parameter in parameters)
                {
                    command.Parameters.AddWithValue("@" + parameter.Key, parameter.Value ?? DBNull.Value);
                }
            }

            return command.ExecuteNonQuery();
        }

        /// <summary>
        /// Columns are read by the entity's property names. DbConvert turns NULL text columns into
        /// "" and a NULL date into null, and RecordNr must arrive as an int.
        /// </summary>
        private Einstellungen CreateEntityFromDataReader(IDataReader dataReader)
        {
            return new Einstellungen
            {
                RecordNr = DbConvert.CInt(dataReader[nameof(Einstellungen.RecordNr)]),
                Einstellung = DbConvert.CStr(dataReader[nameof(Einstellungen.Einstellung)]),
                Wert = DbConvert.CStr(dataReader[nameof(Einstellungen.Wert)]),
                UserID = DbConvert.CStr(dataReader[nameof(Einstellungen.UserID)]),
                GeändertWer = DbConvert.CStr(dataReader[nameof(Einstellungen.GeändertWer)]),
                GeändertWann = DbConvert.CDate(dataReader[nameof(Einstellungen.GeändertWann)])
            };
        }

        /// <summary>
        /// Includes RecordNr for the WHERE clause in Update; Insert removes it again.
        /// </summary>
        private Dictionary<string, object> CreateParamsDictFromEntity(Einstellungen entity)
        {
            return new Dictionary<string, object>()
            {
                { nameof(Einstellungen.RecordNr), entity.RecordNr },
                { nameof(Einstellungen.Einstellung), entity.Einstellung },
                { nameof(Einstellungen.Wert), entity.Wert },
                { nameof(Einstellungen.UserID), entity.UserID },
                { nameof(Einstellungen.GeändertWer), entity.GeändertWer },
                { nameof(Einstellungen.GeändertWann), entity.GeändertWann }
            };
        }
    }
}
