/*
 * Runs the launcher's update steps in the order the test calls them, against a temporary folder
 * tree that stands for the network restore share and the local program folder. The constructor
 * builds both folders and writes a restore Version.ini of 2025.2. It points the shared AppSettings
 * instance at those folders, so every HelperFunctions call reads its paths and program list from
 * there. Each test builds its own zip archives with Zip. It then checks the version compare, the
 * copy, the deletion of older executables and the written client version, and how the registry app
 * path is derived.
 */
extern alias launcher;
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Xunit;
using AppSettings = launcher::Classes.AppSettings;
using HelperFunctions = launcher::Classes.HelperFunctions;
using ProgramInfo = launcher::Classes.ProgramInfo;

namespace CS.Tests.VelvelorStart
{
    /// <summary>
    /// The update of the start launcher (028) as MainWindowViewModel runs it after the start check: version compare
    /// (VersionClient.ini against Setups\Restore\Version.ini), programs to copy, old Velvelor&lt;year&gt;.exe deleted,
    /// new components copied from Setups\Restore, VersionClient.ini written. Starting Velvelor2025.exe (explorer.exe) is
    /// Windows-only and traced.
    /// </summary>
    public class VelvelorStartTests
    {
        // Windows paths, as the launcher builds them (MONO_IOMAP=all maps them)
        private readonly string _ordner = Path.Combine(Path.GetTempPath(), "velvelorstart-" + Guid.NewGuid().ToString("N")).Replace('/', '\\');
        /// <summary>
        /// Restore and local folder paths, both ending in a backslash because the tests append file
        /// names directly.
        /// </summary>
        private readonly string _restore, _lokal;

        public VelvelorStartTests()
        {
            _restore = _ordner + "\\Netz\\Velvelor\\Setups\\Restore\\";
            _lokal = _ordner + "\\ProgramData\\Codex\\Client\\Velvelor\\";
            Directory.CreateDirectory(_restore);
            Directory.CreateDirectory(_lokal);
            // The restore side's version; the client side has no VersionClient.ini yet, so 2025.2
            // counts as new.
            File.WriteAllText(_restore + "Version.ini", "[Velvelor]\r\nVersion=2025.2\r\n");
            AppSettings.Instance.VelvelorPfadNetzRestore = _restore;
            AppSettings.Instance.VelvelorPfadLokal = _lokal;
            // Only "Velvelor" is installed, so only its zips are considered when choosing what to
            // copy.
            AppSettings.Instance.ProgrammeInstalliert = new List<string> { "Velvelor" };
        }

        /// <summary>
        /// Each entry's content is its own entry name, which is why the copied Daten\Vorlage.txt is
        /// expected to read "Daten/Vorlage.txt".
        /// </summary>
        private static void Zip(string zipPath, params string[] entries)
        {
            using (var zip = ZipFile.Open(zipPath, ZipArchiveMode.Create))
                foreach (var entry in entries)
                    using (var w = new StreamWriter(zip.CreateEntry(entry).Open())) w.Write(entry);
        }

