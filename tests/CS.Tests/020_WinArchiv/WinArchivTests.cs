// 020 WinArchiv: the calls/notes and activities of a customer's project as the archive window saves and reads them
// (WinArchivData.ProjektData over AppSettings.DataAccess, the Velvelor firm database on the SQL Server stand-in).
// Also the automatic mail import (MailAutoImportWinArchiv over the Outlook stand-in into the customer's archive folder).
// The window itself is WPF (traced, not run).
extern alias WinArchiv;
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using CS.Tests.Shared;
using Common.VB.Data.Entities;
using Xunit;
using AppSettings = WinArchiv::AppSettings;
using ProjektData = WinArchiv::WinArchivData.ProjektData;
using Tätigkeit = WinArchiv::WinArchivData.Tätigkeit;
using ArchivKategorie = WinArchiv::WinArchivData.ArchivKategorie;

namespace CS.Tests.Part020
{
    /// <summary>The stand-in's databases and the Velvelor path in the registry (AppSettings keeps the first path it reads).</summary>
    public class WinArchivDb : SqlServerStandIn
    {
        /// <summary>
        /// Static, so every fixture instance and the mail test class use the same folder; the name
        /// is unique for each run.
        /// </summary>
        public static readonly string Root = Path.Combine(Path.GetTempPath(), "winarchiv-" + Guid.NewGuid().ToString("N"));

        public WinArchivDb() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql")
        {
            // Written in the constructor, before any test runs, because AppSettings keeps the
            // first path it reads; the 32-bit view is opened explicitly.
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("VelveLor", Path.Combine(Root, "Velvelor"));
        }
    }

    public class WinArchivTests : IClassFixture<WinArchivDb>
    {
        public WinArchivTests(WinArchivDb db)
        {
            // AppSettings is static, so each test class sets it again before every test; the mail
            // test class does the same.
            AppSettings.DataAccess = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = db.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            AppSettings.EinstellungenFirma = new WinArchiv::Common.VB.Data.Entities.XArchivEinstellungen();
            // Together with KundenNr this makes the customer key the queries take: K plus 1234
            // gives "K1234".
            AppSettings.KundeLieferantInteressent = "K";
        }

        [Fact]
        public void CallWithNote_IsSavedWithItsReminder_ReadForTheProject_ReminderDroppedWithoutDate()
        {
            string err = "";
            var anruf = new Anrufliste { KundenNr = "1234", KundenArt = "K", ProjektNr = "4711", Titel = "Rückruf", Notiz = "Angebot besprechen", Benutzer = "Max Muster", Datum = new DateTime(2026, 12, 1), AnruflisteGUID = Guid.NewGuid().ToString() };
            // The second argument is the reminder date; an empty err after the call means the save
            // worked.
            ProjektData.SetDataAnrufliste(anruf, new DateTime(2026, 12, 20), ref err);
            Assert.Equal("", err);
            // Saved without a note and without a reminder.
            ProjektData.SetDataAnrufliste(new Anrufliste { KundenNr = "1234", KundenArt = "K", ProjektNr = "4711", Titel = "ohne Notiz", Datum = new DateTime(2026, 12, 2), AnruflisteGUID = Guid.NewGuid().ToString() }, null, ref err);
            Assert.Equal("", err);

            var calls = ProjektData.GetDataAnrufliste("K1234", "P4711", false, null, ref err);
            // All calls of the project, with the one of later Datum first.
            Assert.Equal(new[] { "ohne Notiz", "Rückruf" }, calls.ConvertAll(a => a.Titel));
            // true limits the list to calls that carry a note, which leaves only the first.
            var notes = ProjektData.GetDataAnrufliste("K1234", "P4711", true, null, ref err);
            Assert.Equal("Angebot besprechen", Assert.Single(notes).Notiz);
            // An empty project key finds neither call, although both belong to this customer.
            Assert.Empty(ProjektData.GetDataAnrufliste("K1234", "", false, null, ref err));

            var reminder = ProjektData.GetDataAnruflisteErinnerung(anruf.AnruflisteGUID, ref err);
            Assert.Equal(new DateTime(2026, 12, 20), reminder.Datum);
            // The user's two names come back reversed and separated by a comma.
            Assert.Equal("Muster, Max", reminder.Mitarbeiter);

            // Saving the call again with no date removes its reminder, as the null below shows.
            ProjektData.SetDataAnrufliste(notes[0], null, ref err);
            Assert.Equal("", err);
            Assert.Null(ProjektData.GetDataAnruflisteErinnerung(anruf.AnruflisteGUID, ref err));
        }

