/*
 * Gives the program read access to two SQL Server catalogs: the numbered one serves accounts,
 * supplier lookups, addresses, payment terms and project search terms, and the base catalog is
 * queried only for the user list. The constructor builds both connection strings once, and each
 * query method then opens the connection it needs, runs a parameterized command, reads the rows
 * and closes it again. Because the connections are shared fields, calls must not overlap or nest,
 * since opening an already open SqlConnection throws. Errors are logged through NLog and turned
 * into empty or partial results rather than rethrown, so a caller cannot tell a failure from no
 * match.
 */
using Calvario.Configuration.Contract;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Reflection;
using System.Windows.Forms;

namespace ProfiBuchen
{
    /// <summary>
    /// Holds two connections: conn to the numbered catalog (Velvelor plus three digits) and connWD to
    /// the base catalog without the suffix.
    /// </summary>
    internal class DatabaseFunction : IDatabaseFunction
    {
        /// <summary>
        /// Numbered-catalog connection shared by every query method except GetAllUser; it stays
        /// unset if the constructor threw or returned early.
        /// </summary>
        private System.Data.SqlClient.SqlConnection conn;
        /// <summary>
        /// Base-catalog connection, used only by GetAllUser and CheckDbConnections.
        /// </summary>
        private System.Data.SqlClient.SqlConnection connWD;

        private static readonly NLog.Logger Logger = NLog.LogManager.GetCurrentClassLogger();

        public string DataSource { get; }
        public string UserID { get; }
        public string Password { get; }
        public int DbNo { get; }

        /// <summary>
        /// Stores the credentials, builds the numbered connection string and derives the base one
        /// from it. Any exception is logged and not rethrown, which leaves conn or connWD unset,
        /// and the methods below then fail inside their own catch blocks.
        /// </summary>
        public DatabaseFunction(string dataSource, string userID, string password, int dbNo)

