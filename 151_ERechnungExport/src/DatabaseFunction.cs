/*
 * Gives the application its SQL Server access through two connections built from one login. One
 * connection goes to the company database, whose name carries the padded company number, and the
 * other to the shared database derived from the same string. Each method opens a connection just
 * for its query and closes it again, so no connection stays open between calls. App calls
 * CheckDbConnections before any lookup, and the lookups log their errors and return empty or null
 * results instead of throwing.
 */
using Dokumentenmanagement.API;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Reflection;
using System.Windows.Forms;
using NLog;

namespace ERechnungExport
{
    /// <summary>
    /// Holds two connections. conn targets the company database (Velvelor plus a three-digit number)
    /// and connWD targets the shared Velvelor database.
    /// </summary>
    class DatabaseFunction : IDatabaseFunction
    {
        static readonly Logger Logger = LogManager.GetCurrentClassLogger();

        public string DataSource { get; }
        public string UserID { get; }
        public string Password { get; }
        public int DbNo { get; }

        private SqlConnection conn;
        private SqlConnection connWD;

        /// <summary>
        /// Errors here are logged and swallowed, which can leave conn and connWD null.
        /// CheckDbConnections then fails with a NullReferenceException, which it returns.
        /// </summary>
        public DatabaseFunction(string dataSource, string userID, string password, int dbNo)
        {
            try
            {
                DataSource = dataSource;
                UserID = userID;
                Password = password;
                DbNo = dbNo;
                string conString = BuildConnectionString();
                if (string.IsNullOrEmpty(conString))
                {
                    MessageBox.Show("Verbindung zur Datenbank kann nicht aufgebaut werden.", "SQL-Verbindung fehlt", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                conn = new SqlConnection(conString);
                string initCat = "initial catalog=Velvelor";
                // This strips the three characters after "initial catalog=Velvelor", which are the
                // zero-padded company number. For example, DbNo 5 gives "Velvelor005", which is cut
                // back to "Velvelor".
                connWD = new SqlConnection(conString.Substring(0, conString.IndexOf(initCat) + initCat.Length) + conString.Substring(conString.IndexOf(initCat) + initCat.Length + 3));
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
            }
        }

        /// <summary>
        /// Opens and closes each connection once to show that it can be reached. The company
        /// connection is tried first. If it fails, the shared one is not tried and only that first
        /// exception is returned.
        /// </summary>
        public bool CheckDbConnections(out Exception exception)
        {
            exception = null;

            try
            {
                conn.Open();
                conn.Close();
                connWD.Open();
                connWD.Close();
            }
            catch (Exception ex)
            {
                exception = ex;
            }

            return exception == null;
        }
        /// <summary>
        /// The {0:000} format pads DbNo to at least three digits, so DbNo 42 gives the catalog
        /// Velvelor042. Integrated security is off, so the given user and password are used.
        /// </summary>
        private string BuildConnectionString()
        {
            return "data source=" + DataSource + ";User ID=" + UserID + "; Password=" + Password
                + "; initial catalog=Velvelor" + string.Format("{0:000}", DbNo) + ";integrated security=False";
        }

        /// <summary>
        /// Reads the shared user table in name order into a map from the Nummer column to the Name
        /// column. If a row fails, for example when a repeated Nummer makes Add throw, the
        /// connection is closed, the error is logged and the entries read so far are returned.
        /// </summary>
        public Dictionary<int, string> GetAllUser()
        {
            Dictionary<int, string> users = new Dictionary<int, string>();
            try
            {
                connWD.Open();
                SqlCommand sqlCommand = new SqlCommand("Select Name, Nummer From Velvelor_Passwd order by Name", connWD);
                using (SqlDataReader rdr = sqlCommand.ExecuteReader())
                {
                    while (rdr.Read())
                    {
                        if (rdr[0] != null)
                        {
                            users.Add(int.Parse(rdr[1].ToString()), rdr[0].ToString());
                        }
                    }
                }
                connWD.Close();
            }
            catch (Exception ex)
            {
                connWD?.Close();
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
            }

            return users;
        }

        public string FindAdressNameByNr(string Nr)
        {
            try
            {
                string retValue = "";
                if (!string.IsNullOrEmpty(Nr))
                {
                    SqlCommand myCommand;
                    // The first character of Nr picks the table and is then dropped. L1001 looks
                    // up 1001 among supplier addresses, and K2002, or any other first letter,
                    // looks up 2002 among customer addresses.
                    if (Nr.StartsWith("L"))
                    {
                        myCommand = new SqlCommand("Select Name1 from SLiefe_Adressen Where KundenNr = @knr", conn);
                    }
                    else
                    {
                        myCommand = new SqlCommand("Select Name1 from SKunde_Adressen Where KundenNr = @knr", conn);
                    }
                    Nr = Nr.Substring(1);
                    myCommand.Parameters.Add("@knr", System.Data.SqlDbType.NVarChar).Value = Nr.Trim();

                    // The finally block closes the connection even when the query throws; the
                    // exception then goes on to the outer catch. Only the first matching row is
                    // read.
                    conn.Open();
                    try
                    {
                        using (SqlDataReader rdr = myCommand.ExecuteReader())
                        {
                            if (rdr.Read() && rdr[0] != null)
                            {
                                retValue = rdr[0].ToString();
                            }
                        }
                    }
                    finally
                    {
                        conn.Close();
                    }
                    return retValue;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, MethodBase.GetCurrentMethod()?.Name);
            }

            // Reached for a null or empty Nr and after any logged exception, so callers must tell
            // null apart from the empty string returned when no row matches.
            return null;
        }
    }
}
