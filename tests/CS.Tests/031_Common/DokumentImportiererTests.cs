// WinArchivDMSUpdate (031): the import of an old archive folder tree into the DMS through Classes.DokumentImportierer,
// file by file as frmStart.InArchivEinfuegen routes them (the form stops at its licence check under Mono), on the SQL
// Server stand-in with the DMS created as the program does (DokumentenmanagementFactory.Create, Init); the import
// history through DataService as frmImportHistorie reads it. 031 is referenced under an alias: its Classes.AppSettings
// has the same name as other programs' classes.
extern alias WinArchivDMSUpdate;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using Common.VB.Classes;
using CS.Tests.Shared;
using Dokumentenmanagement.API;
using Microsoft.Win32;
using Xunit;
using Historie = WinArchivDMSUpdate::Classes;
using Imp = WinArchivDMSUpdate::Classes.DokumentImportierer;

namespace CS.Tests.WinArchivDMSUpdate
{
    public class Umgebung : IDisposable
    {
        public readonly SqlServerStandIn Sql;
        public readonly DataAccess DA;
        public readonly IDokumentenmanagement Dms;
        /// <summary>The Velvelor folder (the DMS keeps its files below it) holding the old archive "Dokumente".</summary>
        public readonly string Velvelor = Path.Combine(Path.GetTempPath(), "winarchivdmsupdate-" + Guid.NewGuid().ToString("N"));

        public Umgebung()
        {
            Sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Dokumentenmanagement=db/Dokumentenmanagement.sql");
            Directory.CreateDirectory(Velvelor);
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("VelveLor", Velvelor);
            DA = new DataAccess { DBType = DataAccess.EnumDBType.MSSQL, Server = Sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            string err = "";
            new Common.VB.Data.Repositories.VelvelorTransmitRepository(DA).Insert(new Common.VB.Data.Entities.VelvelorTransmit { Kunde = "12345" }, ref err);
            Dms = DokumentenmanagementFactory.Create();
            Dms.Init(Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, "", 0, "Datenübernahme aus WinArchiv");
            if (Dms.LastError != "") throw new InvalidOperationException("Init: " + Dms.LastError + Sql.Log);
            // the internal categories as WinArchivDMS sets them up (call notes are text only)
            foreach (var (id, name) in new[] { ("I50", "Notiz"), ("I54", "Bild"), ("I55", "Mail"), ("I56", "Brief"), ("I65", "Eingangsrechnungen") })
                Dms.HauptkategorieSpeichern(id, name, false, "", true, false);
            Dms.HauptkategorieSpeichern("I51", "Telefonnotiz", true, "", true, false);
        }

        /// <summary>A file of the old archive below Velvelor\Dokumente, given as a Windows path as the program has it.</summary>
        public string Datei(string relativ, string inhalt, DateTime? geaendert = null)
        {
            string pfad = Path.Combine(Velvelor, "Dokumente", relativ.Replace('\\', Path.DirectorySeparatorChar));
            Directory.CreateDirectory(Path.GetDirectoryName(pfad));
            File.WriteAllText(pfad, inhalt);
            File.SetLastWriteTime(pfad, geaendert ?? new DateTime(2024, 3, 1));
            return Velvelor + @"\Dokumente\" + relativ;
        }

        public List<Dokument> Dokumente(string adresseKey) =>
            Dms.GetDokumente(new DokumentSuchFilter { AdresseKeySuchen = true, AdresseKey = adresseKey }, true, true);

        public void Dispose()
        {
            Sql.Dispose();
            try { Directory.Delete(Velvelor, true); } catch (IOException) { }
        }
    }

    // The DMS keeps its state process-wide: the classes that start it run one after the other.
    [Collection("Outlook stand-in")]
    public class DokumentImportiererTests : IClassFixture<Umgebung>
    {
        readonly Umgebung _u;
        public DokumentImportiererTests(Umgebung u) { _u = u; }

