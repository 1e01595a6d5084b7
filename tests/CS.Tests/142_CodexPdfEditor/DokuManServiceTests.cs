// 142's DMS service of the Codex editors (CodexPdfEditor.DokuMan.DokuManService, also used by 154): a document checked
// out, changed and checked in through the DMS (DokumentenmanagementFactory, SQL Server stand-in: DmsFixture), the reuse of
// one's own checkout, the refusal of another user's; and the editor's command line (CmdLineParser) as 006 builds it.
using System;
using System.IO;
using CodexPdfEditor.CmdLine;
using CodexPdfEditor.DokuMan;
using CS.Tests.DMS;
using CS.Tests.Shared;
using Xunit;
using Code = CodexPdfEditor.DokuMan.DokuManServiceResult.ResultCode;

namespace CS.Tests.CodexPdfEditor
{
    // The DMS keeps its state process-wide: the classes that start it run one after the other.
    [Collection("Outlook stand-in")]
    public class DokuManServiceTests : IClassFixture<DmsFixture>
    {
        readonly DmsFixture _f;
        readonly DokuManService _srv;

        public DokuManServiceTests(DmsFixture f)
        {
            _f = f;
            // The service works for user "tester" with id 1 on this machine; the second service
            // below differs only in name and id, and that is what makes its view of the checkout
            // foreign.
            _srv = new DokuManService(f.Dms, "DmsTests", "tester", 1, Environment.MachineName);
        }

        /// <summary>
        /// Stores a new file for firm 1 and returns its GUID; LastError is checked right after the
        /// call and is shown as the failure message.
        /// </summary>
        string Ablegen(string name, string inhalt)
        {
            string guid = _f.Dms.DokumentHinzufuegen(1, _f.NeueDatei(name, inhalt), "I91", name, "", "", kundeID: "10001");
            Assert.True(_f.Dms.LastError == "", _f.Dms.LastError);
            return guid;
        }

        [Fact]
        public void Dokument_AuscheckenAendernEinchecken()
        {
            // Init connects the service with the SQL server of the fixture before any document is
            // stored.
            Assert.Equal(Code.OK, _srv.Init(_f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password).Result);
            string guid = Ablegen("plan.pdf", "Plan alt");

            // The checkout returns the local file path in PayLoad; whatever is written there is
            // what the check-in stores.
            var checkout = _srv.DokumentAuschecken(guid, false);
            Assert.Equal(Code.OK, checkout.Result);
            File.WriteAllText(checkout.PayLoad, "Plan neu");
            Assert.Equal(Code.OK, _srv.DokumentEinchecken(guid).Result);

            // After the check-in no checkout is left, so PayLoad is null.
            Assert.Null(_srv.GetDokumentCheckout(guid).PayLoad);
            Assert.Equal("Plan neu", File.ReadAllText(_srv.GetDokumentDatei(guid).PayLoad));
        }

        [Fact]
        public void EigenerCheckoutWiederverwendet_FremderBenutzerAbgewiesen()
        {
            string guid = Ablegen("skizze.pdf", "Skizze");
            string datei = _srv.DokumentAuschecken(guid, false).PayLoad;
            var checkout = _srv.GetDokumentCheckout(guid).PayLoad;
            Assert.True(_srv.IstDokumentLokalAusgecheckt(checkout));
            // A second checkout by the same user returns the same local file instead of a new
            // copy.
            Assert.Equal(datei, _srv.DokumentAuschecken(guid, false).PayLoad);

            var kollege = new DokuManService(_f.Dms, "DmsTests", "kollege", 2, Environment.MachineName);
            Assert.True(kollege.IstDokumentExternAusgecheckt(checkout));
            // The Dms object is shared by the fixture, so the logged-in user is switched for the
            // refusals, and the finally block switches it back for later tests.
            _f.Dms.SharedAngemeldeterUser = "kollege";
            try
            {
                var abgewiesen = kollege.DokumentAuschecken(guid, false);
                Assert.Equal(Code.Cancel, abgewiesen.Result);
                Assert.StartsWith("Das Dokument konnte aus folgendem Grund nicht zur Bearbeitung geöffnet werden:", abgewiesen.Message);
                Assert.Equal(Code.Cancel, kollege.DokumentEinchecken(guid).Result);
                // Both refusals leave the stored content untouched.
                Assert.Equal("Skizze", File.ReadAllText(kollege.GetDokumentDatei(guid).PayLoad));
            }
            finally { _f.Dms.SharedAngemeldeterUser = "tester"; }
            // Resetting by the owner releases the checkout, which leaves the document free again
            // for later tests.
            Assert.Equal(Code.OK, _srv.DokumentZuruecksetzen(guid).Result);
            Assert.Null(_srv.GetDokumentCheckout(guid).PayLoad);
        }
    }

    public class CmdLineParserTests
    {
        [Fact]
        public void Kommandozeile_WieDerDokumentEditStarterSieBaut()
        {
            // Each argument is a Name=Value pair whose value may contain spaces, commas or
            // backslashes; UserId is parsed to an int, and a name that is not given stays null.
            var args = CmdLineParser.ParseCmdLine(new[] { "DokumentGUID=4711-ab", "SqlServerName=127.0.0.1,1433", "UserName=Max Muster", "UserId=7", @"VelvelorServerPath=C:\Velvelor" });
            Assert.Equal(("4711-ab", "127.0.0.1,1433", "Max Muster", 7, @"C:\Velvelor"), (args.DokumentGUID, args.SqlServerName, args.UserName, args.UserId, args.VelvelorServerPath));
            Assert.Null(args.InputFilePath);
        }
    }
}
