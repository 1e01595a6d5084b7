/*
 * Maps a database name onto one of three category constants, returning an empty string when none
 * applies.
 */
using System.Linq;

namespace AbgleichVelvelor.Shared
{
    public static class CodexDbType
    {
        public const string VelvelorGlobal = "VelvelorGlobal";
        public const string VelvelorFirma = "VelvelorFirma";
        public const string DMS = "DMS";

        public static string FromDbName(string dbName)
        {
            // Null, empty or whitespace-only names give an empty string.
            if (string.IsNullOrWhiteSpace(dbName))
            {
                return "";
            }

            // Only the part after the first dot is checked, so "x.Velvelor" counts as global.
            if (dbName.Contains('.'))
            {
                // Only the first dot splits, so "a.b.Velvelor" leaves "b.Velvelor", which matches
                // nothing and gives an empty string.
                dbName = dbName.Substring(dbName.IndexOf('.') + 1);
            }

            // The exact match must come before the prefix test, because "Velvelor" also starts
            // with "Velvelor" and would otherwise count as a company database.
            if (string.Equals(dbName, "Velvelor", System.StringComparison.OrdinalIgnoreCase))
            {
                return VelvelorGlobal;
            }
            else if (dbName.IndexOf("Velvelor", System.StringComparison.OrdinalIgnoreCase) == 0)
            {
                // For example, "VelvelorKunde" or "x.velvelor2" lands here, since the prefix test
                // ignores case.
                return VelvelorFirma;
            }
            else if (string.Equals(dbName, "Dokumentenmanagement", System.StringComparison.OrdinalIgnoreCase))
            {
                return DMS;
            }
            else
            {
                return "";
            }
        }
    }
}
