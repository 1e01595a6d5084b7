// WinControl (021): the bookings as its windows make them (GerätEdit, Auslagern/AuslagernMulti, ScanList check-in),
// through ProjektData with the settings Application.GetAppSettings sets (AppName, DataAccess of company 1), on the SQL
// Server stand-in. 021 is referenced under an alias: its classes stand in the global namespace.
extern alias WinControl;
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Common.VB.Classes;
using CS.Tests.Shared;
using Xunit;
using WinControl::Classes;
using WinControl::DataObjects;

namespace CS.Tests.WinControlTests
{
    public class GeraeteverwaltungTests : IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql");
        // the device picture on the server (GerätEdit stores one per device; the list maps its drive to the server's)
        static readonly string s_bild = System.IO.Path.GetTempFileName();

        public GeraeteverwaltungTests()
        {
            ApplicationWinControl.AppName = "WinControl";
            ApplicationWinControl.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.MSSQLDB, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
            ApplicationWinControl.VelvelorPathServer = System.IO.Path.GetDirectoryName(s_bild);
            // the project and the employee the devices go to
            Execute("INSERT INTO Projek_Vormaske (PrjNr, PrjSuchbegriff, PrjEDatum) VALUES ('1001', 'Neubau Meier', GETDATE())");
            Execute("INSERT INTO SMitarb_Stammdaten (RecordNr, Nummer, Name1) VALUES (1, '104', 'Huber')");
        }

        public void Dispose() => _sql.Dispose();

        void Execute(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); cmd.ExecuteNonQuery(); }
        }

        object Scalar(string sql)
        {
            using (var con = new SqlConnection(_sql.ConnectionString("Velvelor001")))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        static Gerät NeuesGerät(int nummer, string bezeichnung) =>
            new Gerät { Nummer = nummer, Bezeichnung = bezeichnung, Anschaffungsdatum = new DateTime(2024, 3, 1), GarantieEnde = new DateTime(2026, 3, 1), BildPfad = s_bild };

        [Fact]
        public void Devices_checked_out_singly_come_back_in_together_with_their_notes()
        {
            Assert.True(ProjektData.SetDataGerätStamm(new List<Gerät> { NeuesGerät(7, "Rüttelplatte"), NeuesGerät(8, "Bohrhammer") }, false));
            ProjektData.Projekte = ProjektData.GetDataProjekte();
            ProjektData.Geräte = ProjektData.GetDataFahrzeugeMaschinen(false);
            var platte = ProjektData.Geräte.Single(g => g.Nummer == 7);
            Assert.Equal(6000, platte.FM_Index);
            Assert.Equal(6001, ProjektData.Geräte.Single(g => g.Nummer == 8).FM_Index);

            // Auslagern: one booking per device (employee 104, project 1001); the note goes onto the device
            foreach (var g in ProjektData.Geräte)
                Assert.True(ProjektData.SetDataGeräteVerwaltungOut(new List<GeräteVerwaltung> { new GeräteVerwaltung {
                    GUID = Guid.NewGuid().ToString(), FM_Index = g.FM_Index, Nummer = "104", CheckOut = DateTime.Now,
                    PrjNr = "1001", Reparatur = false, Sperre = false, Notizen = "Baustelle " + g.Nummer } }));
            ProjektData.GeräteVerwaltung = ProjektData.GetDataGeräteVerwaltung();
            ProjektData.SetStatusGerätCheckInOut();
            Assert.False(platte.Lager);
            Assert.Equal("1001", platte.PrjNr);
            Assert.Equal("1001\r\nNeubau Meier", platte.PrjNrSB);
            Assert.Equal("Huber", platte.Mitarbeiter);
            Assert.Equal(2, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_GeräteVerwaltung WHERE CheckIn IS NULL")));
            Assert.EndsWith("Baustelle 7", (string)Scalar("SELECT Notizen FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index = 6000"));

            // Einlagern of both at once, with a note for the first
            ProjektData.Geräte = ProjektData.GetDataFahrzeugeMaschinen(false);
            Assert.True(ProjektData.SetDataGeräteVerwaltungIn(new List<int> { 6000, 6001 }, new List<string> { "Griff lose", "" }));
            Assert.Equal(0, Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Plan_GeräteVerwaltung WHERE CheckIn IS NULL")));
            var notizen = (string)Scalar("SELECT Notizen FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index = 6000");
            Assert.Contains("Griff lose\r\n", notizen);
            Assert.EndsWith("Baustelle 7", notizen);

            ProjektData.GeräteVerwaltung = ProjektData.GetDataGeräteVerwaltung();
            ProjektData.Geräte = ProjektData.GetDataFahrzeugeMaschinen(false);
            ProjektData.SetStatusGerätCheckInOut();
            Assert.True(ProjektData.Geräte.All(g => g.Lager));
        }
    }
}

namespace CS.Tests.WinControlTests
{
    public class DemodatenTests
    {
        /// <summary>The demo data shipped beside the program, read as DemoData.Import reads it (all ten fields a device).</summary>
        [Fact]
        public void Shipped_demo_data_reads_as_demo_devices()
        {
            var geräte = new List<Gerät>();
            string fehler = "";
            Assert.True(XML.ReadXMLDemoData(System.IO.Path.Combine(SqlServerStandIn.RepoRoot, "021_Common/src/Demodaten/Demodaten.xml"), ref geräte, ref fehler), fehler);
            Assert.Equal(3, geräte.Count);
            Assert.All(geräte, g => Assert.StartsWith("D0", g.TomTomID));
            Assert.True(geräte.Single(g => g.TomTomID == "D003").Defekt);
        }
    }
}