        {
            try
            {
                DataSource = dataSource;
                UserID = userID;
                Password = password;
                DbNo = dbNo;

                string connString = BuildConnectionString();
                if (string.IsNullOrEmpty(connString))
                {
                    MessageBox.Show("Verbindung zur Datenbank kann nicht aufgebaut werden.", "SQL-Verbindung fehlt", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                conn = new SqlConnection(connString);

                string tmp = "initial catalog=Velvelor";
                // Cuts the three digits after "initial catalog=Velvelor" to reach the base catalog.
                // Example: "...initial catalog=Velvelor007;integrated..." becomes "...initial
                // catalog=Velvelor;integrated...". It relies on the suffix being exactly three
                // characters, which the {3:000} format gives for DbNo 0 to 999; larger numbers
                // produce more digits.
                string connStringWD = connString.Substring(0, connString.IndexOf(tmp) + tmp.Length) + connString.Substring(connString.IndexOf(tmp) + tmp.Length + 3);

                connWD = new SqlConnection(connStringWD);
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Probes both catalogs by opening and closing each connection in turn. The first failure
        /// stops the probe, so a bad numbered catalog leaves the base one untested. The caught
        /// exception comes back through the out parameter, and the result is true only when all
        /// four calls succeeded.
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

        private string BuildConnectionString()
        {
            // {3:000} pads DbNo to three digits, e.g. 7 gives Velvelor007. The constructor depends
            // on this exact "initial catalog=Velvelor" text when deriving the second connection
            // string.
            return string.Format("data source={0};User ID={1}; Password={2}; initial catalog=Velvelor{3:000};integrated security=False", this.DataSource, this.UserID, this.Password, DbNo);
        }

        /// <summary>
        /// Returns accounts filtered by the Skontokonto bit, ordered by KontoNr. On any error the
        /// rows read so far are returned and the connection is closed.
        /// </summary>
        public List<DataModel_DatevKonten> GetAllKonten(bool Skontokonten)
        {
            List<DataModel_DatevKonten> retVal = new List<DataModel_DatevKonten>();
            try
            {
                conn.Open();

                SqlCommand cmd = new SqlCommand("Select KontoNr, Bezeichnung, Buchungsschlüssel, MWSt from OP_DatevKonten2 Where Skontokonto = @skonto order by KontoNr", conn);
                cmd.Parameters.Add("@skonto", System.Data.SqlDbType.Bit);
                // The bool becomes bit 1 or 0, so only rows whose Skontokonto equals that value
                // come back; rows with NULL in that column match neither call.
                if (Skontokonten == true)
                {
                    cmd.Parameters["@skonto"].Value = 1;
                }
                else
                {
                    cmd.Parameters["@skonto"].Value = 0;
                }

                using (SqlDataReader oReader = cmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        DataModel_DatevKonten retData = new DataModel_DatevKonten();

                        if (oReader[0] != null)
                        {
                            retData.KontoNr = oReader[0].ToString();
                            if (oReader[1] != null)
                            {
                                retData.Bezeichnung = oReader[1].ToString();
                            }
                            if (oReader[2] != null)
                            {
                                retData.Buchungsschlüssel = oReader[2].ToString();
                            }
                            if (oReader[3] != null)
                            {
                                // The value goes to current-culture text and is parsed back in the
                                // same culture. A NULL MWSt becomes an empty string, which
                                // double.Parse rejects, and that ends the loop, so only earlier
                                // rows are returned.
                                retData.MWSt = double.Parse(oReader[3].ToString());
                            }
                        }

                        retVal.Add(retData);
                    }
                }
                conn.Close();
            }
            catch (Exception ex)
            {
                conn?.Close();
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return retVal;
        }

        /// <summary>
        /// Maps each user's Nummer to its Name from the base catalog's Velvelor_Passwd table, read
        /// in Name order. On any error connWD is closed and the users collected before the failing
        /// row are returned.
        /// </summary>
        public Dictionary<int, string> GetAllUser()
        {
            Dictionary<int, string> retVal = new Dictionary<int, string>();
            try
            {
                connWD.Open();

                SqlCommand cmd = new SqlCommand("Select Name, Nummer From Velvelor_Passwd order by Name", connWD);
                using (SqlDataReader oReader = cmd.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        if (oReader[0] != null)
                        {
                            // Nummer goes through int.Parse on its text, and Dictionary.Add throws
                            // on a number already present, so a non-numeric or repeated Nummer
                            // stops reading at that row.
                            retVal.Add(int.Parse(oReader[1].ToString()), oReader[0].ToString());
                        }
                    }
                }
                connWD.Close();
            }
            catch (Exception ex)
            {
                connWD?.Close();
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return retVal;
        }

        /// <summary>
        /// Runs a command whose first column is a supplier number and returns the distinct numbers
        /// in reader order, dropping repeats with a linear Contains check. With OpenCloseConnection
        /// false, the caller must already have opened conn and must close it afterwards. On any
        /// error conn is closed even in that mode, and an empty list is returned instead of the
        /// partial one.
        /// </summary>
        private List<string> FillLieferantenWithSQLCommand(SqlCommand command, bool OpenCloseConnection)
        {
            try
            {
                List<string> retVal = new List<string>();

                if (OpenCloseConnection == true)
                {
                    conn.Open();
                }

                using (SqlDataReader oReader = command.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        if (oReader[0] != null)
                        {
                            string tmpKundenNr = oReader[0].ToString();
                            if (retVal.Contains(tmpKundenNr) == false)
                            {
                                retVal.Add(tmpKundenNr);
                            }
                        }
                    }
                }
                if (OpenCloseConnection == true)
                {
                    conn.Close();
                }
                return retVal;
            }
            catch (Exception ex)
            {
                conn.Close();
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
                return new List<string>();
            }
        }

        /// <summary>
        /// Compares the trimmed input exactly with EigenKundenNrNeu and returns the KundenNr values
        /// found. Null or empty input skips the query and gives an empty list.
        /// </summary>
        public List<string> FindLieferantenByKundenNr(string KundenNr)
        {
            try
            {
                if (string.IsNullOrEmpty(KundenNr) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where EigenKundenNrNeu = @knr", conn);
                    cmd.Parameters.Add("@knr", System.Data.SqlDbType.NVarChar).Value = KundenNr.Trim();
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// Same pattern as FindLieferantenByKundenNr, comparing the trimmed input exactly with
        /// UStID.
        /// </summary>
        public List<string> FindLieferantenByUStId(string UStId)
        {
            try
            {
                if (string.IsNullOrEmpty(UStId) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where UStID = @uid", conn);
                    cmd.Parameters.Add("@uid", System.Data.SqlDbType.NVarChar).Value = UStId.Trim();
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// Looks in SLiefe_FIBU instead of SLiefe_Adressen. The match is exact, so an IBAN typed
        /// with spaces only matches a stored value spaced the same way.
        /// </summary>
        public List<string> FindLieferantenByIban(string Iban)
        {
            try
            {
                if (string.IsNullOrEmpty(Iban) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_FIBU Where IBAN = @iban", conn);
                    cmd.Parameters.Add("@iban", System.Data.SqlDbType.NVarChar).Value = Iban.Trim();
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        public List<string> FindLieferantenByMail(string Mail)
        {
            List<string> retVal = new List<string>();
            try
            {
                string tmpWeb = "";
                // Mail is read here before the empty check further down, so null input throws, is
                // logged, and yields an empty list.
                if (Mail.Contains("@") == true)
                {
                    // With several @ signs the suffix starts after the first one, so a@b@c gives
                    // b@c.
                    tmpWeb = Mail.Substring(Mail.IndexOf("@") + 1);
                }
                else
                {
                    tmpWeb = "";
                }

                if (string.IsNullOrEmpty(Mail) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where eMail = @mail", conn);
                    cmd.Parameters.Add("@mail", System.Data.SqlDbType.NVarChar).Value = Mail.Trim();
                    retVal.AddRange(FillLieferantenWithSQLCommand(cmd, true));
                }

                if (string.IsNullOrEmpty(tmpWeb) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where Homepage Like @mail", conn);
                    // The pattern has a leading % only, so a prefix such as a scheme or www is
                    // allowed. A Homepage stored with anything after the domain, such as a
                    // trailing slash, does not match.
                    cmd.Parameters.Add("@mail", System.Data.SqlDbType.NVarChar).Value = "%" + tmpWeb.Trim();
                    retVal.AddRange(FillLieferantenWithSQLCommand(cmd, true));
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return retVal;
        }

        /// <summary>
        /// Exact Homepage match, with no wildcard added as the mail lookup does.
        /// </summary>
        public List<string> FindLieferantenByWeb(string Website)
        {
            try
            {
                if (string.IsNullOrEmpty(Website) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where Homepage = @web", conn);
                    cmd.Parameters.Add("@web", System.Data.SqlDbType.NVarChar).Value = Website.Trim();
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// Substring search on either name column: the trimmed input is wrapped as %input%, so abc
        /// matches any Name1 or Name2 containing abc. A % or _ typed by the user keeps its LIKE
        /// meaning.
        /// </summary>
        public List<string> FindLieferantenByName(string Name)
        {
            try
            {
                if (string.IsNullOrEmpty(Name) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where Name1 Like @name or Name2 Like @name", conn);
                    cmd.Parameters.Add("@name", System.Data.SqlDbType.NVarChar).Value = string.Format("%{0}%", Name.Trim());
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// Substring search on the Straße column, with the pattern built the same way as in the
        /// name search.
        /// </summary>
        public List<string> FindLieferantenByStreet(string Street)
        {
            try
            {
                if (string.IsNullOrEmpty(Street) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where Straße Like @street", conn);
                    cmd.Parameters.Add("@street", System.Data.SqlDbType.NVarChar).Value = string.Format("%{0}%", Street.Trim());
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// One %input% pattern is tested against all four phone columns. The number is matched as
        /// typed, so different spacing or prefixes in the stored value prevent a match.
        /// </summary>
        public List<string> FindLieferantenByPhone(string Phone)
        {
            try
            {
                if (string.IsNullOrEmpty(Phone) == false)
                {
                    SqlCommand cmd = new SqlCommand("Select KundenNr from SLiefe_Adressen Where Telefon1 Like @phone or Telefon2 Like @phone or Mobil1 Like @phone or Mobil2 Like @phone", conn);
                    cmd.Parameters.Add("@phone", System.Data.SqlDbType.NVarChar).Value = string.Format("%{0}%", Phone.Trim());
                    return FillLieferantenWithSQLCommand(cmd, true);
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return new List<string>();
        }

        /// <summary>
        /// Formats the first matching address row as three lines: Name1, then Strasse, then PLZ1
        /// and Ort joined by a space. Example: the values N, S, P and O give N, NewLine, S,
        /// NewLine, then "P O". No row, empty input or an error all give an empty string.
        /// </summary>
        public string GetLieferantAdresse(string LieferNr)
        {
            try
            {
                if (string.IsNullOrEmpty(LieferNr) == false)
                {
                    string retVal = "";
                    //Name1, Strasse, PLZ1, Ort
                    conn.Open();
                    SqlCommand cmd = new SqlCommand("Select Name1, Strasse, PLZ1, Ort from SLiefe_Adressen Where KundenNr = @knr", conn);
                    cmd.Parameters.Add("@knr", System.Data.SqlDbType.NVarChar).Value = LieferNr;
                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            // {0} is the still-empty retVal, so the text starts directly with
                            // Name1.
                            retVal = string.Format("{0}{2}{1}{3}{1}{4} {5}", retVal, System.Environment.NewLine, oReader[0], oReader[1], oReader[2], oReader[3]);
                        }
                    }
                    conn.Close();
                    return retVal;
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
            return "";
        }

        /// <summary>
        /// Reads one supplier's payment terms from SLiefe_FIBU into the out parameters. These start
        /// at zero and empty, so a missing row or an empty LieferNr leaves those defaults.
        /// </summary>
        public void GetLieferantZBed(string LieferNr, out double ZBedSkonto, out int ZBedSkontoTage, out int ZBedTage, out string ZBedText)
        {
            ZBedSkonto = 0;
            ZBedSkontoTage = 0;
            ZBedTage = 0;
            ZBedText = "";
            try
            {
                if (string.IsNullOrEmpty(LieferNr) == false)
                {
                    conn.Open();
                    SqlCommand cmd = new SqlCommand("Select ZBedSkontoZeit, ZBedSkonto, ZBedFrist, ZBedText from SLiefe_FIBU Where KundenNr = @knr", conn);
                    cmd.Parameters.Add("@knr", System.Data.SqlDbType.NVarChar).Value = LieferNr;
                    using (SqlDataReader oReader = cmd.ExecuteReader())
                    {
                        if (oReader.Read())
                        {
                            // The direct casts need the columns to arrive as float and int. A
                            // DBNull or another numeric type throws; outputs assigned before that
                            // point keep what they read and the rest keep their defaults.
                            ZBedSkonto = (double)oReader["ZBedSkonto"];
                            ZBedSkontoTage = (int)oReader["ZBedSkontoZeit"];
                            ZBedTage = (int)oReader["ZBedFrist"];
                            ZBedText = oReader["ZBedText"].ToString();
                        }
                    }
                    conn.Close();
                }
            }
            catch (Exception ex)
            {
                conn?.Close();
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }
        }

        /// <summary>
        /// Returns PrjSuchbegriff for a project number, or an empty string. ExecuteScalar gives
        /// null when no row matches, and a DBNull value turns into an empty string through
        /// ToString. Query errors are swallowed by the inner catch without logging, and the close
        /// runs in its own try so a failure there cannot change the result.
        /// </summary>
        public String GetProjektSuchbegriff(string PrjNr)
        {
            string retVal = "";

            try
            {
                if (string.IsNullOrEmpty(PrjNr) == false)
                {
                    try
                    {
                        conn.Open();
                        SqlCommand cmd = new SqlCommand("Select PrjSuchbegriff from Projek_Vormaske Where PrjNr = @prjnr", conn);
                        cmd.Parameters.Add("@prjnr", System.Data.SqlDbType.NVarChar).Value = PrjNr;
                        var value = cmd.ExecuteScalar();
                        if (value != null)
                        {
                            retVal = value.ToString();
                        }
                        else
                        {
                            retVal = "";
                        }
                    }
                    catch (Exception)
                    {
                    }

                    try
                    {
                        conn.Close();
                    }
                    catch (Exception)
                    {
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex, System.Reflection.MethodBase.GetCurrentMethod().Name);
            }

            return retVal;
        }


    }
}
