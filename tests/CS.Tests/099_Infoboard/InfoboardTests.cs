// WinPlaner Infoboard (099): the day's plan as MainWindow_Loaded loads it (InitControls: employees, vehicles,
// machines; GetDataForTagesplanung: assignments of the day, then their projects with start time and board note),
// on the SQL Server stand-in. 099 is referenced under an alias: its classes stand in the global namespace.
extern alias Infoboard;
using System;
using System.Data.SqlClient;
using System.Linq;
using Common.VB.Classes;
using CS.Tests.Shared;
using Xunit;
using Infoboard::DataObjects;
using Board = Infoboard::AppSettings;
using Plan = Infoboard::PlanData;

namespace CS.Tests.InfoboardTests
{
    /// <summary>
    /// xUnit creates a new instance for each test. The constructor fills the company database with
    /// two employees, a vehicle, two projects and three planning rows. It also adds a start time
    /// and a board note for 1001 on Tag.
    /// </summary>
    public class InfoboardTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        /// <summary>
        /// Tag must match the literal dates in the start and note rows below, or project 1001 loses
        /// its start and note.
        /// </summary>
        static readonly DateTime Tag = new DateTime(2026, 3, 10);

        /// <summary>
        /// Captured before the constructor replaces it. CurrentCulture belongs to the thread, and
        /// Dispose puts this value back so later tests on the thread see their own culture.
        /// </summary>
        readonly System.Globalization.CultureInfo _culture = System.Threading.Thread.CurrentThread.CurrentCulture;

        public InfoboardTests()
        {
            // the board turns the day into text "dd.MM.yyyy" and back (CDate), as on its German desktops
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            // Board settings are static, so every test sets the connection and the day again
            // before loading.
            Board.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
            Board.SelectedDate = Tag;
            // An empty number applies no site manager filter: the first test sees both planning
            // rows of the day.
            Board.BauleiterNummer = "";
            Execute("INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Aktiv) VALUES (1, '104', 'Huber', 1)");
            Execute("INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1, Aktiv) VALUES (2, '105', 'Maier', 1)");
            // FM_Index 5000 is what links the vehicle to the type 1 planning row, and its
            // Bezeichnung is what the board shows.
            Execute("INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung, Anzeigen, Nummer) VALUES (5000, 'Pritsche M-AB 12', 1, 1)");
            Execute("INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Suchbegriff, Aktiviert, Reparatur) VALUES ('1001', 'Neubau Meier', 'MEIER', 1, 0)");
            Execute("INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Suchbegriff, Aktiviert, Reparatur) VALUES ('1002', 'Umbau Schule', 'SCHULE', 1, 0)");
            // Huber (site manager) and the truck on 1001, Maier on 1002 the day after
            Planung("1001", 0, "104", 0, true, Tag);
            // A type 1 row with FM_Index 5000 shows on the board under the vehicle's name. The
            // type 0 row above shows the employee's name.
            Planung("1001", 1, "1", 5000, false, Tag);
            // Planned one day after Tag, so Maier is absent when the board shows Tag.
            Planung("1002", 0, "105", 0, false, Tag.AddDays(1));
            Execute("INSERT INTO Plan_ProjektStart (DatumZeit, PrjNr, Reparatur) VALUES ('2026-03-10 07:30', '1001', 0)");
            Execute("INSERT INTO Plan_Zusatz_Info (Datum, PrjNr, ZusatzInfoboard) VALUES ('2026-03-10', '1001', 'Kran ab 9 Uhr')");
        }

        public void Dispose()
        {
            System.Threading.Thread.CurrentThread.CurrentCulture = _culture;
            _sql.Dispose();
        }

