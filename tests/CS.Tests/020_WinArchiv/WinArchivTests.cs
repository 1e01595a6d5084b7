// 020 WinArchiv: the calls/notes and activities of a customer's project as the archive window saves and reads them
// (WinArchivData.ProjektData over AppSettings.DataAccess, the Velvelor firm database on the SQL Server stand-in).
// The window itself is WPF (traced, not run).
extern alias WinArchiv;
using System;
using System.Collections.Generic;
using CS.Tests.Shared;
using Common.VB.Data.Entities;
using Xunit;
using AppSettings = WinArchiv::AppSettings;
using ProjektData = WinArchiv::WinArchivData.ProjektData;
using Tätigkeit = WinArchiv::WinArchivData.Tätigkeit;
using ArchivKategorie = WinArchiv::WinArchivData.ArchivKategorie;

namespace CS.Tests.Part020
{
    public class WinArchivDb : SqlServerStandIn
    {
        public WinArchivDb() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql") { }
    }

    public class WinArchivTests : IClassFixture<WinArchivDb>
    {
        public WinArchivTests(WinArchivDb db)
        {
            AppSettings.DataAccess = new Common.VB.Classes.DataAccess { DBType = Common.VB.Classes.DataAccess.EnumDBType.SQL, Server = db.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            AppSettings.EinstellungenFirma = new WinArchiv::Common.VB.Data.Entities.XArchivEinstellungen();
            AppSettings.KundeLieferantInteressent = "K";
        }

        [Fact]
        public void CallWithNote_IsSavedWithItsReminder_ReadForTheProject_ReminderDroppedWithoutDate()
        {
            string err = "";
            var anruf = new Anrufliste { KundenNr = "1234", KundenArt = "K", ProjektNr = "4711", Titel = "Rückruf", Notiz = "Angebot besprechen", Benutzer = "Max Muster", Datum = new DateTime(2026, 12, 1), AnruflisteGUID = Guid.NewGuid().ToString() };
            ProjektData.SetDataAnrufliste(anruf, new DateTime(2026, 12, 20), ref err);
            Assert.Equal("", err);
            ProjektData.SetDataAnrufliste(new Anrufliste { KundenNr = "1234", KundenArt = "K", ProjektNr = "4711", Titel = "ohne Notiz", Datum = new DateTime(2026, 12, 2), AnruflisteGUID = Guid.NewGuid().ToString() }, null, ref err);
            Assert.Equal("", err);

            var calls = ProjektData.GetDataAnrufliste("K1234", "P4711", false, null, ref err);
            Assert.Equal(new[] { "ohne Notiz", "Rückruf" }, calls.ConvertAll(a => a.Titel));
            var notes = ProjektData.GetDataAnrufliste("K1234", "P4711", true, null, ref err);
            Assert.Equal("Angebot besprechen", Assert.Single(notes).Notiz);
            Assert.Empty(ProjektData.GetDataAnrufliste("K1234", "", false, null, ref err));

            var reminder = ProjektData.GetDataAnruflisteErinnerung(anruf.AnruflisteGUID, ref err);
            Assert.Equal(new DateTime(2026, 12, 20), reminder.Datum);
            Assert.Equal("Muster, Max", reminder.Mitarbeiter);

            ProjektData.SetDataAnrufliste(notes[0], null, ref err);
            Assert.Equal("", err);
            Assert.Null(ProjektData.GetDataAnruflisteErinnerung(anruf.AnruflisteGUID, ref err));
        }

        [Fact]
        public void Activity_IsSavedToTheProject_ReadByCategoryAndProject_AndUpdated()
        {
            string err = "";
            var besuch = new Tätigkeit(ArchivKategorie.EnumInterneKategorie.Besuch) { KundenNr = "2000", KundenArt = "K", Datum = new DateTime(2026, 12, 3), Mitarbeiter = "Huber", PrjRepNr = "815", Projekt = true };
            besuch.Titel = besuch.Tätigkeit + " Baustelle";
            ProjektData.SetDataTätigkeiten(besuch, null, ref err);
            Assert.Equal("", err);
            Assert.NotEqual(0, besuch.RecordNr);
            ProjektData.SetDataTätigkeiten(new Tätigkeit { KundenNr = "2000", KundenArt = "K", Datum = new DateTime(2026, 12, 4), Titel = "Notiz ohne Projekt", Mitarbeiter = "Huber" }, null, ref err);

            var list = new List<Tätigkeit>();
            int count = -1;
            Assert.True(ProjektData.GetDataTätigkeiten(true, false, new List<ArchivKategorie.EnumInterneKategorie> { ArchivKategorie.EnumInterneKategorie.Besuch }, ref list, "2000", "815", ref err, ref count));
            Assert.Equal(-1, count);
            var read = Assert.Single(list);
            Assert.Equal(besuch.Titel, read.Titel);
            Assert.Equal("815", read.PrjRepNr);

            read.Titel = besuch.Tätigkeit + " Abnahme";
            ProjektData.SetDataTätigkeiten(read, null, ref err);
            list = new List<Tätigkeit>();
            count = 0;
            Assert.True(ProjektData.GetDataTätigkeiten(false, false, null, ref list, "2000", "", ref err, ref count));
            Assert.Equal(1, count);
            list = new List<Tätigkeit>();
            count = -1;
            ProjektData.GetDataTätigkeiten(true, false, null, ref list, "2000", "815", ref err, ref count);
            Assert.Equal(besuch.Tätigkeit + " Abnahme", Assert.Single(list).Titel);
        }
    }
}
