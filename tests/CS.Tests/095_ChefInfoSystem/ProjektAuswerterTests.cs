// Chef-Info-System (095): the project evaluation as the tab Projektauswertung runs it (ProjektAuswerter.ProjekteAuswerten),
// behind the start's licence check: the settings as GetAppSettings sets them for DBType=sql, then SetDataAccess, on the
// SQL Server stand-in with rows of one project. 095's Classes namespace stands beside other programs': alias.
extern alias ChefInfo;
using System.Collections.Generic;
using System.Data.SqlClient;
using Common.VB.Classes;
using CS.Tests.Shared;
using Xunit;
using ChefInfo::Classes;
using Auswertung = ChefInfo::Classes.DataClasses.Projektauswertung;

namespace CS.Tests.ChefInfoSystemTests
{
    /// <summary>
    /// xUnit builds a new instance for every test, so each test gets its own SqlServerStandIn with
    /// the two databases. Dispose releases it after the test.
    /// </summary>
    public class ProjektAuswerterTests : System.IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");

        /// <summary>
        /// AppSettings is static and shared by all tests in the process. Each test therefore sets
        /// the connection values here, before Application.SetDataAccess, and then clears the cached
        /// lists. Clearing them keeps data from an earlier test out of this one. The BWA test reads
        /// AppSettings.BWA right after inserting its own rows and expects figures from those rows
        /// only.
        /// </summary>
        public ProjektAuswerterTests()
        {
            AppSettings.FirmenNr = 1;
            AppSettings.DBType = DataAccess.EnumDBType.SQL;
            AppSettings.SQLServer = _sql.DataSource;
            AppSettings.SQLUser = SqlServerStandIn.User;
            AppSettings.SQLPassword = SqlServerStandIn.Password;
            Application.SetDataAccess();
            AppSettings.Mitarbeiter = null;
            AppSettings.Lohndaten = null;
            AppSettings.Lohnarten = null;
            AppSettings.BWA = null;
        }

        public void Dispose() => _sql.Dispose();

