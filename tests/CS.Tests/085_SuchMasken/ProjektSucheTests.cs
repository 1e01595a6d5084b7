// SuchMasken (085): the projects the project search lists (ProjektRepository.GetList, loaded by
// ProjektReparaturSucheViewModel), joined from Projek_Vormaske, Vormaske2, Projektergebnis and Aufgaben on the SQL stand-in.
using System.Data.SqlClient;
using System.Linq;
using Common.VB.Classes;
using CS.Tests.Shared;
using SuchMasken.Classes;
using Xunit;

namespace CS.Tests.SuchMaskenTests
{
    public class ProjektSucheTests
    {
        [Fact]
        public void Project_search_lists_projects_with_their_contact_results_and_notes()
        {
            using (var sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql"))
            {
                using (var con = new SqlConnection(sql.ConnectionString("Velvelor001")))
                {
                    con.Open();
                    // Project 1001 gets a row in each joined table, while 1002 exists only in
                    // Projek_Vormaske, so the list must also include projects without joined rows.
                    foreach (var cmd in new[] {
                        "INSERT INTO Projek_Vormaske (PrjNr, PrjSuchbegriff, HName1, AktVariante, RechnungsNr) VALUES ('1001', 'Dach Meier', 'Meier', 2, 'R77')",
                        "INSERT INTO Projek_Vormaske (PrjNr, PrjSuchbegriff) VALUES ('1002', 'Fassade Kurz')",
                        "INSERT INTO Projek_Vormaske2 (PrjNr2, HEMail) VALUES ('1001', 'meier@example.org')",
                        "INSERT INTO Projek_Projektergebnis (PrjNr, Soll_KostenGesamt, Ist_KostenGesamt) VALUES ('1001', 5000, 4200)",
                        "INSERT INTO Projek_Aufgaben (PrjNr, Notizen) VALUES ('1001', 'Gerüst bestellen')" })
                        new SqlCommand(cmd, con).ExecuteNonQuery();
                }
                // The repository connects through DataAccess with the server and credentials of
                // the SqlServerStandIn and firm number 1, and is expected to find the rows
                // inserted into Velvelor001.
                var da = new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1 };

                string err = null;
                // Errors come back through the ref parameter; an empty string means the query
                // succeeded.
                var projekte = new ProjektRepository(da).GetList(ref err);

                Assert.Equal("", err);
                // The returned order is not checked; the numbers are sorted before the comparison.
                Assert.Equal(new[] { "1001", "1002" }, projekte.Select(p => p.PrjNr).OrderBy(n => n));
                var meier = projekte.Single(p => p.PrjNr == "1001");
                Assert.Equal(2, meier.AktVariante);
                Assert.Equal("R77", meier.RechnungsNr);
                Assert.Equal("meier@example.org", meier.HEMail);
                Assert.Equal(4200, meier.Ist_KostenGesamt);
                Assert.Equal("Gerüst bestellen", meier.Notizen);
                // For a project with no result row, the cost total reads as 0 rather than failing.
                Assert.Equal(0, projekte.Single(p => p.PrjNr == "1002").Soll_KostenGesamt);
            }
        }
    }
}