        [Fact]
        public void AltesArchiv_ZweiAdressgruppen_LandenImDms_MitImportHistorie()
        {
            var da = _u.DA; var dms = _u.Dms;
            DateTime? ab = new DateTime(2020, 1, 1), bis = DateTime.Today;
            string err = "";
            string bild = _u.Datei(@"Kunden\10001\Bilder\dach.jpg", "JPEG");
            da.DBNonQuery("SKunde", "insert into SKunde_Bilder (Kundennr, Dateiname, Notizen) values (@K, @D, @N)",
                new Dictionary<string, object> { { "K", "10001" }, { "D", bild }, { "N", "Dachschaden Nordseite" } });
            new Common.VB.Data.Repositories.AnruflisteRepository(da).Insert(new Common.VB.Data.Entities.Anrufliste
            {
                KundenNr = "10001", KundenArt = "K", Datum = new DateTime(2024, 5, 2, 10, 30, 0), Titel = "Rückruf Angebot",
                Notiz = "Kunde wünscht Termin", Benutzer = "Meier", TelefonNummer = "0511 4711"
            }, ref err);
            Assert.Equal("", err);

            // Kunden\10001: call list, letter, picture, mail, letter of project 1000; Lieferanten\70001: letter, incoming invoice
            Imp.AnruflisteEinfuegen("10001", "K", da, dms, ab, bis, new ProgressViewModel());
            Imp.BriefeEinfuegen(_u.Datei(@"Kunden\10001\Briefe\angebot.txt", "Angebot 4711"), "10001", "K", da, dms, ab, bis, true);
            Imp.BilderEinfuegen(bild, "10001", "K", da, dms, ab, bis, true);
            Imp.EMailEinfuegen(_u.Datei(@"Kunden\10001\EMail\anfrage.eml", "Subject: Anfrage"), "10001", "K", da, dms, ab, bis, true);
            Imp.BriefeEinfuegen(_u.Datei(@"Kunden\10001\Projekt\1000\Briefe\auftrag.txt", "Auftrag"), "10001", "K", da, dms, ab, bis, true);
            Imp.BriefeEinfuegen(_u.Datei(@"Lieferanten\70001\Briefe\preise.txt", "Preisliste"), "70001", "L", da, dms, ab, bis, true);
            Imp.LieferantenRechnungEinfuegen(_u.Datei(@"Lieferanten\70001\Eingangsrechnungen\re1.txt", "Rechnung 1"), "70001", "L", "EINGANGSRECHNUNGEN",
                da, dms, ab, bis, _u.Velvelor + @"\Dokumente\", false, true);

            var kunde = _u.Dokumente("K10001");
            Assert.Equal(new[] { "I51", "I54", "I55", "I56", "I56" }, kunde.Select(d => d.KategorieCodexID).OrderBy(s => s));
            var anruf = kunde.Single(d => d.KategorieCodexID == "I51");
            Assert.Equal(("Rückruf Angebot", "Kunde wünscht Termin", "Meier"), (anruf.Bezeichnung, anruf.Volltext, anruf.ErstelltDurch));
            Assert.Equal("Dachschaden Nordseite", kunde.Single(d => d.KategorieCodexID == "I54").Bezeichnung);
            var auftrag = kunde.Single(d => d.Filename == "auftrag.txt");
            Assert.Equal(("P1000", new DateTime(2024, 3, 1)), (auftrag.AuftragKey, auftrag.ErstelltAm.Value));
            Assert.Equal("Auftrag", File.ReadAllText(dms.GetDokumentDatei(auftrag.DokumentGUID)));
            Assert.Equal(new[] { "preise.txt", "re1.txt" }, _u.Dokumente("L70001").Select(d => d.Filename).OrderBy(s => s));
            using (var c = new SqlConnection(_u.Sql.ConnectionString("Dokumentenmanagement")))
            {
                c.Open();
                var cmd = new SqlCommand("select count(*) from VerzeichnisseDokumente where DokumentGUID = @G", c);
                cmd.Parameters.AddWithValue("@G", auftrag.DokumentGUID);
                Assert.Equal(1L, Convert.ToInt64(cmd.ExecuteScalar()));
            }

            // the import history as frmStart writes it and frmImportHistorie shows it
            foreach (var aktion in new[] { "Import-Start", "Import-Ende" })
                Assert.True(Historie.DataService.InsertImportHistorienEintrag(da, new Historie.ImportHistorienEintrag
                {
                    Aktion = aktion, ImportStart = new DateTime(2024, 6, 1, 8, 0, 0), FirmenNr = 1, FirmenName = "Dachbau",
                    Bereiche = "Kunden, Lieferanten", Kategorien = "Brief, Bild", Benutzer = @"PC\admin"
                }, ref err), err);
            Assert.Equal(new[] { "Import-Start", "Import-Ende" }, Historie.DataService.GetImportHistorienEintraege(da, ref err).Select(h => h.Aktion));
        }

        [Fact]
        public void ErneuterImport_Zeitraum_Ordner_EigeneKategorie()
        {
            var da = _u.DA; var dms = _u.Dms;
            // again: the same file (name, size, category, address, folder) is not doubled
            string brief = _u.Datei(@"Kunden\10002\Briefe\2019\mahnung.txt", "Mahnung");
            for (int i = 0; i < 2; i++) Imp.BriefeEinfuegen(brief, "10002", "K", da, dms, null, null, true);
            // outside the period: skipped
            Imp.BriefeEinfuegen(_u.Datei(@"Kunden\10002\Briefe\alt.txt", "alt", new DateTime(2010, 5, 5)), "10002", "K", da, dms, new DateTime(2015, 1, 1), null, true);
            // own category: created in the DMS on its first document; without "Ordner anlegen" no DMS folder
            Imp.DokumentEigeneKategorieEinfuegen(_u.Datei(@"Kunden\10002\Statik\2020\plan.txt", "Plan"), "10002", "K", "Statik", "", da, dms, null, null, false);

            var docs = _u.Dokumente("K10002");
            Assert.Equal(2, docs.Count);
            Assert.Equal("2019", docs.Single(d => d.Filename == "mahnung.txt").OrdnerPfad);
            var plan = docs.Single(d => d.Filename == "plan.txt");
            Assert.Equal("Statik", plan.KategorieCodexID);
            Assert.True(string.IsNullOrEmpty(plan.OrdnerPfad));
            Assert.Equal("Statik", dms.GetKategorie("Statik").Bezeichnung);
        }

        [Fact]
        public void DmsFehler_BrichtDenOrdnerAb_AuftragsNummerAusDemPfad()
        {
            // a category the DMS doesn't know (voice notes not set up): the DMS's message comes as an exception
            var ex = Assert.ThrowsAny<Exception>(() => Imp.SprachnotizEinfuegen(_u.Datei(@"Kunden\10003\Sprachnotizen\n.wav", "RIFF"), "10003", "K", _u.DA, _u.Dms, null, null, true));
            Assert.Contains("I52", ex.Message);
            Assert.Empty(_u.Dokumente("K10003"));

            Assert.Equal("R0815", Imp.GetRepPrjNrFromPath(@"D:\Doku\Kunden\1\Reparatur\0815\Bilder\a.jpg", false));
            Assert.Equal("P7", Imp.GetRepPrjNrFromPath(@"D:\Doku\Kunden\1\projekt\7\a.jpg", true));
            Assert.Equal("", Imp.GetRepPrjNrFromPath(@"D:\Doku\Kunden\1\Briefe\a.txt", true));
        }
    }
}
