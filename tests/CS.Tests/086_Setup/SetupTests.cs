using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Classes;
using CS.Tests.Shared;
using Microsoft.Win32;
using Xunit;

namespace CS.Tests.Setup
{
    public class VelvelorFirmaDb : SqlServerStandIn
    {
        public VelvelorFirmaDb() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql") { }
    }

    /// <summary>
    /// The setup (086) as frmStart runs it: the setup permission through LIC_Transmit (056) against the local Velvelor
    /// database and the licence database that calsavex.ini [Transmit] WebServer points at (here a refused port); then,
    /// behind that check, the install engine's steps in the order of frmStatusMessage.KopiervorgangMitMessage.
    /// </summary>
    public class SetupTests : IClassFixture<VelvelorFirmaDb>
    {
        private readonly VelvelorFirmaDb _sql;
        // Windows paths, as the setup builds them (MONO_IOMAP=all maps them)
        private readonly string _ordner = Path.Combine(Path.GetTempPath(), "setup-" + Guid.NewGuid().ToString("N")).Replace('/', '\\');
        private readonly string _velvelorPfad;

        public SetupTests(VelvelorFirmaDb sql)
        {
            _sql = sql;
            // Ends with a backslash because later paths are built by plain concatenation, such as
            // the ini file name and the Setups subfolders.
            _velvelorPfad = _ordner + "\\Velvelor\\";
            Directory.CreateDirectory(_velvelorPfad);
            // Writes the path under the 32-bit registry view, so each test's new folder replaces
            // the value left by the previous test.
            RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade").SetValue("Velvelor", _velvelorPfad);
            // WebServer is written as host,port; it reappears as the Data Source of the licence
            // connection string.
            File.WriteAllText(_velvelorPfad + "calsavex.ini", "[Version]\r\nSQLServer=" + sql.DataSource + "\r\nSQLUser=sa\r\nSQLPasswort=" + SqlServerStandIn.Password +
                              "\r\n[Letzte_Firma]\r\nFirma=1\r\n[Transmit]\r\nWebServer=127.0.0.1,1\r\n");
            AppSettings.VelvelorPfad = _velvelorPfad;
            AppSettings.VelvelorPfadSetup = _velvelorPfad + "Setups\\";
            AppSettings.VelvelorPfadClient = _velvelorPfad + "Setups\\Clients\\";
            AppSettings.VelvelorPfadRestore = _velvelorPfad + "Setups\\Restore\\";
            // The test assembly's folder serves as the CD path and the Transmitter is loaded from
            // it, whereas the empty temp folder yields Transmit-Modul nicht gefunden.
            AppSettings.CDPfad = Path.GetDirectoryName(typeof(SetupTests).Assembly.Location) + "\\";
            AppSettings.InstallationsModus = AppSettings.EnumInstallModus.Update;
        }

        [Fact]
        public void SetupBerechtigung_LizenzServerVerweigert_FehlerSetupPruefung()
        {
            // Gives the firm database a company address before the permission check runs.
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand("INSERT INTO Firmen_Adressen (Name1, [Straße], PLZ, Ort, EMail) VALUES (@n, @s, @p, @o, @e)", con))
            {
                cmd.Parameters.AddWithValue("n", "Dachdeckerei Muster");
                cmd.Parameters.AddWithValue("s", "Hauptstr. 1");
                cmd.Parameters.AddWithValue("p", "30159");
                cmd.Parameters.AddWithValue("o", "Hannover");
                cmd.Parameters.AddWithValue("e", "info@muster.de");
                con.Open();
                cmd.ExecuteNonQuery();
            }

            // The refused connection to the licence server makes the check return false and sets
            // the status to FehlerSetupPruefung.
            Assert.False(HelperTransmitter.PruefeSetupBerechtigung());
            Assert.Equal(AppSettings.EnumSetupStatus.FehlerSetupPruefung, AppSettings.Status);
        }

        [Fact]
        public void Transmitter_LiestLizenzServerAusCalsavex_VerbindungAbgelehnt()
        {
            string err = "";
            var transmit = Transmitter.TransmitterLaden(AppSettings.CDPfad, "", _sql.DataSource, "sa", SqlServerStandIn.Password, 0, false, ref err);
            Assert.Equal("", err);
            Assert.Contains("Data Source=127.0.0.1,1;", transmit.ConnectionStringWebServer);
            // With the connection refused, the query returns an empty string and the SqlException
            // text is kept in LastError instead of being thrown.
            Assert.Equal("", transmit.GetTabelleKundenWebServer("Name1=Dachdeckerei Muster"));
            Assert.Contains("SqlException", transmit.LastError);

            Transmitter.TransmitterLaden(_ordner, "", _sql.DataSource, "sa", "", 0, false, ref err);
            Assert.Contains("Transmit-Modul nicht gefunden.", err);
        }

        /// <summary>
        /// Each entry's content is its own name, so after extraction a file's text shows which
        /// archive it came from.
        /// </summary>
        private static void Zip(string zipPath, params string[] entries)
        {
            using (var zip = ZipFile.Open(zipPath, ZipArchiveMode.Create))
                foreach (var entry in entries)
                    using (var w = new StreamWriter(zip.CreateEntry(entry).Open())) w.Write(entry);
        }

