// WinGALLENEX (150): the planning board's appointments and its configuration, through AppData/AppDataService and the
// repositories its windows call (Main.TerminAdd on a drop, DragDropDataConverter on a move, KonfigWnd), with the
// settings Application.GetAppSettings sets, on the SQL Server stand-in. 150 is referenced under an alias (Classes.AppSettings).
extern alias WinGALLENEX;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using CS.Tests.Shared;
using Xunit;
using WinGALLENEX::Classes;

namespace CS.Tests.WinGALLENEXTests
{
    public class PlanungTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");

        public PlanungTests()
        {
            AppSettings.AppName = "WinGALLENEX";
            AppSettings.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.SQL_Server, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
            AppData.Einstellungen = null;
            AppData.Termine = null;
        }

        public void Dispose() => _sql.Dispose();

        object Scalar(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        // what Main.TerminAdd stores for a work order dropped onto a day of an employee's timeline
        static ArbAufTermin TerminAdd(string arbAufGuid, DateTime tag)
        {
            var repo = new ArbAufTerminRepository(AppSettings.DataAccess);
            var termin = new ArbAufTermin { ArbeitsauftragGUID = arbAufGuid, DatumZeit = tag, ArbAufTerminGUID = Guid.NewGuid().ToString() };
            string err = "";
            repo.Insert(termin, ref err);
            Assert.Equal("", err);
            termin = repo.GetByArbAufTerminGUID(termin.ArbAufTerminGUID, ref err);
            Assert.Equal("", err);
            return termin;
        }

        [Fact]
        public void A_dropped_work_order_becomes_an_appointment_row_that_the_board_loads_and_a_move_keeps()
        {
            var tag = DateTime.Today.AddDays(2).AddHours(8);
            var termin = TerminAdd("AA-1", tag);
            Assert.Equal(1, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM ArbAuf_Termine WHERE ArbeitsauftragGUID = 'AA-1'")));

            // the board loads the appointments from today less the configured months on
            Assert.Contains(AppData.Termine, t => t.ArbAufTerminGUID == termin.ArbAufTerminGUID && t.DatumZeit == tag);

            // moving it to another slot (DragDropDataConverter) stores the new start on the same row
            termin.DatumZeit = tag.AddDays(1);
            string err = "";
            new ArbAufTerminRepository(AppSettings.DataAccess).Update(termin, ref err);
            Assert.Equal("", err);
            var geladen = AppDataService.GetTermine(tag.Date.AddDays(1), tag.Date.AddDays(1));
            Assert.Equal(termin.ArbAufTerminGUID, Assert.Single(geladen).ArbAufTerminGUID);
            Assert.Empty(AppDataService.GetTermine(tag.Date, tag.Date));
        }

        [Fact]
        public void The_board_loads_only_the_appointments_within_the_configured_months()
        {
            var alt = TerminAdd("AA-alt", DateTime.Today.AddMonths(-3));
            var neu = TerminAdd("AA-neu", DateTime.Today.AddDays(-14));

            // the configuration window stores only the filtered setting
            AppDataService.UpdateWinGALLENEXEinstellungen(new XAPMGlobalEinstellungen { ArbAufAlleFristMonate = 1, SymboleKarteGross = false },
                new List<string> { XAPMGlobalEinstellungen.ArbAufAlleFristMonatePropertyName });
            var einst = AppDataService.GetWinGALLENEXEinstellungen();
            Assert.Equal(1, einst.ArbAufAlleFristMonate);
            Assert.True(einst.SymboleKarteGross); // not in the filter: the default stays

            var termine = AppData.Termine.Select(t => t.ArbAufTerminGUID).ToList();
            Assert.Contains(neu.ArbAufTerminGUID, termine);
            Assert.DoesNotContain(alt.ArbAufTerminGUID, termine);
        }

        [Fact]
        public void Categories_are_configured_and_the_status_list_holds_every_processing_state()
        {
            // KonfigWnd adds a category with its colour, renames it, adds one without a colour
            var repo = new ArbAufRubrikRepository(AppSettings.DataAccess);
            string err = "";
            repo.Insert(new ArbAufRubrik { Bezeichnung = "Wartung", ArbAufRubrikGUID = "R-1", Farbe = "#FF0070C0" }, ref err);
            repo.Insert(new ArbAufRubrik { Bezeichnung = "Notdienst", ArbAufRubrikGUID = "R-2" }, ref err);
            Assert.Equal("", err);
            var wartung = repo.GetByArbAufRubrikGUID("R-1", ref err);
            wartung.Bezeichnung = "Wartung Heizung";
            repo.Update(wartung, ref err);
            Assert.Equal("", err);

            var rubriken = AppDataService.GetRubriken();
            Assert.Equal(new[] { "Wartung Heizung", "Notdienst" }, rubriken.Select(r => r.Bezeichnung).ToArray());
            // a category without colour shows red
            Assert.Equal("#FF0000", rubriken.Single(r => r.ArbAufRubrikGUID == "R-2").Farbe);

            repo.Delete(wartung.RecordNr, ref err);
            Assert.Single(AppDataService.GetRubriken());

            Assert.Equal(new[] { "ausgeführt", "berechnet", "geplant", "storniert", "unberechnet", "ungeplant" },
                AppDataService.GetBearbStatus().OrderBy(s => s, StringComparer.Ordinal).ToArray());
        }
    }
}
