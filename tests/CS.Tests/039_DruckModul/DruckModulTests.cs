// Print module of the employee list (039, "DruckModul"): started as its host starts it ("DruckModul.exe 001 <BenutzerNr>",
// a process of its own on the X display), the Velvelor folder from HKLM\Software\Codex\Pfade, its calsavex.ini naming the
// SQL Server stand-in, the lists in Listen\cdformula.001; List & Label is the stand-in, whose preview lands in <list>.ll.
extern alias DruckModul;
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using CS.Tests.Shared;
using Microsoft.Win32;
using Xunit;
using DruckModul::Common.VB.Classes;

namespace CS.Tests.DruckModulTests
{
    /// <summary>
    /// Shared once by all tests of DruckModulTests through IClassFixture: the constructor sets up
    /// the folder tree, the registry value, the ini, the list definition and the rows in three
    /// databases before the first test runs.
    /// </summary>
    public class DruckModulFixture : SqlServerStandIn
    {
        /// <summary>
        /// The Guid in "N" format (32 hex digits, no hyphens) makes the folder unique per run. The
        /// layouts and the preview file that the first test waits for live here.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "druckmodul-" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// Each argument pairs a database name with its script. Velvelor holds the users, and
        /// Velvelor001 and Velvelor002 are built from the same company script, which gives two
        /// companies with one schema for the company-change test.
        /// </summary>
        public DruckModulFixture() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql")
        {
            var velvelor = Path.Combine(Dir, "velvelor");
            Directory.CreateDirectory(Path.Combine(velvelor, "Listen"));
            // Written under the 32-bit registry view, which is the view that OpenBaseKey reads
            // back here.
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
            {
                key.SetValue("Velvelor", velvelor);
                key.Flush(); // Mono writes its registry file a few seconds later; the program is started at once
            }
            File.WriteAllText(Path.Combine(velvelor, "calsavex.ini"), $"[Version]\r\nSQLServer={DataSource}\r\nSQLUser={User}\r\nSQLPasswort={Password}\r\n");
            // The section names two layouts. The first, Standard, points at Standard.lst in Dir,
            // and its preview Standard.ll is the file the process test waits for.
            File.WriteAllText(Path.Combine(velvelor, "Listen", "cdformula.001"),
                $"[Mitarbeiter-Mitarbeiterliste]\r\n1=Standard,{Dir}/Standard.lst,1\r\n2=MitLohn,{Dir}/MitLohn.lst,0\r\n");
            // The layout files only have to exist; their text is arbitrary.
            File.WriteAllText(Path.Combine(Dir, "Standard.lst"), "layout");
            File.WriteAllText(Path.Combine(Dir, "MitLohn.lst"), "layout");
            // User 1 has only AufrufMitarbeiterEinsehen set and user 2 has neither flag, which is
            // what the rights test checks.
            Execute("Velvelor", "INSERT INTO Velvelor_Passwd (Nummer, Name, AufrufMitarbeiter, AufrufMitarbeiterEinsehen) VALUES (1, 'leser', 0, 1)");
            Execute("Velvelor", "INSERT INTO Velvelor_Passwd (Nummer, Name, AufrufMitarbeiter, AufrufMitarbeiterEinsehen) VALUES (2, 'ohne', 0, 0)");
            // Company 001 holds Meier and Schulz and company 002 holds only Weber. The preview
            // test expects Status 2 to show as Bauleiter and Status 8 as Helfer.
            Execute("Velvelor001", "INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Status) VALUES (1, '1', 'Meier', 2)");
            Execute("Velvelor001", "INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Status) VALUES (2, '2', 'Schulz', 8)");
            // Nummer is a string and matches the Stammdaten Nummer. The preview accepts 21.5 with
            // either a dot or a comma, so the number format of the culture doesn't matter.
            Execute("Velvelor001", "INSERT INTO SMitarb_Lohndaten (Nummer, StdLohnAkt) VALUES ('1', 21.5)");
            Execute("Velvelor001", "INSERT INTO SMitarb_Lohndaten (Nummer, StdLohnAkt) VALUES ('2', 17)");
            Execute("Velvelor002", "INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Status) VALUES (1, '1', 'Weber', 0)");
            Execute("Velvelor002", "INSERT INTO SMitarb_Lohndaten (Nummer, StdLohnAkt) VALUES ('1', 19)");
        }

