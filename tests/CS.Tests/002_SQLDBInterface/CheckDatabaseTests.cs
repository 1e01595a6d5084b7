// SQLDBInterface (002): the schema check as WinControl (021) runs it at its start (Main.CheckConnection: the connection
// string of ApplicationWinControl, then CheckDatabase), on the SQL Server stand-in against a company database of an older
// release: a table and a column missing, a customer number column still 7 long, a table that is a view over another
// company's database.
extern alias WinControl;
using System.Data.SqlClient;
using Common.VB.Classes;
using CS.Tests.Shared;
using SQL_DB_Interface;
using Xunit;
using WinControl::Classes;

namespace CS.Tests.SQLDBInterfaceTests
{
    public class CheckDatabaseTests : System.IDisposable
    {
        readonly SqlServerStandIn _sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql", "Velvelor002=db/VelvelorFirma.sql");

        public CheckDatabaseTests()
        {
            ApplicationWinControl.AppName = "WinControl";
            ApplicationWinControl.DataAccess = new DataAccess
            {
                DBType = DataAccess.EnumDBType.MSSQLDB, Server = _sql.DataSource,
                User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
            };
        }

        public void Dispose() => _sql.Dispose();

        object Scalar(string sql, string db = "Velvelor001")
        {
            using (var con = new SqlConnection(_sql.ConnectionString(db)))
            using (var cmd = new SqlCommand(sql, con)) { con.Open(); return cmd.ExecuteScalar(); }
        }

        static bool CheckConnection(out string errMelung)
        {
            errMelung = "";
            SQLDBInterface.ConnectionString = ApplicationWinControl.ConnectionString_SQLClient;
            return SQLDBInterface.CheckDatabase(ref errMelung);
        }

        [Fact]
        public void CheckDatabase_CreatesTheMissingTableAndColumn_RefreshesTheView_AndASecondCallChangesNothing()
        {
            Scalar("DROP TABLE Plan_RTF");
            Scalar("INSERT INTO Plan_Fahrzeuge_Maschinen (FM_Index, Bezeichnung, Anzeigen) VALUES (5000, 'Pritsche', 1)");
            Scalar("ALTER TABLE Plan_Fahrzeuge_Maschinen DROP COLUMN Nummer");
            Scalar("ALTER TABLE Plan_BZP_Projekte ALTER COLUMN KundenNr varchar(7)");
            Scalar("INSERT INTO Plan_BZP_Projekte (PrjNr, PrjBezeichnung, Suchbegriff, KundenNr, Aktiviert, Reparatur) VALUES ('1001', 'Neubau Meier', 'MEIER', '10001', 1, 0)");
            Scalar("DROP TABLE Plan_Kolonne");
            Scalar("INSERT INTO Plan_Kolonne (KO_Index, Bezeichnung, Kurzbezeichnung, Farbe) VALUES (1, 'Kolonne Huber', 'KH', 'Rot')", "Velvelor002");
            Scalar("CREATE VIEW Plan_Kolonne AS SELECT KO_Index, Bezeichnung, Kurzbezeichnung FROM Velvelor002.dbo.Plan_Kolonne");

            // the view is refreshed; the program asks for a restart, as it does once a view had to change
            Assert.False(CheckConnection(out var errMelung));
            Assert.Contains("Views", errMelung);
            Assert.Equal("Rot", Scalar("SELECT Farbe FROM Plan_Kolonne"));
            Assert.Equal(0L, System.Convert.ToInt64(Scalar("SELECT COUNT(*) FROM Plan_RTF")));
            // the restart: now the table and column are checked and created, the vehicle numbered, the customer number widened
            Assert.True(CheckConnection(out errMelung), errMelung);
            Assert.Equal(0L, System.Convert.ToInt64(Scalar("SELECT Nummer FROM Plan_Fahrzeuge_Maschinen WHERE FM_Index = 5000")));
            Assert.Equal("K10001", Scalar("SELECT KundenNr FROM Plan_BZP_Projekte WHERE PrjNr = '1001'"));

            Assert.True(CheckConnection(out errMelung), errMelung);
            Assert.Equal("K10001", Scalar("SELECT KundenNr FROM Plan_BZP_Projekte WHERE PrjNr = '1001'"));
            Assert.False(SQLDBInterface.HasError);
        }

        [Fact]
        public void CheckDatabase_RefreshesAViewWrittenInLowerCase()
        {
            Scalar("DROP TABLE Plan_Kolonne");
            Scalar("INSERT INTO Plan_Kolonne (KO_Index, Bezeichnung, Kurzbezeichnung, Farbe) VALUES (1, 'Kolonne Huber', 'KH', 'Rot')", "Velvelor002");
            Scalar("create view Plan_Kolonne as select KO_Index, Bezeichnung, Kurzbezeichnung from Velvelor002.dbo.Plan_Kolonne");

            Assert.False(CheckConnection(out _));
            Assert.Equal("Rot", Scalar("SELECT Farbe FROM Plan_Kolonne"));
        }
    }
}