        /// <summary>
        /// Inserts one planning row with parameters. The DateTime value goes through as a date
        /// rather than as culture-dependent text. TL, VM, NM, Reparatur and StdPrjIndex are fixed,
        /// and Typ is sent as text.
        /// </summary>
        void Planung(string prjNr, int typ, string nummer, int fmIndex, bool bl, DateTime datum)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand("INSERT INTO Plan_Projektdaten (GUID, PrjNr, Datum, FM_Index, Nummer, BL, TL, VM, NM, Typ, Reparatur, StdPrjIndex) " +
                                            "VALUES (@g, @p, @d, @f, @n, @bl, 0, 1, 1, @t, 0, 0)", con))
            {
                cmd.Parameters.AddWithValue("@g", Guid.NewGuid().ToString());
                cmd.Parameters.AddWithValue("@p", prjNr);
                cmd.Parameters.AddWithValue("@d", datum);
                cmd.Parameters.AddWithValue("@f", fmIndex);
                cmd.Parameters.AddWithValue("@n", nummer);
                cmd.Parameters.AddWithValue("@bl", bl);
                cmd.Parameters.AddWithValue("@t", typ.ToString());
                con.Open(); cmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Same pattern as Planung but with the SQL text as written, on the company database.
        /// </summary>
        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        /// <summary>
        /// Loads the lists in the board's order: employees, vehicles and machines, then the day's
        /// assignments, then the projects. In these tests Projekte only holds projects planned on
        /// the selected day: 1002 is active but does not appear on Tag.
        /// </summary>
        void LoadDay()
        {
            Board.Mitarbeiter = Plan.GetDataMitarbeiter(true, true);
            // The first argument true fills Fahrzeuge, and false below fills Maschinen.
            Board.Fahrzeuge = Plan.GetDataFahrzeugeMaschinen(true, true);
            Board.Maschinen = Plan.GetDataFahrzeugeMaschinen(false, true);
            Board.Projektdaten = Plan.GetDataProjekteTagesplanung();
            Board.Projekte = Plan.GetDataProjekte();
        }

        [Fact]
        public void The_board_shows_the_days_projects_with_their_crew_start_and_note()
        {
            LoadDay();
            // Sorted because the order of the rows is not part of the check.
            Assert.Equal(new[] { "Huber", "Pritsche M-AB 12" }, Board.Projektdaten.Select(d => d.Bezeichnung).OrderBy(b => b).ToArray());
            // Huber's row carries the BL flag set by Planung.
            Assert.True(Board.Projektdaten.Single(d => d.Nummer == "104").BL);
            var prj = Assert.Single(Board.Projekte);
            Assert.Equal("Neubau Meier", prj.PrjBezeichnung);
            Assert.Equal("Kran ab 9 Uhr", prj.ZusatzInfoboard);
            // PrjStart takes the date and time from Plan_ProjektStart.
            Assert.Equal(new DateTime(2026, 3, 10, 7, 30, 0), prj.PrjStart);
        }

        [Fact]
        public void A_site_manager_filter_keeps_the_projects_he_is_planned_on()
        {
            // Maier (105) is only planned on the next day. On Tag both lists come back empty even
            // though Huber and the vehicle are planned.
            Board.BauleiterNummer = "105";
            LoadDay();
            Assert.Empty(Board.Projektdaten);
            Assert.Empty(Board.Projekte);
            // Changing SelectedDate needs LoadDay again; the lists are not refreshed on their own.
            Board.SelectedDate = Tag.AddDays(1);
            LoadDay();
            Assert.Equal("Maier", Assert.Single(Board.Projektdaten).Bezeichnung);
            // without a start entry the project starts at midnight of the day
            Assert.Equal(Tag.AddDays(1), Assert.Single(Board.Projekte).PrjStart);
        }

        /// <summary>
        /// The setting lives in the global database Velvelor, not in the company database.
        /// </summary>
        [Fact]
        public void The_board_opens_the_company_last_chosen_in_the_planner()
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor")))
            using (var cmd = new SqlCommand("INSERT INTO XPLANERGLOBAL_Einstellungen (Einstellung, Wert, UserID) VALUES ('Letzte_Firma', '2', @u)", con))
            {
                // UserID is built as machine name, a backslash and user name, so the row belongs
                // to whoever runs the test.
                cmd.Parameters.AddWithValue("@u", Environment.MachineName + "\\" + Environment.UserName);
                con.Open(); cmd.ExecuteNonQuery();
            }
            string err = "";
            // The stored text '2' comes back as the number 2, and err stays empty.
            Assert.Equal(2, Plan.GetXPlanerGlobalEinstellungen(ref err).Letzte_Firma);
            Assert.Equal("", err);
        }
    }
}