        /// <summary>
        /// Opens a new connection for each statement and closes it again, so nothing is held
        /// between inserts.
        /// </summary>
        void Execute(string db, string sql)
        {
            using (var con = new System.Data.SqlClient.SqlConnection(ConnectionString(db)))
            using (var cmd = new System.Data.SqlClient.SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }
    }

    public class DruckModulTests : IClassFixture<DruckModulFixture>
    {
        readonly DruckModulFixture _f;
        public DruckModulTests(DruckModulFixture f) => _f = f;

        [Fact]
        public void The_employee_list_of_the_company_is_bound_to_List_and_Label_and_previewed()
        {
            // Points at the Debug net48 build output, so the program has to be built before this
            // test runs.
            var exe = Path.Combine(SqlServerStandIn.RepoRoot, "039_CommonVBClasses", "src", "bin", "Debug", "net48", "DruckModul.exe");
            var preview = Path.Combine(_f.Dir, "Standard.ll");
            var psi = new ProcessStartInfo("mono", $"\"{exe}\" 001 1") { UseShellExecute = false };
            // MONO_IOMAP=all makes Mono match paths case-insensitively and accept backslashes.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                // Polls for up to 120 × 500 ms = 60 s. The extra 500 ms gives the writer time to
                // finish, and then the process is killed because it does not exit on its own.
                for (int i = 0; i < 120 && !File.Exists(preview); i++) Thread.Sleep(500);
                Thread.Sleep(500);
                if (!p.HasExited) p.Kill();
            }

            // If no preview appeared, ReadAllText throws and the test fails here.
            var text = File.ReadAllText(preview);
            Assert.Contains("Mitarbeiter", text);
            // Columns are separated by " | ", and [^\n]* keeps each match inside the row that
            // starts with "1 | 1 |".
            Assert.Matches(@"\n1 \| 1 \|[^\n]*\| Meier \|[^\n]*\| 21[.,]5 \|[^\n]*\| Bauleiter", text);
            Assert.Matches(@"\n2 \| 2 \|[^\n]*\| Schulz \|[^\n]*\| Helfer", text);
        }

        [Fact]
        public void The_rights_of_a_user_come_from_Velvelor_Passwd()
        {
            var drucken = new clsDrucken();
            AppSettings.FirmenNr = "001";
            AppSettings.BenutzerNr = 1;
            // Checked before the rights are queried, so a wrong database type fails here rather
            // than inside getUserRight.
            Assert.Equal(eDatabaseType.SQL, AppSettings.DatabaseType);
            Assert.True(drucken.getUserRight("MitarbeiterEinsehen"));
            // Expected false for both users, whose AufrufMitarbeiter is 0.
            Assert.False(drucken.getUserRight("MitarbeiterVerwalten"));
            AppSettings.BenutzerNr = 2;
            Assert.False(drucken.getUserRight("MitarbeiterEinsehen"));
            Assert.False(drucken.getUserRight("MitarbeiterVerwalten"));
        }

        [Fact]
        public void The_employee_list_follows_a_change_of_company()
        {
            var drucken = new clsDrucken();
            // A local function, so each call queries again and picks up the FirmenNr that is set
            // at that moment.
            string[] Namen() => drucken.CreateDataTableMitarbeiter(drucken.getSQLString("Mitarbeiter", "", "Name"), "")
                .Rows.Cast<System.Data.DataRow>().Select(r => r["Name1"].ToString()).ToArray();
            AppSettings.FirmenNr = "001";
            Assert.Equal(new[] { "Meier", "Schulz" }, Namen());
            // The same clsDrucken instance has to follow the change to 002 and return Weber alone.
            AppSettings.FirmenNr = "002";
            Assert.Equal(new[] { "Weber" }, Namen());
        }
    }
}
