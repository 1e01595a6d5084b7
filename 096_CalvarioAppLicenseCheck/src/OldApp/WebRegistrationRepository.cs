/*
 * Counts active rows in the Registrierung table that match a customer number, a registration key
 * and optionally a set of app codes. It uses one parameterized SQL query, with a connection opened
 * and closed on each call.
 */
using Microsoft.Data.SqlClient;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Calvario.AppLicenseCheck.OldApp
{
    /// <summary>
    /// Repository für Kommunikation mit der Webregistration.
    /// </summary>
    internal  class WebRegistrationRepository
    {
        private const string ConnectionString = "Data Source=db.example;Initial Catalog=SelreVex;Persist Security Info=True;User ID=<user>;Password=<password>;TrustServerCertificate='False'";

        /// <summary>
        /// Anzahl aktiver App-Registrierungen zählen.
        /// </summary>
        /// <param name="regKeyCode">Eigenschlüssel</param>
        /// <param name="appCodes">Appcode, der zur Lizenzprüfung am Server gesendet wird.</param>
        public int GetCountActiveAppRegistrations(string regKeyCode, string calvarioKundenNr, IEnumerable<string> appCodes)
        {
            // An empty customer number or key also matches rows where that column is null; for
            // example, an empty key yields "([RegKeyCode] = @RegKeyCode or [RegKeyCode] is null)".
            var sql = "select count(*) from Registrierung where (" +
               "[KundeNr] = @KundeNr" + (string.IsNullOrEmpty(calvarioKundenNr) ? " or [KundeNr] is null)" : ")") + " and (" +
               "[RegKeyCode] = @RegKeyCode" + (string.IsNullOrEmpty(regKeyCode) ? " or [RegKeyCode] is null)" : ")") +
               " and [Aktiv] = @Aktiv";

            var param_Dic = new Dictionary<string, object>
            {
                { "KundeNr", calvarioKundenNr },
                { "RegKeyCode", regKeyCode},
                { "Aktiv", true }
            };
            // Each app code gets its own numbered parameter, so codes "X" and "Y" give " and
            // (AppCode=@AppCode0 or AppCode=@AppCode1)". With no codes the filter is left out and
            // any app counts.
            if (appCodes is not null && appCodes.Count() > 0)
            {
                sql += " and (";
                for (int i = 0; i <= appCodes.Count() - 1; i++)
                {
                    if (i > 0)
                    {
                        sql += " or ";
                    }
                    sql += "AppCode=@AppCode" + i.ToString();
                    param_Dic.Add("AppCode" + i.ToString(), appCodes.ElementAt(i));
                }
                sql += ")";
            }

            // COUNT(*) without grouping always returns one row, so the scalar is never null and
            // the cast to int holds.
            return (int)DbScalar(sql, param_Dic);
        }

        private object DbScalar(string pstrSQL, Dictionary<string, object> dicParams = null)
        {
            using (var con = new SqlConnection(ConnectionString))
            {
                con.Open();

                using (var cmd = new SqlCommand(pstrSQL, con))
                {
                    if (dicParams is not null)
                    {
                        foreach (var param in dicParams)
                        {
                            // Null values are sent as DBNull, so every parameter named in the
                            // query is still defined.
                            cmd.Parameters.AddWithValue($"@{param.Key}", (param.Value ?? DBNull.Value));
                        }
                    }

                    return cmd.ExecuteScalar();
                }
            }
        }
    }
}