        /// <summary>
        /// Opens a new connection for each statement on the company database Velvelor001. The SQL
        /// text runs exactly as written, with no parameters.
        /// </summary>
        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        [Fact]
        public void Evaluation_sums_wages_material_subcontracts_invoices_and_payments_of_a_project()
        {
            // employee 104: 20.00 an hour, 22.00 from June; wage type 1 at 150 %, wage type 2 (break) not charged
            Execute("INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Aktiv) VALUES (1, '104', 'Huber', 1)");
            // The switch date decides the base wage for each row. The May row takes StdLohnAkt 20,
            // and both July rows take StdLohnNeu 22.
            Execute("INSERT INTO SMitarb_Lohndaten (Nummer, StdLohnAkt, StdLohnNeu, StdLohnNeuGueltigAb) VALUES ('104', 20, 22, '2026-06-01')");
            // Faktor 150 multiplies the base wage: 20 × 1.5 = 30 and 22 × 1.5 = 33.
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, Festbetrag, StundenNichtRechnen) VALUES ('1', 'Normal', 150, 0, 0)");
            // With StundenNichtRechnen = 1, the May row's 1 h break adds neither hours to
            // Lohnwerte nor cost to the wage sum.
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, Festbetrag, StundenNichtRechnen) VALUES ('2', 'Pause', 100, 0, 1)");
            // 10 h + 1 h break in May (30.00/h), 5 h in July (33.00/h); a repair's hours don't count
            Execute("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, Reparatur, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2) VALUES ('2026-05-10', '1001', 1, 0, 1, 10, 2, 1)");
            Execute("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1) VALUES ('2026-07-01', '1001', 1, 1, 5)");
            // This row has Reparatur = 1, so its 8 h drop out. Otherwise Lohnwerte would be 23
            // instead of 15.
            Execute("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, Reparatur, LohnartRecNr_1, Stunden_1) VALUES ('2026-07-02', '1001', 1, 1, 1, 8)");
            // result: 40 h planned, 15 h done; wage overhead 100 on 1000 = 10 %; no material overhead: the project's default group (20 %)
            Execute("INSERT INTO Projek_Projektergebnis (PrjNr, Soll_StdProjekt, Ist_StdProjekt, Soll_KostenGesamt, Ist_KostenGesamt, Ist_KostenLohn, Ist_LohnGemeinkosten) VALUES ('1001', 40, 15, 5000, 1200, 1100, 100)");
            // Only the group flagged DefaultMatgruppe = 1 supplies the material overhead. With the
            // 50 % group, the material would come to 75 instead of 60.
            Execute("INSERT INTO Projek_MatKalkProjekt (PrjNr, Nummer, Gemeinkosten, DefaultMatgruppe) VALUES ('1001', 1, 20, 1)");
            Execute("INSERT INTO Projek_MatKalkProjekt (PrjNr, Nummer, Gemeinkosten, DefaultMatgruppe) VALUES ('1001', 2, 50, 0)");
            // material: 250 pieces at 8.00 per 100 + 2 at 15.00 = 50.00; subcontract 100.00
            Execute("INSERT INTO Nachka_Materialwerte (Datum, PrjNr, Menge, Preiseinheit, EK) VALUES ('2026-05-11', '1001', 250, 100, 8)");
            // EK is a price per Preiseinheit pieces: 250 × 8 / 100 = 20.00 and 2 × 15 / 1 = 30.00,
            // which makes the 50.00.
            Execute("INSERT INTO Nachka_Materialwerte (Datum, PrjNr, Menge, Preiseinheit, EK) VALUES ('2026-05-12', '1001', 2, 1, 15)");
            Execute("INSERT INTO Nachka_Fremdleistung (Datum, PrjNr, RechnungBetrag) VALUES ('2026-05-13', '1001', 100)");
            // invoices (the latest counts) and bookings (payments only, net)
            Execute("INSERT INTO Rechaus_Rechnungen (Datum, RepPrj, RepPrjNr, Nettobetrag) VALUES ('2026-05-31', 'P', '1001', 1500)");
            // The later invoice gives Berechnet = 2000. Summing both would give 3500.
            Execute("INSERT INTO Rechaus_Rechnungen (Datum, RepPrj, RepPrjNr, Nettobetrag) VALUES ('2026-07-31', 'P', '1001', 2000)");
            // ProjektNr holds 'P' followed by the project number. This Zahlung booking of 1190
            // gross at 19 % is 1190 / 1.19 = 1000 net.
            Execute("INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, Betrag, MWST, Buchungsart) VALUES (1, 'P1001', 1190, 19, 'Zahlung')");
            // A booking of type Rechnung is not a payment, so its 2380 stays out of Bezahlt.
            Execute("INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, Betrag, MWST, Buchungsart) VALUES (2, 'P1001', 2380, 19, 'Rechnung')");

            var projekt = new Auswertung { PrjNr = "1001" };
            // ProjekteAuswerten fills the passed object in place, and the assertions read it
            // afterwards.
            ProjektAuswerter.ProjekteAuswerten(new List<Auswertung> { projekt }, true);

            // StundenPlan and StundenIst come from the result row. Lohnwerte is summed from the
            // wage rows.
            Assert.Equal(40, projekt.StundenPlan);
            Assert.Equal(15, projekt.StundenIst);
            Assert.Equal(15, projekt.Lohnwerte);
            // Traced: 10 × 30 = 300 plus 5 × 33 = 165 gives 465, and 465 × 1.10 = 511.5. The
            // overhead rate is 100 / (1100 − 100).
            Assert.Equal(511.5, projekt.NachKaErbrachtLohn);     // (10 × 30 + 5 × 33) + 10 %
            Assert.Equal(60, projekt.NachKaErbrachtMaterial);     // 50 + 20 %
            Assert.Equal(100, projekt.NachKaErbrachtFremdleistung);
            // 511.5 + 60 + 100 = 671.5.
            Assert.Equal(671.5, projekt.NachKaErbracht);
            Assert.Equal(2000, projekt.Berechnet);
            // Compared to six decimal places because 1190 / 1.19 is a floating-point division.
            Assert.Equal(1000, projekt.Bezahlt, 6);
            // 1840 / 15 = 122.666…, so the result must be rounded to two places to equal 122.67.
            Assert.Equal(122.67, projekt.WertSchoepfung);         // (2000 - 60 - 100) / 15 h
        }

        /// <summary>
        /// There is no Projek_Projektergebnis row and no employee row here. StundenIst stays 0, yet
        /// the wage row's 4 h still reach Lohnwerte.
        /// </summary>
        [Fact]
        public void Evaluation_of_a_project_without_result_row_still_sums_its_wages()
        {
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, StundenNichtRechnen) VALUES ('1', 'Normal', 100, 0)");
            Execute("INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1) VALUES ('2026-05-10', '1002', 1, 1, 4)");

            var projekt = new Auswertung { PrjNr = "1002" };
            ProjektAuswerter.ProjekteAuswerten(new List<Auswertung> { projekt }, false);

            Assert.Equal(0, projekt.StundenIst);
            Assert.Equal(4, projekt.Lohnwerte);
        }

        /// <summary>
        /// Both bookings share ProjektNr P1001. The second assertion shows the update reaches only
        /// the row with the edited BuchungsNr.
        /// </summary>
        [Fact]
        public void Updating_one_booking_leaves_the_other_bookings_of_its_project()
        {
            Execute("INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, Betrag, MWST, Buchungsart) VALUES (1, 'P1001', 1190, 19, 'Zahlung')");
            Execute("INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, Betrag, MWST, Buchungsart) VALUES (2, 'P1001', 2380, 19, 'Rechnung')");
            var repo = new ChefInfo::Classes.DataClasses.OP_BuchungenKundenRepository(Application.DataAccess);
            // fehler starts as null. After a successful Update it must be the empty string.
            string fehler = null;
            var buchung = repo.GetByPrjNrList(new List<string> { "P1001" }, ref fehler).Find(b => b.BuchungsNr == 1);
            buchung.Betrag = 595;

            repo.Update(buchung, ref fehler);

            Assert.Equal("", fehler);
            // Reloads from the database, so the assertions check stored values rather than the
            // edited object.
            var liste = repo.GetByPrjNrList(new List<string> { "P1001" }, ref fehler);
            Assert.Equal(595, liste.Find(b => b.BuchungsNr == 1).Betrag);
            Assert.Equal(2380, liste.Find(b => b.BuchungsNr == 2).Betrag);
        }

        /// <summary>
        /// The current month gets 6 h from 1001 and 4 h from 1002. The break and the 8 h on project
        /// 99999999 stay out.
        /// </summary>
        [Fact]
        public void BWA_keeps_twelve_months_with_the_hours_and_mean_rate_of_the_current_one()
        {
            // The first day of today's month, so the rows fall into the current month on any run
            // date.
            string monat = System.DateTime.Today.ToString("yyyy-MM-01");
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, StundenNichtRechnen) VALUES ('1', 'Normal', 100, 0)");
            Execute("INSERT INTO Nachka_Lohnarten (Nummer, Bezeichnung, Faktor, StundenNichtRechnen) VALUES ('2', 'Pause', 100, 1)");
            // 6 h (+1 h break) on 1001, 4 h on 1002, 8 h on the standard project (not counted)
            Execute($"INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1, LohnartRecNr_2, Stunden_2) VALUES ('{monat}', '1001', 1, 1, 6, 2, 1)");
            Execute($"INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1) VALUES ('{monat}', '1002', 1, 1, 4)");
            Execute($"INSERT INTO Nachka_Lohnwerte (Datum, PrjNr, MitarbeiterRecNr, LohnartRecNr_1, Stunden_1) VALUES ('{monat}', '99999999', 1, 1, 8)");
            // charged wage of the default wage groups: 40 + 10 % overhead = 44.00; 50 + 10 % profit = 55.00
            Execute("INSERT INTO Projek_LohnKalkProjekt (PrjNr, Nummer, BezLohn, Gemeinkosten, Gewinn, DefaultLohngruppe) VALUES ('1001', 1, 40, 10, 0, 1)");
            // With no overhead and 10 % profit, 50 becomes 55. Project 1001 gets 40 + 10 %
            // overhead = 44.
            Execute("INSERT INTO Projek_LohnKalkProjekt (PrjNr, Nummer, BezLohn, Gemeinkosten, Gewinn, DefaultLohngruppe) VALUES ('1002', 1, 50, 0, 10, 1)");
            Execute("INSERT INTO Projek_Projektergebnis (PrjNr, Ist_StdProjekt) VALUES ('1001', 6)");

            // BWA was set to null in the constructor and nothing else is called. So reading the
            // property yields the twelve months computed from the rows above.
            var bwa = AppSettings.BWA;

            Assert.Equal(12, bwa.Count);
            // Index 0 holds the current month.
            var aktuell = bwa[0];
            Assert.Equal(System.DateTime.Today.Month, aktuell.Monat);
            Assert.Equal(10, aktuell.Lohnwerte);
            // 6 × 44 = 264 and 4 × 55 = 220, so 484 / 10 h = 48.4.
            Assert.Equal(48.4, aktuell.StundenVerrechnungssatzMittel);  // (6 × 44 + 4 × 55) / 10 h
            // The next entry has no wage rows and sums to 0.
            Assert.Equal(0, bwa[1].Lohnwerte);
        }
    }
}
