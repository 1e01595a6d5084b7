// Infocenter IxtaRex (119): the reminders of the tiles Archiv and Projekte (load, move, delete, cancel a project) and
// the supplier-invoice check of the tile RechPruef (load with balance, approve and store), through 119's DataSource
// as the main window calls it, on the SQL Server stand-in; the data access set as the start sets it (SQL server,
// company 1) and behind the start's module licence check (LIC_Check.dll, no DMS licence). 119's Classes namespace
// stands beside other programs': alias.
extern alias IxtaRex;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using Common.VB.Classes;
using CS.Tests.Shared;
using LIC_Check_Interfaces;
using Xunit;
using IxtaRex::Classes;
using Common.VB.Classes.WeatherForecast;

namespace CS.Tests.IxtaRexTests
{
    /// <summary>
    /// Each test runs against fresh databases: xUnit creates a new instance of this class for every
    /// test, so the field initializers build new ones and Dispose removes them afterwards.
    /// </summary>
    public class InfocenterTests : IDisposable
    {
        /// <summary>
        /// Two databases, the global Velvelor and company 1's Velvelor001; Execute and Scalar reach
        /// only the company database.
        /// </summary>
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        /// <summary>
        /// One DataSource per test, called as the main window calls it; its results come back
        /// through the ref err strings or, for the weather, through a Ref&lt;string&gt;.
        /// </summary>
        readonly DataSource _ds = new DataSource();

        /// <summary>
        /// AppSettings is static, so this constructor sets it again before every test; a value left
        /// behind by another test class would otherwise leak in.
        /// </summary>
        public InfocenterTests()
        {
            // FirmenNr 1 matches Velvelor001, the database that the helpers below read and write.
            var da = new DataAccess { FirmenNr = 1, Server = _sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, DBType = DataAccess.EnumDBType.SQL };
            AppSettings.DataAccess = da;
            // User 7 named Huber is the owner that the reminder and invoice tests expect the lists
            // to be filtered by.
            AppSettings.UserNr = 7;
            AppSettings.WDUserName = "Huber";
            // the start: Lizenzierung.LizenzierungLaden (Friend in Common.VB, opened to IxtaRex only: by reflection)
            var loader = typeof(DataAccess).Assembly.GetType("Common.VB.Classes.Lizenzierung", true);
            // Invoke copies by-reference results back into this array, so the sixth slot holds the
            // loader's error text once the call returns.
            var args = new object[] { System.IO.Path.GetDirectoryName(typeof(InfocenterTests).Assembly.Location), "", da.Server, da.User, da.Password, "" };
            AppSettings.Lizenzierung = (ILizenzierung)loader.GetMethod("LizenzierungLaden", BindingFlags.Public | BindingFlags.Static).Invoke(null, args);
            Assert.Equal("", (string)args[5]);
        }

        /// <summary>
        /// Runs after each test and drops that test's databases.
        /// </summary>
        public void Dispose() => _sql.Dispose();

