// Fixture of the DMS tests: SQL Server stand-in with the databases Velvelor, Velvelor001 and Dokumentenmanagement,
// the DokManServicesNET stand-in (stubs/DokManServicesNET), the Velvelor path in the registry, the customer number
// and the web service URL as the programs keep them, then DokumentenmanagementFactory.Create() and Init as a caller does.
using System;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;
using System.Threading;
using CS.Tests.Shared;
using Dokumentenmanagement.API;
using Microsoft.Win32;

namespace CS.Tests.DMS
{
    /// <summary>
    /// Through IClassFixture, one instance serves every test of a class: it is built before the
    /// first test and disposed after the last.
    /// </summary>
    public class DmsFixture : IDisposable
    {
        public const string KundenNr = "12345";
        public readonly SqlServerStandIn Sql;
        public readonly string Web;
        /// <summary>
        /// A unique temporary folder that is written to the registry as the Velvelor path.
        /// </summary>
        public readonly string VelvelorPfad = Path.Combine(Path.GetTempPath(), "dmstest-" + Guid.NewGuid().ToString("N"));
        public readonly IDokumentenmanagement Dms;
        readonly Process _web;

        public DmsFixture()
        {
            // Each argument names a database and the script it is created from.
            Sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Dokumentenmanagement=db/Dokumentenmanagement.sql");
            // Port 0 lets the web host choose a free port; standard output is redirected so the
            // address it prints can be read.
            _web = Process.Start(new ProcessStartInfo("dotnet", $"\"{Path.Combine(SqlServerStandIn.RepoRoot, "stubs/DokManServicesNET/bin/Debug/net10.0/DokManServicesNET.dll")}\" --port 0")
            { UseShellExecute = false, RedirectStandardOutput = true });
            // Takes the first http address on the first output line and trims any trailing slash,
            // so paths starting with / append cleanly. If nothing is printed, Web stays empty.
            Web = Regex.Match(_web.StandardOutput.ReadLine() ?? "", @"http://\S+").Value.TrimEnd('/');
            Directory.CreateDirectory(VelvelorPfad);
            // Opens the 32-bit registry view under LocalMachine, which requires write rights
            // there.
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("VelveLor", VelvelorPfad);
            var da = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = Sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password };
            string msg = "";
            // Stores the customer number that Init is expected to return as SharedCodexKundenNr.
            new Common.VB.Data.Repositories.VelvelorTransmitRepository(da).Insert(new Common.VB.Data.Entities.VelvelorTransmit { Kunde = KundenNr }, ref msg);
            // The web address is stored with an empty UserID; Init reads it into
            // SharedDokuAppWebServiceBaseUrl.
            Execute("Velvelor", "INSERT INTO XPASGLOBAL_Einstellungen (Einstellung, Wert, UserID) VALUES ('DokuAppWebServiceBaseUrl', @p0, '')", Web);

            // Init must follow Create before any other call; its user, tester, is the one that
            // checkouts record.
            Dms = DokumentenmanagementFactory.Create();
            Dms.Init(Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, "tester", 1, "DmsTests");
            // An empty LastError means success; the SQL log is appended to the message to help
            // trace a failing setup.
            if (Dms.LastError != "") throw new InvalidOperationException("Init: " + Dms.LastError + Sql.Log);
            // Creates main category I90 and its subcategory I91, the default category tests file
            // under.
            Dms.HauptkategorieSpeichern("I90", "Rechnungen", false, "", false, false);
            Dms.UnterkategorieSpeichern("I90", "I91", "Eingangsrechnungen", "", false, false);
        }

        public object Scalar(string db, string sql, params object[] args)
        {
            using (var c = new SqlConnection(Sql.ConnectionString(db)))
            {
                c.Open();
                var cmd = new SqlCommand(sql, c);
                // Arguments become @p0, @p1 and so on in order, so the SQL must use those names.
                for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i]);
                // Returns the first column of the first row, or null when there is no row; the
                // connection is closed after each call.
                return cmd.ExecuteScalar();
            }
        }

        public void Execute(string db, string sql, params object[] args) => Scalar(db, sql, args);

        /// <summary>A new document file in the caller's folder (a Windows-style path, as the programs pass it).</summary>
        public string NeueDatei(string name, string inhalt)
        {
            // Every new file goes into eingang, and a repeated name overwrites the earlier file.
            string dir = Path.Combine(VelvelorPfad, "eingang");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(dir, name), inhalt);
            // Joined with a backslash rather than Path.Combine, so the path keeps the Windows
            // form.
            return dir + "\\" + name;
        }

        public string WebGet(string path) { using (var wc = new WebClient()) return wc.DownloadString(Web + path); }

        public string WebPost(string path, string json)
        {
            using (var wc = new WebClient())
            {
                wc.Headers[HttpRequestHeader.ContentType] = "application/json";
                return wc.UploadString(Web + path, json);
            }
        }

        public void Dispose()
        {
            // InvalidOperationException is ignored for a process that has already exited; the wait
            // is capped at five seconds.
            try { _web.Kill(); _web.WaitForExit(5000); } catch (InvalidOperationException) { }
            Sql.Dispose();
            // An IOException during cleanup is ignored so that Dispose still completes.
            try { Directory.Delete(VelvelorPfad, true); } catch (IOException) { }
        }
    }
}
