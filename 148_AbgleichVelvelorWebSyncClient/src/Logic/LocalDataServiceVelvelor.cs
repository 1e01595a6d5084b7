/*
 * Provides the sync client's local lookups and its bookkeeping on the Velvelor databases. The two
 * queries each open their own DBContextVelvelor on the global connection string and dispose it
 * when the method ends. The public UpdateUntrackedRows methods go through a private read/write
 * pair, so each call rereads the whole list, changes it and writes it back. Insert and delete keep
 * at most one copy of each scope name. The last public method removes one scope's row from a
 * client scope-info table in a named database.
 */
using AbgleichVelvelor.Data;
using AbgleichVelvelor.Data.ModelVelvelor;
using Calvario.Configuration.Contract;
using Microsoft.EntityFrameworkCore;
using System.Collections.Generic;

namespace AbgleichVelvelor.WebSyncClient.Logic
{
    /// <summary>
    /// Local state for syncing Velvelor databases. The UpdateUntrackedRows markers are kept per
    /// database in the global settings, as a "|"-separated list of scope names.
    /// </summary>
    public class LocalDataServiceVelvelor : ILocalDataService
    {
        readonly VelvelorDbSettings _velvelorDbSettings;
        readonly ISettings _velvelorGlobalSettings;

        public LocalDataServiceVelvelor(VelvelorDbSettings velvelorDbSettings, ISettings velvelorGlobalSettings)
        {
            _velvelorDbSettings = velvelorDbSettings;
            _velvelorGlobalSettings = velvelorGlobalSettings;
        }

        public List<string> GetPrjNrsOfSynchronizedPrjPos(int firmenNr)
        {
            using var context = new DBContextVelvelor(_velvelorDbSettings.ConnectionStringVelvelorGlobal);
            // The first ToList runs the query, so the Substring step happens in memory.
            // Substring(8) cuts off the eight characters of "Projekt ", which the StartsWith
            // filter guarantees are there. Löschen != true keeps rows where it is false or null.
            return context.XEVDAVELGlobal_Synchros
                .Where(x => x.BezugAuf.StartsWith("Projekt ") && x.Bereich == "ProjektPositionen" && x.FirmenNr == firmenNr && x.Löschen != true)
                .ToList()
                .Select(x => { var bezAuf = x.BezugAuf; return bezAuf.Substring(8, bezAuf.Length - 8); })   // "Projekt XY" -> "XY"
                .ToList();
        }

        public int GetFirmenNrFromView(int firmenNr, string velvelorDbTablePrefix)
        {
            using var context = new DBContextVelvelor(_velvelorDbSettings.ConnectionStringVelvelorGlobal);
            // Only the first view row for the company is used.
            var sicht = context.XVELVELORGlobal_Sichtens.FirstOrDefault(x => x.FirmenNr == firmenNr);
            if (sicht != null)
            {
                // Looks up the column named velvelorDbTablePrefix by reflection. If there is no
                // such property, or its value is null or 0, the company's own number is kept.
                int? sichtFirmenNr = (int?)typeof(XVELVELORGlobal_Sichten).GetProperty(velvelorDbTablePrefix)?.GetValue(sicht);
                if (sichtFirmenNr.HasValue && sichtFirmenNr != 0)
                    firmenNr = sichtFirmenNr.Value;
            }
            return firmenNr;
        }

        List<string> ReadUpdateUntrackedRows(string dbName)
        {
            // The bool result of TryReadSetting is not checked. A missing or empty setting gives
            // an empty list, and "A|B" gives ["A", "B"].
            _velvelorGlobalSettings.TryReadSetting<string>("AbgleichVelvelor", $"{dbName}_UpdateUntrackedRows", out var scopeNamesString);
            return !string.IsNullOrEmpty(scopeNamesString) ? scopeNamesString.Split('|').ToList() : new List<string>();
        }

        void WriteUpdateUntrackedRows(string dbName, List<string> scopeNamesList)
        {
            // An empty list is written as an empty string, which ReadUpdateUntrackedRows reads
            // back as an empty list.
            var scopeNamesString = string.Join("|", scopeNamesList);
            _velvelorGlobalSettings.WriteSetting<string>("AbgleichVelvelor", $"{dbName}_UpdateUntrackedRows", scopeNamesString);
        }

        public void DeleteUpdateUntrackedRows(string dbName, string scopeName)
        {
            var scopeNameList = ReadUpdateUntrackedRows(dbName);
            // Writes only when the name is present, so an unknown scope leaves the setting
            // unchanged.
            if (scopeNameList.Contains(scopeName))
            {
                scopeNameList.Remove(scopeName);
                WriteUpdateUntrackedRows(dbName, scopeNameList);
            }
        }

        public bool GetUpdateUntrackedRows(string dbName, string scopeName)
        {
            return ReadUpdateUntrackedRows(dbName).Contains(scopeName);
        }

        public void InsertUpdateUntrackedRows(string dbName, string scopeName)
        {
            var scopeNameList = ReadUpdateUntrackedRows(dbName);
            // Because names already present are skipped here, the single-occurrence List.Remove in
            // DeleteUpdateUntrackedRows clears a marker completely.
            if (!scopeNameList.Contains(scopeName))
            {
                scopeNameList.Add(scopeName);
                WriteUpdateUntrackedRows(dbName, scopeNameList);
            }
        }

        public void DeleteLocalScopeInfoClient(string dbName, string scopeInfoTableName, string scopeName)
        {
            // The doubled braces leave a literal {0}, which ExecuteSqlRaw binds to scopeName as a
            // parameter. The database and table names go into the SQL text through QuoteIdentifier
            // as a three-part name, so the global connection can address another database.
            var sql = $"DELETE FROM {QuoteIdentifier(dbName)}.dbo.{QuoteIdentifier(scopeInfoTableName + "_client")} WHERE sync_scope_name={{0}}";
            using var context = new DBContextVelvelor(_velvelorDbSettings.ConnectionStringVelvelorGlobal);
            context.Database.ExecuteSqlRaw(sql, scopeName);
        }

        /// <summary>
        /// Wraps a name in square brackets and doubles each ], so "a]b" becomes "[a]]b]"; a null
        /// name gives "[]".
        /// </summary>
        static string QuoteIdentifier(string name) => "[" + name?.Replace("]", "]]") + "]";
    }
}
