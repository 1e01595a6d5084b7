// 117 WinArchivDMS: its start action MailAutoImport (Application.StartAktionAusfuehren → 012's MailImporter over the pipe
// "WinMail" → the host's importer on the Outlook stand-in → DMS), the choice of the Outlook folders (StartAktion
// MailOrdnerAuswahl: 020's OutlookPostfächerViewModel on MailOrdnerService) and the callbacks through which the DMS reads
// the Velvelor addresses and employees (Classes.CodexSStCallbacks → Data). The windows and the start (licence check) are WPF.
extern alias WinArchivDMS;
using System;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;
using Calvario.WinMail.Contract;
using CS.Tests.DMS;
using ServiceWire;
using ServiceWire.NamedPipes;
using WinMail.Host;
using Xunit;
using AppSettings = WinArchivDMS::Classes.AppSettings;

namespace CS.Tests.Part117
{
    /// <summary>
    /// xUnit runs tests sharing this collection one after another. Each test here sets the
    /// process-wide OUTLOOK_STANDIN_STORE variable and the static AppSettings.Instance, which
    /// parallel runs would overwrite.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class WinArchivDMSTests : IClassFixture<DmsFixture>, IDisposable
    {
        private readonly DmsFixture _dms;
        /// <summary>
        /// A new folder per test. Its subfolders appear as mail folders named by their relative
        /// path, such as Postfach\Projekte, and Dispose removes it.
        /// </summary>
        private readonly string _store = Path.Combine(Path.GetTempPath(), "olstore-" + Guid.NewGuid().ToString("N"));

        public WinArchivDMSTests(DmsFixture dms)
        {
            _dms = dms;
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", _store);
            AppSettings.Instance.FirmenNr = 1;
            AppSettings.Instance.DataAccess = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = dms.Sql.DataSource, User = CS.Tests.Shared.SqlServerStandIn.User, Password = CS.Tests.Shared.SqlServerStandIn.Password, FirmenNr = 1 };
        }

        public void Dispose()
        {
            if (Directory.Exists(_store)) Directory.Delete(_store, true);
        }

        /// <summary>The start action as Application.Startup runs it (behind the licence check); its result is the exit code.</summary>
        private static int StartAktionAusfuehren()
        {
            // GetUninitializedObject creates the Application without running any constructor. The
            // private StartAktionAusfuehren is then invoked by reflection, and its boxed int is
            // the exit code.
            var app = FormatterServices.GetUninitializedObject(typeof(WinArchivDMS::Application));
            return (int)typeof(WinArchivDMS::Application).GetMethod("StartAktionAusfuehren", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(app, null);
        }

        [Fact]
        public void StartAktionMailAutoImport_ImportsTheProjectsMails_ExitCodeIsTheCount_OrTheErrorCode()
        {
            var con = new DbConnection { ServerName = _dms.Sql.DataSource, UserName = CS.Tests.Shared.SqlServerStandIn.User, Password = CS.Tests.Shared.SqlServerStandIn.Password };
            // Emptying the folder table makes the first start action find no monitored folder.
            _dms.Execute("Velvelor001", "DELETE FROM Archiv_MailOrdner");
            _dms.Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff) VALUES ('4712', '10002', 'Anbau')");
            _dms.Dms.HauptkategorieSpeichern("I55", "Mail", false, "", true, false);
            // The folder name starts with the order number P4712 set below, followed by the
            // project's search term Anbau from the row inserted above.
            string project = Path.Combine(_store, "Postfach", "Projekte", "P4712 Anbau");
            Directory.CreateDirectory(project);
            // Header lines, an empty line, then the body; the subject Angebot is what the final
            // count finds as the document file Angebot.msg.
            File.WriteAllLines(Path.Combine(project, "m1.item"), new[] { "Subject: Angebot", "SenderEmailAddress: kunde@kunde.de", "SentOn: 2026-12-10T09:30:00", "", "Text" });
            Common.VB.Classes.OutlookHelper.IsOutlookInstalled = true;
            // using var keeps the pipe host open until the test method ends, so all three start
            // actions reach the importer.
            using var host = new NpHost("WinMail", new ServiceWireNlogWrapper(NLog.LogManager.GetCurrentClassLogger()), new Stats(), null, null);
            host.AddService<IMailImporter>(new MailImporter(con, new MsLoggerWrapepr(NLog.LogManager.GetCurrentClassLogger()), _dms.Dms));
            host.Open();
            AppSettings.Instance.StartAktion = AppSettings.Aktionen.MailAutoImport;
            AppSettings.Instance.AdresseNr = "10002";
            AppSettings.Instance.AuftragNr = "P4712";

            // No monitored folder yet: the importer's error code is the exit code.
            Assert.Equal((int)EnumErrorCode.ImportFolderNotFound, StartAktionAusfuehren());

            // This is a monitored folder with an empty ComputerUser. The first call imports the
            // one mail and returns 1, and the second returns 0. The single Dokumente row then
            // shows the repeat added no copy.
            _dms.Execute("Velvelor001", "INSERT INTO Archiv_MailOrdner (OrdnerName, ComputerUser, UeberwachungsOrdner) VALUES (@p0, '', 1)", @"\\Postfach\Projekte");
            Assert.Equal(1, StartAktionAusfuehren());
            Assert.Equal(0, StartAktionAusfuehren());
            Assert.Equal(1L, Convert.ToInt64(_dms.Scalar("Dokumentenmanagement", "SELECT COUNT(*) FROM Dokumente WHERE Filename = 'Angebot.msg'")));
        }