        /// <summary>
        /// Opens a new connection for every statement, so each insert is committed before
        /// DataSource reads it.
        /// </summary>
        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        /// <summary>
        /// Returns the first column of the first row, or null when the query finds no row.
        /// </summary>
        object Scalar(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        /// <summary>
        /// A date relative to today in yyyy-MM-dd form; on the 10th, Day(-2) gives the 8th.
        /// </summary>
        static string Day(int days) => DateTime.Today.AddDays(days).ToString("yyyy-MM-dd");

        [Fact]
        public void Reminders_are_listed_for_the_user_moved_and_deleted_by_period_and_employee()
        {
            // The single activity; every reminder points at it through RecNrTaetigkeiten 1, so
            // each listed reminder carries its Titel.
            Execute("INSERT INTO [Tat_Tätigkeiten] (Titel, [Tätigkeit], KundenArt) VALUES ('Angebot nachfassen', 'Anrufen wegen Dach', 'X')");
            // The test expects TatNr 1 to 4 in insert order: 1 is Huber's and overdue, 2 is
            // unassigned, 3 is Maier's, 4 is Huber's and due in three days.
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, Mitarbeiter, RecNrTaetigkeiten) VALUES ('{Day(-2)}', 6, 'Huber', 1)");
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, Mitarbeiter, RecNrTaetigkeiten) VALUES ('{Day(-1)}', 6, NULL, 1)");
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, Mitarbeiter, RecNrTaetigkeiten) VALUES ('{Day(-1)}', 6, 'Maier', 1)");
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, Mitarbeiter, RecNrTaetigkeiten) VALUES ('{Day(3)}', 6, 'Huber', 1)");

            string err = null;
            // err starts as null, so the check for "" shows that the call set it on success.
            var erinnerungen = _ds.ErinnerungenLaden(ref err);
            Assert.Equal("", err);
            // due today or earlier, own or unassigned: the first two
            Assert.Equal(new long[] { 1, 2 }, erinnerungen.Liste.Select(e => e.TatNr).OrderBy(n => n).ToArray());
            // The title comes from the linked activity row, not from the reminder.
            Assert.All(erinnerungen.Liste, e => Assert.Equal("Angebot nachfassen", e.Titel));

            // moved to tomorrow: no longer due
            _ds.ErinnerungVerschieben(erinnerungen.Liste.Single(e => e.TatNr == 1), DateTime.Today.AddDays(1), ref err);
            Assert.Equal("", err);
            // Only the unassigned reminder is still due; 1 now lies tomorrow, and 3 and 4 were
            // never listed.
            Assert.Equal(new long[] { 2 }, _ds.ErinnerungenLaden(ref err).Liste.Select(e => e.TatNr).ToArray());

            // deleting "only mine" in the period up to today: Huber's due reminder is gone, the others stay
            Execute($"UPDATE Tat_Erinnerungen SET Datum = '{Day(-1)}' WHERE TatNr = 1");
            // The period runs from ten days back to today with employee Huber, so only 1
            // qualifies: 2 has no employee, 3 is Maier's and 4 lies in the future.
            _ds.ErinnerungenLoeschen(DateTime.Today.AddDays(-10), DateTime.Today, "Huber", ref err);
            Assert.Equal("", err);
            // Three rows remain: 2, 3 and 4.
            Assert.Equal(3, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Tat_Erinnerungen")));
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Tat_Erinnerungen WHERE TatNr = 1")));
            // "all users" (no employee) up to today: the unassigned and Maier's go, the future one stays
            _ds.ErinnerungenLoeschen(null, DateTime.Today, null, ref err);
            Assert.Equal("", err);
            // Only reminder 4 is left, so the single row read here is its TatNr.
            Assert.Equal(4, Convert.ToInt32(Scalar("SELECT TatNr FROM Tat_Erinnerungen")));
        }

        [Fact]
        public void A_cancelled_project_loses_its_reminders_and_is_marked_Absage()
        {
            // The project and the repair share the number 1001; the Reparatur flag on the
            // reminders is what tells them apart.
            Execute("INSERT INTO Projek_Vormaske (RecordNr, PrjNr, PrjSuchbegriff, Status) VALUES (1, '1001', 'Dach Huber', 'Auftrag')");
            Execute("INSERT INTO Repara_Vormaske (RecordNr, RepNr, RepSuchbegriff) VALUES (1, '1001', 'Rinne')");
            // TatNr 1 belongs to the project (Reparatur 0), TatNr 2 to the repair (Reparatur 1).
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, ProjektNr, Reparatur) VALUES ('{Day(-1)}', 1, '1001', 0)");
            Execute($"INSERT INTO Tat_Erinnerungen (Datum, Erinnerungsart, ProjektNr, Reparatur) VALUES ('{Day(-1)}', 1, '1001', 1)");

            string err = null;
            // Kennzeichen Projekt makes the move and the cancellation act on the Reparatur 0
            // reminder only.
            var projekt = new Projekt { PrjNr = "1001", Kennzeichen = Projekt.PrjKennzeichen.Projekt, Erinnerungsart = Projekt.ePrjErinnerungsart.Wiedervorlage };
            _ds.ProjektVerschieben(projekt, DateTime.Today.AddDays(5), ref err);
            Assert.Equal("", err);
            Assert.Equal(DateTime.Today.AddDays(5), Convert.ToDateTime(Scalar("SELECT Datum FROM Tat_Erinnerungen WHERE TatNr = 1")));
            Assert.Equal(DateTime.Today.AddDays(-1), Convert.ToDateTime(Scalar("SELECT Datum FROM Tat_Erinnerungen WHERE TatNr = 2")));   // the repair's

            // The cancellation both sets the status and deletes the project's reminders, leaving
            // only the repair's TatNr 2.
            _ds.ProjektAbsagen(projekt, ref err);
            Assert.Equal("", err);
            Assert.Equal("Absage", Scalar("SELECT Status FROM Projek_Vormaske WHERE PrjNr = '1001'"));
            Assert.Equal(new[] { 2 }, new[] { Convert.ToInt32(Scalar("SELECT TatNr FROM Tat_Erinnerungen")) });
        }

        [Fact]
        public void Invoice_check_lists_open_invoices_of_the_user_and_stores_the_approval()
        {
            // invoice 4711: -1000 booked, 400 paid, balance -600; invoice 4712 settled; 4713 another user's
            Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, Buchungsart, StatusRechnung, BenutzerNummer, Bemerkung) VALUES (1, '70001', '4711', -1000, 'Rechnung', 'ungeprüft', 7, 'Dachziegel')");
            // A payment of 400 against invoice 4711 brings its balance to -1000 + 400 = -600.
            Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, Buchungsart) VALUES (2, '70001', '4711', 400, 'Zahlung')");
            Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, Buchungsart, StatusRechnung, BenutzerNummer) VALUES (3, '70001', '4712', -500, 'Rechnung', 'ungeprüft', 7)");
            // Invoice 4712 nets -500 + 500 = 0, so it is expected not to be listed.
            Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, Buchungsart) VALUES (4, '70001', '4712', 500, 'Zahlung')");
            // Belongs to user 8, so it stays out of user 7's list.
            Execute("INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, Buchungsart, StatusRechnung, BenutzerNummer) VALUES (5, '70002', '4713', -300, 'Rechnung', 'ungeprüft', 8)");

            string err = null;
            var benutzer = new Common.VB.Data.Entities.VelvelorPasswd { Nummer = 7, Name = "Huber" };
            // Payment rows are folded into the balance; only invoice row 1 comes back, carrying
            // that balance.
            var liste = _ds.LieferantenBuchungenLaden(benutzer, ref err);
            Assert.Equal("", err);
            var buchung = Assert.Single(liste.Liste).Model;
            Assert.Equal(1, buchung.BuchungsNr);
            Assert.Equal(-600, buchung.Saldo);

            // approval as ucRechPruef stores it: status, user, editor and time only
            buchung.StatusRechnung = LieferantenBuchung.StatusRechnungGeprüft;
            // A fixed time keeps the stored value independent of when the test runs.
            buchung.BearbeitetWer = 7;
            buchung.BearbeitetWann = new DateTime(2026, 12, 14, 10, 30, 0);
            // Bemerkung is changed but left out of the column list below, so the database keeps
            // Dachziegel.
            buchung.Bemerkung = "not stored";
            // The column list limits the update to these four columns.
            _ds.LieferantenBuchungSpeichern(buchung, ref err, new List<string> { "StatusRechnung", "BenutzerNummer", "BearbeitetWer", "BearbeitetWann" });
            Assert.Equal("", err);
            Assert.Equal("geprüft", Scalar("SELECT StatusRechnung FROM OP_BuchungenLieferanten WHERE BuchungsNr = 1"));
            Assert.Equal(7, Convert.ToInt32(Scalar("SELECT BearbeitetWer FROM OP_BuchungenLieferanten WHERE BuchungsNr = 1")));
            Assert.Equal("Dachziegel", Scalar("SELECT Bemerkung FROM OP_BuchungenLieferanten WHERE BuchungsNr = 1"));
            // still listed (checked invoices stay with the user) and read back with its new state
            Assert.True(Assert.Single(_ds.LieferantenBuchungenLaden(benutzer, ref err).Liste).Model.IstGeprüft);
        }

        [Fact]
        public void Weather_tile_geocodes_the_company_postcode_and_maps_the_forecast_of_the_web_services()
        {
            // the two web services on their stand-in: a postcode in Munich, three days (the second with an icon it lacks)
            string dir = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "weather-" + Guid.NewGuid().ToString("N"));
            // The icons folder named in data.json; the weather icons are read from the files in
            // it.
            System.IO.Directory.CreateDirectory(System.IO.Path.Combine(dir, "icons"));
            // Icon 10d exists with the bytes 1, 2, 3; day 1 asks for 13d, which has no file.
            System.IO.File.WriteAllBytes(System.IO.Path.Combine(dir, "icons", "10d.png"), new byte[] { 1, 2, 3 });
            // The na file supplies the bytes when a requested icon has no file.
            System.IO.File.WriteAllBytes(System.IO.Path.Combine(dir, "icons", "na.png"), new byte[] { 9 });
            // 14 December 2026 at 11:00 UTC in Unix seconds; each further day adds 86400.
            long day0 = new DateTimeOffset(2026, 12, 14, 11, 0, 0, TimeSpan.Zero).ToUnixTimeSeconds();
            // One forecast day as JSON: sunrise four hours before dt and sunset four hours after.
            // The numbers are written with the invariant culture so the decimal point stays a dot
            // under a German culture.
            string Tag(int i, double min, double max, double pop, string icon) =>
                $"{{\"dt\":{day0 + i * 86400},\"sunrise\":{day0 + i * 86400 - 14400},\"sunset\":{day0 + i * 86400 + 14400},\"temp\":{{\"min\":{min.ToString(System.Globalization.CultureInfo.InvariantCulture)},\"max\":{max.ToString(System.Globalization.CultureInfo.InvariantCulture)}}},\"pop\":{pop.ToString(System.Globalization.CultureInfo.InvariantCulture)},\"weather\":[{{\"description\":\"Regen\",\"icon\":\"{icon}\"}}]}}";
            // One place for postcode 80331 with its coordinates, and one forecast for nearby
            // coordinates with a time zone of 3600 seconds and three days.
            System.IO.File.WriteAllText(System.IO.Path.Combine(dir, "data.json"),
                "{\"icons\":\"icons\",\"places\":[{\"postal_code\":\"80331\",\"country\":\"DE\",\"name\":\"München\",\"lat\":48.137,\"lon\":11.575}]," +
                "\"forecasts\":[{\"lat\":48.14,\"lon\":11.58,\"city\":{\"name\":\"München\",\"timezone\":3600},\"list\":[" +
                Tag(0, 2.5, 7.4, 0.37, "10d") + "," + Tag(1, -2.5, 1, 0, "13d") + "," + Tag(2, 0, 3, 1, "10d") + "]}]}");
            // Port 0 leaves the port choice to the server, which then prints its address on
            // standard output.
            var server = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("dotnet",
                $"\"{System.IO.Path.Combine(SqlServerStandIn.RepoRoot, "stubs", "WeatherWebServices", "bin", "Debug", "net10.0", "WeatherWebServices.dll")}\" --port 0 --data \"{System.IO.Path.Combine(dir, "data.json")}\"")
                { UseShellExecute = false, RedirectStandardOutput = true });
            // The finally block stops the server process and deletes the folder even when an
            // assertion fails.
            try
            {
                // The address is the last space-separated word of the server's first output line.
                string url = server.StandardOutput.ReadLine().Split(' ').Last();
                // Both the forecast client and the geocoder are sent to the same local server.
                Calvario.OpenWeatherMap.OpenWeatherMapClient.BaseUrl = url;
                Geocoding.Google.GoogleGeocoder.BaseUrl = url;
                // The company's postcode and country code D are what the tile geocodes.
                Execute("INSERT INTO Firmen_Adressen (PLZ, NKZ) VALUES ('80331', 'D')");
                // the start: the forecast of 5 days in colour for the company's country
                AppSettings.WeatherService = new WeatherForecastService(new OpenWeatherForecastProvider("D", 5, Calvario.OpenWeatherMap.Contract.Consts.WeatherIconStyle.Colored));

                // An async method cannot take a ref parameter, so the error text comes back
                // through this holder.
                var err = new Common.Classes.Ref<string>();
                var wetter = _ds.WetterLadenAsync(err).GetAwaiter().GetResult();
                Assert.Equal("", err.Value);
                // Five days are requested, but the server supplies only three.
                Assert.Equal(3, wetter.Liste.Count);
                var heute = wetter.Liste[0];
                // 11:00 UTC plus the 3600-second offset is 12:00 local time, still 14 December.
                Assert.Equal(new DateTime(2026, 12, 14), heute.WetterDate);
                Assert.Equal(3, heute.WetterLow);          // 2.5 rounded away from zero
                Assert.Equal(7, heute.WetterHigh);
                // pop 0.37 is turned into 37 percent.
                Assert.Equal(37, heute.WetterNiederschlag);
                Assert.Equal("Regen", heute.WetterText);
                Assert.Equal(new byte[] { 1, 2, 3 }, heute.WetterIconData);
                // -2.5 becomes -3, since rounding goes away from zero.
                Assert.Equal(-3, wetter.Liste[1].WetterLow);
                Assert.Equal(new byte[] { 9 }, wetter.Liste[1].WetterIconData);   // icon missing: "na"
            }
            finally { server.Kill(); System.IO.Directory.Delete(dir, true); }
        }

        [Fact]
        public void Open_items_are_listed_latest_due_first_also_with_a_reminder_date_but_no_level()
        {
            // the user may open the OP module; one fee level; invoice R2 was reminded once without a level
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor")))
            using (var cmd = new SqlCommand("INSERT INTO Velvelor_Passwd (Nummer, Name, AufrufOP) VALUES (7, 'Huber', 1)", con)) { con.Open(); cmd.ExecuteNonQuery(); }
            // A single fee level, 1, with Zeitraum 14.
            Execute("CREATE TABLE [OP_Mahngebühren] (Stufe int, Zeitraum int)");
            Execute("INSERT INTO [OP_Mahngebühren] (Stufe, Zeitraum) VALUES (1, 14)");
            // R1 is dated 60 days back with Fälligkeit 10.
            Execute($"INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, RechnungsNr, Betrag, Datum, [Fälligkeit], Buchungsart) VALUES (1, 'P1001', '10001', 'R1', -100, '{Day(-60)}', 10, 'Rechnung')");
            // R2 is dated 40 days back and carries a Mahndatum 20 days back but no reminder level;
            // it must still appear.
            Execute($"INSERT INTO OP_BuchungenKunden (BuchungsNr, ProjektNr, KundenNr, RechnungsNr, Betrag, Datum, [Fälligkeit], Mahndatum, Buchungsart) VALUES (2, 'P1002', '10001', 'R2', -200, '{Day(-40)}', 10, '{Day(-20)}', 'Rechnung')");

            string err = null;
            var liste = _ds.OPLaden(ref err);
            Assert.Equal("", err);
            // The later item R2 comes before R1.
            Assert.Equal(new[] { "R2", "R1" }, liste.Liste.Select(b => b.RechnungsNummer).ToArray());
        }

        [Fact]
        public void Birthday_list_with_an_employee_exports_for_the_print_list()
        {
            // employees' birthdays (SMitarb) carry no customer: the print export still writes an empty Kunde
            var geburtstage = new Geburtstage();
            // An employee's birthday with no customer set on the entry.
            geburtstage.Liste.Add(new Geburtstag { Name = "Huber", Datum = new DateTime(1980, 12, 18) });
            var geburtstag = geburtstage.ToXElem().Element("Geburtstag");
            Assert.Equal("Huber", geburtstag.Element("Name").Value);
            // The Kunde element is written even without a customer, with an empty KundeName1.
            Assert.Equal("", geburtstag.Element("Kunde").Element("KundeName1").Value);
        }

        [Fact]
        public void Invoice_check_reports_a_database_error_and_lists_nothing()
        {
            // Without its table the load fails in the database.
            Execute("DROP TABLE OP_BuchungenLieferanten");
            string err = null;
            var liste = _ds.LieferantenBuchungenLaden(new Common.VB.Data.Entities.VelvelorPasswd { Nummer = 7, Name = "Huber" }, ref err);
            Assert.NotEqual("", err);
            // On failure the list comes back empty rather than null.
            Assert.Empty(liste.Liste);
        }
    }
}
