// WinBZP (062): the phases of a project as the planner saves them (ProjektData.SetDataProjekt rewrites
// Plan_BZP_Bauphasen and the daily rows from AppSettings.ProjektÜbersichtBauphasen), deleted (the list entry and its
// resources, then saved), the VelveLor import's phases (positions summed per phase), the supplement (Nachtrag) keys
// still without a phase, the final-invoice check of the projects' status and a renumbered project's PA index, on the
// SQL Server stand-in.
// The split lives in the BauphaseSplit window, which Mono can't load (WPF). 062 is referenced under an alias.
extern alias WinBZP;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Common.VB.Classes;
using CommonPlanBZP.Classes;
using CommonPlanBZP.DataObjects;
using CS.Tests.Shared;
using Xunit;
using Bzp = WinBZP::AppSettings;
using WinBZP::BZPData;

namespace CS.Tests.WinBZPTests
{
    /// <summary>
    /// xUnit creates a new instance for every test, so the field initializers, the constructor and
    /// Dispose bracket each test with its own SqlServerStandIn and freshly set static state.
    /// </summary>
    public class BauphasenTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        /// <summary>
        /// Field initializers run before the constructor body, so this captures the culture before
        /// it is switched to de-DE and lets Dispose put it back.
        /// </summary>
        readonly System.Globalization.CultureInfo _culture = System.Threading.Thread.CurrentThread.CurrentCulture;
        static readonly DateTime Montag = new DateTime(2026, 3, 2);

        /// <summary>
        /// The culture, GlobalSettings and the phase list are all static, so each one is set again
        /// here; otherwise values left by a previous test would carry over.
        /// </summary>
        public BauphasenTests()
        {
            // the planner writes dates as "dd.MM.yyyy" text, as on its German desktops
            System.Threading.Thread.CurrentThread.CurrentCulture = new System.Globalization.CultureInfo("de-DE");
            // The library's data access reads its server and credentials from this static, while
            // the helpers below open their own connections to the Velvelor001 database.
            GlobalSettings.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
            GlobalSettings.AppName = "WinBZP";
            // SetDataProjekt saves phases from this list, so a list left over from an earlier test
            // would add its entries to the save.
            Bzp.ProjektÜbersichtBauphasen = new List<Bauphase>();
        }

        public void Dispose()
        {
            System.Threading.Thread.CurrentThread.CurrentCulture = _culture;
            _sql.Dispose();
        }