        [Fact]
        public void Update_NeueVersionImRestore_KopiertUndSchreibtVersionClientIni()
        {
            // Two versions of the same program; only the one matching Version.ini (2025.2) is
            // expected to be chosen.
            Zip(_restore + "Velvelor_2025.1.zip", "Velvelor2025.exe");
            Zip(_restore + "Velvelor_2025.2.zip", "Velvelor2025.exe", "Daten/Vorlage.txt");
            // A previous year's executable that DeletePrevVelvelorExeFiles must remove.
            File.WriteAllText(_lokal + "Velvelor2024.exe", "Vorjahr");
            string err = "";

            Assert.True(HelperFunctions.PruefeNeueVersionenVorhanden(ref err));
            var programme = HelperFunctions.ErmittleZuKopierendeProgramme(_restore, _lokal, ref err);
            Assert.Equal(new[] { "Velvelor_2025.2.zip" }, programme.Select(p => p.ZipName));
            Assert.Empty(HelperFunctions.DeletePrevVelvelorExeFiles(_lokal, ref err));
            Assert.False(File.Exists(_lokal + "Velvelor2024.exe"));
            Assert.Empty(HelperFunctions.CopyFilesAndFolders(_restore, _lokal, programme, new Common.VB.Classes.ProgressViewModel(), ref err));
            // Once the version is written, the second compare and the second selection find
            // nothing, which proves the round trip through VersionClient.ini.
            HelperFunctions.SetVersionToClientIni(programme, _lokal, "", null, ref err);
            Assert.Equal("", err);

            Assert.Equal("Daten/Vorlage.txt", File.ReadAllText(_lokal + "Daten\\Vorlage.txt"));
            Assert.Equal("2025.2", HelperFunctions.GetVersionFromClientIni(_lokal, "Velvelor", ref err));
            Assert.False(HelperFunctions.PruefeNeueVersionenVorhanden(ref err));
            Assert.Empty(HelperFunctions.ErmittleZuKopierendeProgramme(_restore, _lokal, ref err));
        }

        [Fact]
        public void Kopieren_FilesNichtUeberschreibenBleiben_FehlendesZipGemeldet()
        {
            // The section name is the zip name in upper case without ".zip"; its entry keeps the
            // local Velvelor.ini from being overwritten, while the other entries are still copied.
            Zip(_restore + "Velvelor_2025.2.zip", "Velvelor2025.exe", "Velvelor.ini");
            File.WriteAllText(_restore + "FilesNichtUeberschreiben.ini", "[VELVELOR_2025.2]\r\n1=Velvelor.ini\r\n");
            File.WriteAllText(_lokal + "Velvelor.ini", "eigene Einstellungen");
            string err = "";

            // A null progress view model is accepted. The missing WinReport zip does not stop the
            // copy of the zip that exists.
            var fehler = HelperFunctions.CopyFilesAndFolders(_restore, _lokal, new List<ProgramInfo> {
                new ProgramInfo { Name = "Velvelor", ZipName = "Velvelor_2025.2.zip" },
                new ProgramInfo { Name = "WinReport", ZipName = "WinReport_2025.2.zip" } }, null, ref err);

            Assert.Equal("eigene Einstellungen", File.ReadAllText(_lokal + "Velvelor.ini"));
            Assert.True(File.Exists(_lokal + "Velvelor2025.exe"));
            // Each missing zip is reported by name in Item1, and err is set as well.
            Assert.Equal(new[] { "WinReport_2025.2.zip" }, fehler.Select(f => f.Item1));
            Assert.NotEqual("", err);
        }

        [Fact]
        public void CreateRegAppPath_VelvelorUndOpImNetzpfad_AndereDaneben_NachAdminNeustartPfadDesAufrufers()
        {
            // With the last flag false, Velvelor keeps the given path even when a network path is
            // passed.
            Assert.Equal("N:\\Calvario\\Velvelor\\", HelperFunctions.CreateRegAppPath("Velvelor", "N:\\Calvario\\Velvelor\\", "\\\\srv\\Calvario\\Velvelor", false));
            Assert.Equal("N:\\Calvario\\Velvelor\\", HelperFunctions.CreateRegAppPath("OP", "N:\\Calvario\\Velvelor\\", "", false));
            // Other programs get a sibling folder of the given path's parent:
            // N:\Calvario\Velvelor\ gives N:\Calvario\WinPlaner\.
            Assert.Equal("N:\\Calvario\\WinPlaner\\", HelperFunctions.CreateRegAppPath("WinPlaner", "N:\\Calvario\\Velvelor\\", "", false));
            // With the last flag true, the sibling folder is built from the third argument
            // instead: \\srv\Calvario\Velvelor gives \\srv\Calvario\WinPlaner\.
            Assert.Equal("\\\\srv\\Calvario\\WinPlaner\\", HelperFunctions.CreateRegAppPath("WinPlaner", "N:\\Calvario\\Velvelor\\", "\\\\srv\\Calvario\\Velvelor", true));
        }
    }
}
