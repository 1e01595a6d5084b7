extern alias WinCADImporter;
using System.Collections.Generic;
using System.Data.SqlClient;
using CS.Tests.Shared;
using WinCADImporter::Classes;
using WinCADImporter::Classes.ViewModels;
using Xunit;

// 014 WinCADImporter: what MainWindow does on a drop and on "Übernehmen" (WPF does not run here): the view model
// loads the project's positions, the dropped WinCAD 3D XML is read onto the ticked positions and saved.
public class WinCADAufmassImportTests : IClassFixture<WinCADAufmassImportTests.FirmaDb>
{
    public class FirmaDb : SqlServerStandIn { public FirmaDb() : base("Velvelor001=db/VelvelorFirma.sql") { } }

    private const string Xml = "<?xml version=\"1.0\" encoding=\"iso-8859-1\"?>\n<sds_aufmass>" +
        "<kante name=\"Traufe\" formel=\"12,50\" menge=\"12,50\" typfaktor=\"1\" />" +
        "<flaeche name=\"Dach Süd\" typfaktor=\"1\"><kanten><kante name=\"Feld 1\" formel=\"10*4,5\" menge=\"45,00\" />" +
        "<kante name=\"Feld 2\" formel=\"2*1.000,5\" menge=\"2.001,00\" /></kanten></flaeche></sds_aufmass>";

    private readonly FirmaDb _db;
    public WinCADAufmassImportTests(FirmaDb db) { _db = db; }

    /// <summary>
    /// Serves for inserts as well as queries: a statement with no result set reads no rows and
    /// gives an empty list, and a NULL cell joins as an empty string.
    /// </summary>
    private List<string> Rows(string sql)
    {
        var rows = new List<string>();
        using (var con = new SqlConnection(_db.ConnectionString("Velvelor001")))
        {
            con.Open();
            using (var rd = new SqlCommand(sql, con).ExecuteReader())
                while (rd.Read())
                {
                    var cells = new object[rd.FieldCount];
                    rd.GetValues(cells);
                    rows.Add(string.Join(";", cells));
                }
        }
        return rows;
    }

    private Common.Classes.DataAccess Db() => new Common.Classes.DataAccess
    {
        DBType = Common.Classes.DataAccess.EnumDBType.SQL, Server = _db.DataSource, User = "sa",
        Password = SqlServerStandIn.Password, FirmenNr = 1
    };

    [Fact]
    public void DroppedMeasurements_OnTickedPositions_AreSavedAsAufmassRows()
    {
        Rows("INSERT INTO Projek_Position2 (RecordNr, PrjNr, Variante, LfdNr, PosArt, PosNr, Schluessel, SollMenge) VALUES (301, '3001', 0, 1, 'L', '01', 'S1', 10)");
        Rows("INSERT INTO Projek_Position2 (RecordNr, PrjNr, Variante, LfdNr, PosArt, PosNr, Schluessel, SollMenge) VALUES (302, '3001', 0, 2, 'L', '02', 'S2', 10)");
        var da = Db();
        var vm = new MainWindowViewModel();
        vm.Init(da, "3001", "Planer", true, 2, 0, "Projek");
        Assert.Equal(2, vm.ProjektPositionen.Count);
        vm.ProjektPositionen[0].IstSelektiert = true;

        Assert.True(WinCAD3DAufmass.CheckDragAndDropXMLTextFormat(Xml));
        var aufmasse = WinCAD3DAufmass.ReadAufmasseFromDragAndDropXMLText(Xml);
        // Edges inside a flaeche are named by the area name, a comma and the edge name; a
        // top-level edge keeps its own name.
        Assert.Equal(new[] { "Traufe", "Dach Süd, Feld 1", "Dach Süd, Feld 2" }, aufmasse.ConvertAll(a => a.Name));
        // The German number 2.001,00 reads as 2001: the dot separates thousands and the comma the
        // decimals.
        Assert.Equal(2001.0, aufmasse[2].GetMenge());
        vm.AddWinCAD3DAufmasse(aufmasse);
        vm.InsertAufmassPositionenToDB(da);

        Assert.Equal(new[] { "3001;1;Aufmaß 1" }, Rows("SELECT PrjNr, AufmassNr, Bezeichnung FROM Projek_Aufmass"));
        Assert.Equal(new[] { "S1;1;1;Planer", "S1;1;2;Planer", "S1;1;3;Planer" },
            Rows("SELECT Schluessel, AufmassNr, Zeile, Benutzer FROM Projek_AufmassPositionen WHERE PrjNr = '3001' ORDER BY Zeile"));
        // Only the ticked position S1 gets an actual quantity, the sum of the three measurements:
        // 12.5 + 45 + 2001 = 2058.5; S2 stays NULL and so shows empty.
        Assert.Equal(new[] { "S1;2058.5", "S2;" }, Rows("SELECT Schluessel, IstMenge FROM Projek_Position2 WHERE PrjNr = '3001' ORDER BY LfdNr"));
    }

    [Fact]
    public void OtherText_IsNoDrop_AndABadNumberDropsOnlyItsNode()
    {
        // The same XML with a carriage return before the line feed after the declaration is not
        // taken as a drop.
        Assert.False(WinCAD3DAufmass.CheckDragAndDropXMLTextFormat(Xml.Replace("?>\n", "?>\r\n")));
        Assert.False(WinCAD3DAufmass.CheckDragAndDropXMLTextFormat("Traufe 12,50"));
        // The unreadable quantity removes only the top-level edge; both fields of the area are
        // still read.
        var aufmasse = WinCAD3DAufmass.ReadAufmasseFromDragAndDropXMLText(Xml.Replace("menge=\"12,50\"", "menge=\"zwölf\""));
        Assert.Equal(new[] { "Dach Süd, Feld 1", "Dach Süd, Feld 2" }, aufmasse.ConvertAll(a => a.Name));
    }
}