        [Fact]
        public void MailOrdnerAuswahl_MergesOutlookFoldersWithTheStoredChoice_SavesOnlyFlaggedFolders()
        {
            const string user = @"PC\huber";
            Directory.CreateDirectory(Path.Combine(_store, "Postfach", "Projekte"));
            Directory.CreateDirectory(Path.Combine(_store, "Postfach", "Inbox"));
            _dms.Execute("Velvelor001", "DELETE FROM Archiv_MailOrdner");
            _dms.Execute("Velvelor001", "INSERT INTO Archiv_MailOrdner (OrdnerName, ComputerUser, Anzeigen) VALUES ('Postfach\\Alt', @p0, 1)", user);
            var helper = new Common.VB.Classes.OutlookHelper(Microsoft.Extensions.Logging.Abstractions.NullLogger.Instance);
            // Built with the same user string as the stored row, so that row is the one merged
            // into the list read next.
            var service = new CommonWinArchiv.Classes.MailOrdnerService(AppSettings.Instance.DataAccess, user, false, helper);
            string msg = "";

            // The stored folder Postfach\Alt is merged with the two Outlook folders in name order.
            // Only the stored row keeps Anzeigen true, and Inbox comes back as the default folder.
            var ordner = service.GetDataMailOrdner(ref msg);
            Assert.Equal("", msg);
            Assert.Equal(new[] { "Postfach\\Alt", "Postfach\\Inbox", "Postfach\\Projekte" }, ordner.Select(o => o.OrdnerName));
            Assert.Equal(new[] { true, false, false }, ordner.Select(o => o.Anzeigen));
            Assert.Equal(new[] { false, true, false }, ordner.Select(o => o.DefaultOrdner));

            var vm = new CommonWinArchiv.ViewModels.OutlookPostfächerViewModel(service) { MailFolders = new ObservableCollection<Common.VB.Data.Entities.MailOrdner>(ordner) };
            ordner[0].UeberwachungsOrdner = true;
            ordner[2].UeberwachungsOrdner = true;
            Assert.False(vm.SaveMailFolders());   // two monitored folders: refused, nothing written
            Assert.Equal(1L, Convert.ToInt64(_dms.Scalar("Velvelor001", "SELECT COUNT(*) FROM Archiv_MailOrdner")));

            ordner[0].UeberwachungsOrdner = false;
            ordner[0].Anzeigen = false;
            Assert.True(vm.SaveMailFolders());
            // the monitored folder is shared (ComputerUser empty) unless monitoring is per user; unflagged folders are not stored
            Assert.Equal("", _dms.Scalar("Velvelor001", "SELECT ComputerUser FROM Archiv_MailOrdner WHERE OrdnerName = 'Postfach\\Projekte' AND UeberwachungsOrdner = 1"));
            // The count of 1 is Projekte alone: Alt, cleared above, and Inbox are both absent from
            // the table.
            Assert.Equal(1L, Convert.ToInt64(_dms.Scalar("Velvelor001", "SELECT COUNT(*) FROM Archiv_MailOrdner")));
        }

        [Fact]
        public void DmsCallbacks_ReadCustomerAndEmployee_ErrorTextOnAFailedQuery()
        {
            string msg;
            _dms.Execute("Velvelor001", "INSERT INTO SKunde_Adressen (KundenNr, Name1, Ort, [Straße]) VALUES ('10003', 'Huber', 'Hannover', 'Hauptstr. 1')");
            _dms.Execute("Velvelor", "INSERT INTO Velvelor_Mitarbeiter (Nummer, Name1, Ort, Strasse) VALUES ('7', 'Maier', 'Celle', 'Bahnhofstr. 2')");
            WinArchivDMS::Classes.CodexSStCallbacks.AttachCallbacks();

            // The key joins the address group K with the number; the result gives them back split,
            // together with the customer's town and street.
            var kunde = Dokumentenmanagement.Utils.CodexSSt.CallbackGetAdresseByKey(1, "K10003", out msg);
            Assert.Equal(("", "K", "10003", "Hannover", "Hauptstr. 1"), (msg, kunde.AdressgruppeCodexID, kunde.CodexID, kunde.Ort, kunde.Strasse));
            var mitarbeiter = Dokumentenmanagement.Utils.CodexSSt.CallbackGetAdresseByKey(1, "MA7", out msg);
            Assert.Equal(("", "MA", "7", "Celle", "Bahnhofstr. 2"), (msg, mitarbeiter.AdressgruppeCodexID, mitarbeiter.CodexID, mitarbeiter.Ort, mitarbeiter.Strasse));
            // An unknown number gives null with an empty message, so not finding an address is not
            // reported as an error.
            Assert.Null(Dokumentenmanagement.Utils.CodexSSt.CallbackGetAdresseByKey(1, "K99999", out msg));
            Assert.Equal("", msg);

            // Company 2 has no database: the error text comes back, the address is Nothing.
            Assert.Null(Dokumentenmanagement.Utils.CodexSSt.CallbackGetAdresseByKey(2, "K10003", out msg));
            Assert.Contains("Fehler beim Laden der Kunde-Adresse 10003", msg);
        }
    }
}
