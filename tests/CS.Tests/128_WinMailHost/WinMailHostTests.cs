using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using CS.Tests.DMS;
using Dokumentenmanagement.API;
using Calvario.WinMail.Contract;
using CS.Tests.Shared;
using ServiceWire;
using ServiceWire.NamedPipes;
using WinMail.Host;
using Xunit;

namespace CS.Tests.Part128
{
    /// <summary>
    /// The WinMail host (128): its start command, and the service it hosts (126 MailImporter, with the DMS of the DMS
    /// tests' fixture) called by the pipe client (012) over the named pipe "WinMail".
    /// </summary>
    [Collection("Outlook stand-in")]
    public class WinMailHostTests : IClassFixture<DmsFixture>, IDisposable
    {
        private readonly DmsFixture _dms;
        private readonly string _store = Path.Combine(Path.GetTempPath(), "olstore-" + Guid.NewGuid().ToString("N"));

        public WinMailHostTests(DmsFixture dms)
        {
            _dms = dms;
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store);
        }

        public void Dispose()
        {
            if (Directory.Exists(_store)) Directory.Delete(_store, true);
        }

        private static string HostExe => Path.Combine(SqlServerStandIn.RepoRoot, "128_WinMailHost", "src", "bin", "Debug", "net48", "WinMail.Host.exe");

        [Fact]
        public void Start_WithMissingArguments_ShowsTheValidatorsMessage()
        {
            // UseShellExecute must be false to redirect output; standard output is read to the end
            // before WaitForExit so a full pipe buffer cannot block the child.
            var psi = new ProcessStartInfo("mono", $"\"{HostExe}\" --DbServerName 127.0.0.1 --DbUserName sa") { UseShellExecute = false, RedirectStandardOutput = true };
            using var process = Process.Start(psi);
            string output = process.StandardOutput.ReadToEnd();
            process.WaitForExit();

            Assert.Contains("Fehlerhalfte Kommandozeilenparameter", output);
            Assert.Contains("Required parameter 'DbPassword' is missing.", output);
            Assert.Contains("Required parameter 'VelvelorServerPath' is missing.", output);
            // DbServerName was given, so the validator names only the missing parameters.
            Assert.DoesNotContain("'DbServerName'", output);
        }

        [Fact]
        public void ClientCall_OverThePipe_ImportsTheProjectsMailsIntoTheDmsOnce()
        {
            var con = new DbConnection { ServerName = _dms.Sql.DataSource, UserName = SqlServerStandIn.User, Password = SqlServerStandIn.Password };
            // The monitored folder matches the store's Postfach/Projekte directory; a folder named
            // after project P4711 under it holds the two items.
            _dms.Execute("Velvelor001", "INSERT INTO Archiv_MailOrdner (OrdnerName, ComputerUser, UeberwachungsOrdner) VALUES (@p0, '', 1)", @"\\Postfach\Projekte");
            _dms.Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff) VALUES ('4711', '10001', 'Neubau')");
            _dms.Dms.HauptkategorieSpeichern("I55", "Mail", false, "", true, false);
            string project = Path.Combine(_store, "Postfach", "Projekte", "P4711 Neubau");
            Directory.CreateDirectory(project);
            File.WriteAllLines(Path.Combine(project, "m1.item"), new[] { "Subject: Projekt #4711# Fenster", "SenderEmailAddress: bauleiter@kunde.de", "SentOn: 2026-12-10T09:30:00", "", "Plan" });
            File.WriteAllLines(Path.Combine(project, "m2.item"), new[] { "Subject: Termin", "SenderEmailAddress: chef@kunde.de", "SentOn: 2026-12-11T14:00:00", "", "Montag" });
            Common.VB.Classes.OutlookHelper.IsOutlookInstalled = true;
            // using var keeps the host listening until the method ends, after both client calls.
            using var host = new NpHost("WinMail", new ServiceWireNlogWrapper(NLog.LogManager.GetCurrentClassLogger()), new Stats(), null, null);
            host.AddService<IMailImporter>(new MailImporter(con, new MsLoggerWrapepr(NLog.LogManager.GetCurrentClassLogger()), _dms.Dms));
            host.Open();

            MailImportResult result = new Calvario.WinMail.MailImporter().Start(1, "10001", "P4711", false);

            Assert.Equal(EnumErrorCode.Success, result.ErrorCode);
            Assert.Equal("2 neue Mails zu Projekt 4711 importiert.", result.Message);
            // Imported entry ids are the items' paths relative to the store, with forward slashes.
            Assert.Equal(new[] { "Postfach/Projekte/P4711 Neubau/m1.item", "Postfach/Projekte/P4711 Neubau/m2.item" }, result.ImportedMailEntryIds);
            var filter = new DokumentSuchFilter { FirmenNr = 1, FirmenNrSuchen = true, AuftragKey = "P4711", AuftragKeySuchen = true, KategorieCodexID = "I55", KategorieCodexIDSuchen = true };
            var documents = _dms.Dms.GetDokumente(filter, false, false);
            Assert.True(_dms.Dms.LastError == "", _dms.Dms.LastError);
            Assert.Equal(new[] { "Projekt #4711# Fenster.msg", "Termin.msg" }, documents.Select(d => d.Filename).OrderBy(f => f));
            // K10001 is K followed by the project's HNr 10001 inserted above.
            Assert.All(documents, d => Assert.Equal("K10001", d.AdresseKey));

            // The mails are in the DMS already: the next call imports none.
            result = new Calvario.WinMail.MailImporter().Start(1, "10001", "P4711", false);
            Assert.Equal("Keine neuen Mails zu Projekt 4711 importiert.", result.Message);
            Assert.Empty(result.ImportedMailEntryIds);
        }
    }
}