        /// <summary>
        /// Seeds one row per call, using a new connection that is closed again when the call
        /// returns.
        /// </summary>
        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        /// <summary>
        /// Reads back what was saved, ordered by Bauphase so that it can be compared with an
        /// ordered expected array; Convert.ToInt64 accepts whatever integer type the columns have,
        /// and a NULL Bezeichnung becomes null.
        /// </summary>
        List<(long Bauphase, long Dauer, string Bezeichnung)> Phasen(string prjNr)
        {
            var list = new List<(long, long, string)>();
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand("SELECT Bauphase, Dauer, Bezeichnung FROM Plan_BZP_Bauphasen WHERE PrjNr = @p ORDER BY Bauphase", con))
            {
                cmd.Parameters.AddWithValue("@p", prjNr);
                con.Open();
                using (var r = cmd.ExecuteReader()) while (r.Read()) list.Add((Convert.ToInt64(r[0]), Convert.ToInt64(r[1]), r[2] as string));
            }
            return list;
        }

        [Fact]
        public void Phases_are_saved_and_a_deleted_phase_is_gone_after_the_next_save()
        {
            // The list holds phases of two projects; saving 1001 must write only its own two
            // phases, which the empty result for 1002 confirms.
            Bzp.ProjektÜbersichtBauphasen.Add(Phase("1001", 1, "Rohbau", 10));
            Bzp.ProjektÜbersichtBauphasen.Add(Phase("1001", 2, "Dach", 4));
            Bzp.ProjektÜbersichtBauphasen.Add(Phase("1002", 1, "anderes Projekt", 3));
            ProjektData.SetDataProjekt("1001", false, false);
            Assert.Equal(new[] { (1L, 10L, "Rohbau"), (2L, 4L, "Dach") }, Phasen("1001"));
            Assert.Empty(Phasen("1002"));

            // deleted as the planner does: entry and its resources gone, the project saved again
            var dach = Bzp.ProjektÜbersichtBauphasen[1];
            // Phase gives every entry a new GUID as URL, so removing by URL removes exactly the
            // "Dach" entry.
            Bzp.ProjektÜbersichtBauphasen.RemoveAll(b => b.URL == dach.URL);
            ProjektData.DeleteResources(dach.URL, true, true, "", 0);
            // After the second save only "Rohbau" remains, so saving replaces the project's rows
            // instead of adding to them.
            ProjektData.SetDataProjekt("1001", false, false);
            Assert.Equal(new[] { (1L, 10L, "Rohbau") }, Phasen("1001"));
        }

        /// <summary>
        /// Every phase starts on Montag with two workers and Aufwand = 2 × Dauer, for example Dauer
        /// 10 gives Aufwand 20. Text fields are set to empty strings rather than null.
        /// </summary>
        static Bauphase Phase(string prjNr, int nr, string bez, int dauer) =>
            new Bauphase { PrjNr = prjNr, Bauphase = nr, Bezeichnung = bez, Beginn = Montag, Dauer = dauer, MitarbeiterAnzahl = 2, Aufwand = 2 * dauer,
                           URL = Guid.NewGuid().ToString(), MitarbeiterNachkalk = "", Bemerkung = "", UnterbrechungGUID = "" };

        [Fact]
        public void A_supplement_key_within_a_longer_recorded_key_is_still_open()
        {
            // The recorded key list is "N10;N2". N2 matches an entry, but N1 is only a prefix of
            // N10 and is still reported as open, so matching is done per ';'-separated key and not
            // by substring.
            Execute("INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Aktiviert, Reparatur, NachtragSchlüssel) VALUES ('3001', 'Neubau', 1, 0, 'N10;N2')");
            var offen = ProjektData.CheckNachtrag(false, "3001", new List<string> { "N1", "N2" });
            Assert.Equal(new[] { "N1" }, offen);
        }

        [Fact]
        public void VelveLor_positions_are_summed_per_phase_for_the_import()
        {
            // Phase 1 gets two positions of 1200 minutes each, phase 2 gets one supplement
            // position with key N1, and phase 9 has Variante 1; phase 9 is missing from the
            // result.
            Execute("INSERT INTO Projek_Position2 (PrjNr, PosNr, Lohnminuten, Bauphase, BauphaseBez, Variante) VALUES ('2001', '01.01', 1200, 1, 'Erdarbeiten', 0)");
            Execute("INSERT INTO Projek_Position2 (PrjNr, PosNr, Lohnminuten, Bauphase, BauphaseBez, Variante) VALUES ('2001', '01.02', 1200, 1, 'Erdarbeiten', 0)");
            Execute("INSERT INTO Projek_Position2 (PrjNr, PosNr, Lohnminuten, Bauphase, BauphaseBez, Variante, Nachtragstyp, Schluessel) VALUES ('2001', '02.01', 960, 2, 'Mauerwerk', 0, 1, 'N1')");
            Execute("INSERT INTO Projek_Position2 (PrjNr, PosNr, Lohnminuten, Bauphase, BauphaseBez, Variante) VALUES ('2001', '09.01', 99999, 9, 'andere Variante', 1)");
            string ret = "";
            var nachtraege = new List<string>();
            var positionen = ProjektData.GetDataVelveLorProjekt("2001", 0, ref ret, nachtraege, 2, "", "");
            Assert.Equal(new[] { 1, 2 }, positionen.Select(p => p.Bauphase));
            Assert.Equal(40, positionen[0].ArbeitsStd);   // 2400 minutes
            // 40 hours at 8 hours per working day make 5 working days.
            Assert.Equal(5, positionen[0].Arbeitstage);
            Assert.Equal(3, positionen[0].Dauer);          // 5 days for 2 persons, rounded up
            // The position numbers of a phase are joined with ';' in PosNr order.
            Assert.Equal("01.01;01.02", positionen[0].Positionen);
            // The supplement key comes from the phase-2 position and is added to the list passed
            // into the call.
            Assert.Equal(new[] { "N1" }, nachtraege);
        }

        [Fact]
        public void Final_invoice_check_keeps_going_past_a_project_without_status()
        {
            // 3001 has no status, 3002 has a final invoice printed with a date after '|', and 3003
            // is open. Only 3002 is removed, so a NULL status neither stops the check nor removes
            // its project.
            Execute("INSERT INTO Projek_Vormaske (PrjNr, Status) VALUES ('3001', NULL)");
            Execute("INSERT INTO Projek_Vormaske (PrjNr, Status) VALUES ('3002', 'Schlußrechnung gedruckt|12.03.2026')");
            Execute("INSERT INTO Projek_Vormaske (PrjNr, Status) VALUES ('3003', 'offen')");
            var projekte = new[] { "3001", "3002", "3003" }.Select(nr => new WinBZP::DataObjects.ProjektAuswahl { PrjNr = nr }).ToList();
            ProjektData.CheckProjekteSchlussRechnung(ref projekte);
            Assert.Equal(new[] { "3001", "3003" }, projekte.Select(p => p.PrjNr));
        }

        [Fact]
        public void A_renumbered_project_takes_the_new_PA_index_to_its_phases()
        {
            // The project is created with one phase and then renumbered to 4002 with PA index 3.
            // The phase row must afterwards be found under 4002 carrying index 3, so the update
            // writes both values into Plan_BZP_Bauphasen.
            PlanBZPData.InsertNewProjekt("4001", "Neubau", "", "", "", "", "", "", false);
            PlanBZPData.InsertBauphasen(new List<Bauphase> { Phase("4001", 1, "Rohbau", 5) });
            PlanBZPData.UpdateProjekt("4001", false, "4002", "Neubau", true, "", "", "", "", "", false, "", "", 3);
            // ExecuteScalar returns the first column of the first row; Convert.ToInt64 handles the
            // column's integer type.
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand("SELECT PA_Index FROM Plan_BZP_Bauphasen WHERE PrjNr = '4002'", con))
            { con.Open(); Assert.Equal(3L, Convert.ToInt64(cmd.ExecuteScalar())); }
        }
    }
}