        [Fact]
        public void Installation_KopiertClientsRestoreUndProgramme_SchreibtInis()
        {
            string cd = _ordner + "\\CD\\";
            Directory.CreateDirectory(cd + "Clients");
            Directory.CreateDirectory(cd + "Restore");
            File.WriteAllText(cd + "Clients\\Client.txt", "client");
            // The restore ini names 2025.2, the version that is later read back for Velvelor.
            File.WriteAllText(cd + "Restore\\Version.ini", "[Velvelor]\r\nVersion=2025.2\r\n");
            Zip(cd + "Restore\\Velvelor_2025.1.zip", "Velvelor.exe");
            // There are two Velvelor archives and only the newer one has Daten/Muster.txt, so
            // finding that file shows that the 2025.2 archive was used.
            Zip(cd + "Restore\\Velvelor_2025.2.zip", "Velvelor.exe", "Daten/Muster.txt");
            Zip(cd + "Restore\\WinPlaner_2025.2.zip", "WinPlaner.exe");
            // An old executable sits in the install folder so the test can see it removed and then
            // replaced with the archive's content.
            File.WriteAllText(_velvelorPfad + "Velvelor.exe", "alt");
            AppSettings.CDPfadClients = cd + "Clients\\";
            AppSettings.CDPfadRestore = cd + "Restore\\";
            // The zip list is taken after the archives exist, because the later program selection
            // works from it.
            AppSettings.ListerAllerClientRestoreZips = HelperFunctionsSetup.GetListeAllerClientRestoreZips();
            AppSettings.ProgrammeInstallieren = new[] { "Velvelor", "WinPlaner", "WinBZP" }
                .Select(n => new ProgramInfo { Name = n, InstallationsPfad = HelperFunctionsSetup.GetInstallPath(n) }).ToList();
            // Only the WinPlaner install path is listed for creation, and that folder is where its
            // executable is expected at the end.
            AppSettings.PfadeAnlegen = new List<string> { HelperFunctionsSetup.GetInstallPath("WinPlaner") };
            string err = "";

            // Each step returns a list that stays empty when nothing failed.
            Assert.Empty(HelperFunctionsSetup.InstallationsPfadeAnlegen(ref err));
            Assert.Empty(HelperFunctionsSetup.KopiereClients(null, null, ref err));
            Assert.Empty(HelperFunctionsSetup.KopiereRestore(null, null, ref err));
            AppSettings.ProgrammeZuKopieren = HelperFunctionsSetup.ErmittleZuKopierendeProgramme(null, null, ref err);
            // WinBZP has no zip on the CD; Velvelor takes the newest of its two zips
            Assert.Equal(new[] { "Velvelor_2025.2.zip", "WinPlaner_2025.2.zip" }, AppSettings.ProgrammeZuKopieren.Select(p => p.ZipName));
            Assert.Equal("2025.2", AppSettings.ProgrammeZuKopieren[0].NeueVersion);
            // Removes the old executable before copying, as checked right after, so the later file
            // content proves it came from the archive.
            Assert.Empty(HelperFunctionsSetup.DeleteFilesFromInstallPath(_velvelorPfad, AppSettings.ProgrammeZuKopieren, null, null, ref err));
            Assert.False(File.Exists(_velvelorPfad + "Velvelor.exe"));
            Assert.Empty(HelperFunctionsSetup.CopyFilesAndFolders(AppSettings.VelvelorPfadRestore, _velvelorPfad, AppSettings.ProgrammeZuKopieren, null, null, ref err));
            HelperFunctionsSetup.SchreibeSetupINIDateien(null, ref err);
            Assert.Equal("", err);
            HelperFunctionsSetup.SchreibeInstallInfoINIDateien(null, ref err);
            Assert.Equal("", err);

            Assert.Equal("client", File.ReadAllText(_velvelorPfad + "Setups\\Clients\\Client.txt"));
            Assert.Equal("Velvelor.exe", File.ReadAllText(_velvelorPfad + "Velvelor.exe"));
            Assert.Equal("Daten/Muster.txt", File.ReadAllText(_velvelorPfad + "Daten\\Muster.txt"));
            Assert.Equal("WinPlaner.exe", File.ReadAllText(_ordner + "\\WinPlaner\\WinPlaner.exe"));
            Assert.Equal("2025.2", HelperFunctionsSetup.GetFileVersionFromRestoreIni("Velvelor", "Version.ini", AppSettings.VelvelorPfadRestore, true, ref err));
            // All three configured names are reported as installed, including WinBZP, although no
            // archive was copied for it.
            Assert.Equal(new[] { "Velvelor", "WinPlaner", "WinBZP" }, HelperFunctionsSetup.ErmittleInstallierteProgramme(_velvelorPfad, ref err).Select(p => p.Name));
        }

        [Fact]
        public void Installation_FehlendesZip_ProgrammNichtKopiert()
        {
            string err = "";
            // The source folder has no archives. WinOP is reported as not copied and err is
            // filled, while WordAddIn, whose install path is INSTALLATION, is not in the returned
            // list.
            var notCopied = HelperFunctionsSetup.CopyFilesAndFolders(_ordner, _velvelorPfad, new List<ProgramInfo> {
                new ProgramInfo { Name = "WinOP", ZipName = "WinOP.zip", InstallationsPfad = _velvelorPfad },
                new ProgramInfo { Name = "WordAddIn", ZipName = "WordAddIn.zip", InstallationsPfad = "INSTALLATION" } }, null, null, ref err);
            Assert.Equal(new[] { "WinOP" }, notCopied);
            Assert.NotEqual("", err);
            // A missing Version.ini gives an empty version and an error message that ends with the
            // file name and ist nicht vorhanden.
            Assert.Equal("", HelperFunctionsSetup.GetFileVersionFromRestoreIni("Velvelor", "Version.ini", _ordner, false, ref err));
            Assert.EndsWith("Version.ini ist nicht vorhanden", err);
        }
    }
}
