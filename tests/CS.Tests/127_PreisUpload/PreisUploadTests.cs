// 127 Preis-Upload: the WPF window can't run here; its load and save run as MainWindow_Loaded and btnUebernehmen do:
// DataService reads the order's positions and supplier rows (SQL Server stand-in), 109 WellaLia asks the SAP stand-in
// for the prices of the supplier article numbers, and DataService writes the new prices of the chosen rows.
// 127 is referenced under an alias: its Classes.AppSettings stands in other programs too.
extern alias PreisUpload;
using System;
using System.Data.SqlClient;
using System.Linq;
using CS.Tests.Shared;
using CS.Tests.WellaLiaTests;
using Common.VB.Classes;
using Xunit;
using DataService = PreisUpload::Classes.DataService;
using AppSettings = PreisUpload::Classes.AppSettings;

namespace CS.Tests.PreisUploadTests
{
    public class Bestellung : IDisposable
    {
        public readonly SqlServerStandIn Sql = new SqlServerStandIn("Velvelor001=db/VelvelorFirma.sql");
        public readonly SapArtikelService Sap = new SapArtikelService();

        public Bestellung()
        {
            using (var con = new SqlConnection(Sql.ConnectionString("Velvelor001")))
            {
                con.Open();
                new SqlCommand(@"insert into Bestell_Positionen (BestellNr, PosNr, PosArt, Nr, Kurztext, Menge, Einheit, Preiseinheit) values
                    ('B100', 1, 'A', 'R15', 'Kupferrohr 15 mm', 4, 'ST', 1), ('B100', 2, 'A', '4567', 'Bogen 90 Grad', 10, 'ST', 1),
                    ('B200', 1, 'A', '123', 'andere Bestellung', 1, 'ST', 1);
                  insert into Bestell_Lieferanten (BestellPosNr, PosNr, LieferantNr, LieferNr, PreisProEinheit, LieferantName, Menge) values
                    (1, 1, '70001', '000123', 11.9, 'Großhandel Nord', 4), (2, 2, '70001', '', 1.1, 'Großhandel Nord', 10),
                    (2, 2, '70002', '4567', 0.9, 'anderer Lieferant', 10)", con).ExecuteNonQuery();
            }
        }

        public void Dispose() { Sap.Dispose(); Sql.Dispose(); }
    }

    /// <summary>The window's steps, in the AppDomain whose configuration holds the service endpoints.</summary>
    public class PreisUploadRun : MarshalByRefObject
    {
        public string LoadAndSave(string dataSource, string passwort)
        {
            var s = AppSettings.Instance;
            s.BestellNr = "B100"; s.LieferantNr = "70001";
            s.LANNOVELKundenNr = "4711"; s.LANNOVELBenutzerkennung = "huber"; s.LANNOVELPasswort = passwort;
            s.DataAccess = new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = dataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };
            var service = new DataService(s.DataAccess);
            string err = "";
            var positionen = service.GetBestellPositionen(ref err);
            var lieferanten = service.GetBestellLieferanten(positionen, ref err);
            // Supplier article number where the supplier row has one, else the position's number.
            var mengen = positionen.Select(p => new global::WellaLia.Classes.ArtikelMenge
            {
                Artikelnummer = lieferanten.FirstOrDefault(l => l.BestellPosNr == p.RecordNr) is { LieferNr: var nr } && nr != "" ? nr : p.Nr,
                Auftragsmenge = p.Menge, Mengeneinheit = p.Einheit
            }).ToList();
            var preise = new global::WellaLia.WellaLia().GetArtikelPreis(s.LANNOVELKundenNr, s.LANNOVELBenutzerkennung, s.LANNOVELPasswort, mengen, ref err);
            if (err != "") return err;
            string liste = string.Join(";", lieferanten.Select(l => $"{l.LieferNr} {l.PreisProEinheit}->" +
                preise.FirstOrDefault(p => p.ArtikelNr == (l.LieferNr != "" ? l.LieferNr : positionen.First(x => x.RecordNr == l.BestellPosNr).Nr))?.NettoEK));
            foreach (var l in lieferanten)
                l.PreisProEinheit = preise.First(p => p.ArtikelNr == (l.LieferNr != "" ? l.LieferNr : positionen.First(x => x.RecordNr == l.BestellPosNr).Nr)).NettoEK;
            service.SetPreisInBestellLieferanten(lieferanten, ref err);
            return liste + "|" + err + "|" + string.Join(";", service.GetBestellLieferanten(positionen, ref err).Select(l => l.PreisProEinheit));
        }
    }

    public class PreisUploadTests : IClassFixture<Bestellung>
    {
        private readonly Bestellung _db;

        public PreisUploadTests(Bestellung db) => _db = db;

        [Fact]
        public void PositionsWithOldAndNewPrice_SavedPrices()
        {
            var run = _db.Sap.InConfiguredDomain<PreisUploadRun>();

            Assert.Equal("000123 11.9->12.5; 1.1->1.2|" + "|12.5;1.2", run.LoadAndSave(_db.Sql.DataSource, "geheim"));
        }
    }
}