        [Fact]
        public void Activity_IsSavedToTheProject_ReadByCategoryAndProject_AndUpdated()
        {
            string err = "";
            // The category passed to the constructor sets the Tätigkeit text that the title is
            // built from; Projekt and PrjRepNr tie the activity to project 815.
            var besuch = new Tätigkeit(ArchivKategorie.EnumInterneKategorie.Besuch) { KundenNr = "2000", KundenArt = "K", Datum = new DateTime(2026, 12, 3), Mitarbeiter = "Huber", PrjRepNr = "815", Projekt = true };
            besuch.Titel = besuch.Tätigkeit + " Baustelle";
            ProjektData.SetDataTätigkeiten(besuch, null, ref err);
            Assert.Equal("", err);
            // Saving writes the new record number back into the object.
            Assert.NotEqual(0, besuch.RecordNr);
            // A second activity of the same customer, with no project.
            ProjektData.SetDataTätigkeiten(new Tätigkeit { KundenNr = "2000", KundenArt = "K", Datum = new DateTime(2026, 12, 4), Titel = "Notiz ohne Projekt", Mitarbeiter = "Huber" }, null, ref err);

            var list = new List<Tätigkeit>();
            int count = -1;
            // A count that starts at -1 is still -1 afterwards, and only the Besuch activity of
            // project 815 is returned.
            Assert.True(ProjektData.GetDataTätigkeiten(true, false, new List<ArchivKategorie.EnumInterneKategorie> { ArchivKategorie.EnumInterneKategorie.Besuch }, ref list, "2000", "815", ref err, ref count));
            Assert.Equal(-1, count);
            var read = Assert.Single(list);
            Assert.Equal(besuch.Titel, read.Titel);
            Assert.Equal("815", read.PrjRepNr);

            read.Titel = besuch.Tätigkeit + " Abnahme";
            // The object keeps its RecordNr, so this save changes the existing row; the single
            // result below shows that no second row was added.
            ProjektData.SetDataTätigkeiten(read, null, ref err);
            list = new List<Tätigkeit>();
            count = 0;
            Assert.True(ProjektData.GetDataTätigkeiten(false, false, null, ref list, "2000", "", ref err, ref count));
            // With false and an empty project, a count that starts at 0 comes back as 1.
            Assert.Equal(1, count);
            list = new List<Tätigkeit>();
            count = -1;
            ProjektData.GetDataTätigkeiten(true, false, null, ref list, "2000", "815", ref err, ref count);
            Assert.Equal(besuch.Tätigkeit + " Abnahme", Assert.Single(list).Titel);
        }
    }

    /// <summary>
    /// xUnit does not run classes of the same collection in parallel, so tests that share the
    /// environment variable and the store folder do not overlap.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class WinArchivMailImportTests : IClassFixture<WinArchivDb>, IDisposable
    {
        private readonly WinArchivDb _db;
        /// <summary>
        /// The same root the registry path points into, so the archive files land below it.
        /// </summary>
        private readonly string _root = WinArchivDb.Root;

        public WinArchivMailImportTests(WinArchivDb db)
        {
            _db = db;
            Directory.CreateDirectory(_root);
            // Points the mail store at a folder below the root.
            Environment.SetEnvironmentVariable("OUTLOOK_STANDIN_STORE", Path.Combine(_root, "store"));
            AppSettings.DataAccess = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = db.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
        }

        /// <summary>
        /// xUnit creates the class for each test and disposes it afterwards, so each test ends by
        /// deleting the whole root, archive included.
        /// </summary>
        public void Dispose() => Directory.Delete(_root, true);

        private void Execute(string db, string sql, params object[] args)
        {
            using (var c = new System.Data.SqlClient.SqlConnection(_db.ConnectionString(db)))
            {
                c.Open();
                var cmd = new System.Data.SqlClient.SqlCommand(sql, c);
                // Arguments bind to @p0, @p1 and so on, by position.
                for (int i = 0; i < args.Length; i++) cmd.Parameters.AddWithValue("@p" + i, args[i]);
                cmd.ExecuteNonQuery();
            }
        }

        [Fact]
        public void MailAutoImport_CopiesTheProjectFoldersMailsIntoTheArchive_Once_OrReportsTheMissingFolder()
        {
            // The category's Dateiordner Mails names the archive subfolder the expected file lies
            // in.
            Execute("Velvelor", "INSERT INTO Velvelor_ArchivKategorien (Bezeichnung, Reihenfolge, Typ, KategorieNr, Ausblenden, Dateiordner) VALUES ('INT_Mail', 155, 'D', 'I55', 0, 'Mails')");
            Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff) VALUES ('4712', '10002', 'Anbau')");
            // The folder name is P, the project number and the PrjSuchbegriff: 4712 and Anbau give
            // "P4712 Anbau".
            string project = Path.Combine(_root, "store", "Postfach", "Projekte", "P4712 Anbau");
            Directory.CreateDirectory(project);
            // Header lines, a blank line, then the body; the Subject becomes the file name
            // Angebot.msg checked below.
            File.WriteAllLines(Path.Combine(project, "m1.item"), new[] { "Subject: Angebot", "SenderEmailAddress: kunde@kunde.de", "SentOn: 2026-12-10T09:30:00", "", "Text" });
            Common.VB.Classes.OutlookHelper.IsOutlookInstalled = true;
            var import = new WinArchiv::MailAutoImportWinArchiv();

            var result = import.Start(AppSettings.DataAccess, "K10002", "P4712", false);
            // No monitored folder is registered yet, so the import reports that the import folder
            // is missing.
            Assert.Equal(CommonWinArchiv.Classes.EnumErrorCode.ImportFolderNotFound, result.ErrorCode);

            // Registers the store's Postfach\Projekte folder as monitored, which contains the
            // project folder created above.
            Execute("Velvelor001", "INSERT INTO Archiv_MailOrdner (OrdnerName, ComputerUser, UeberwachungsOrdner) VALUES (@p0, '', 1)", @"\\Postfach\Projekte");
            result = import.Start(AppSettings.DataAccess, "K10002", "P4712", false);
            Assert.Equal(CommonWinArchiv.Classes.EnumErrorCode.Success, result.ErrorCode);
            Assert.Single(result.ImportedMails);
            // The target path joins the registry path, the customer number 10002, the project
            // number 4712 and the category folder.
            Assert.True(File.Exists(Path.Combine(_root, "Velvelor", "Dokumente", "Kunden", "10002", "Projekt", "4712", "Mails", "Angebot.msg")));

            // A second run imports nothing, so each mail is copied only once.
            Assert.Empty(import.Start(AppSettings.DataAccess, "K10002", "P4712", false).ImportedMails);
            // No folder starts with P4713, so the project folder is reported as missing.
            Assert.Equal(CommonWinArchiv.Classes.EnumErrorCode.ProjectFolderNotFound, import.Start(AppSettings.DataAccess, "K10002", "P4713", false).ErrorCode);
        }
    }
}
