/*
 * Runs the import program's Main in-process with key=value arguments against one firm database,
 * then reads the tables back with plain SQL. Each test seeds rows with Scalar, writes an LV text
 * file with LvFile, calls Import, and checks the exit code and the resulting rows. The fixture's
 * database lives for the whole class, so the two tests keep to different project numbers.
 */
extern alias OeNormXML;
using System.Data.SqlClient;
using System.IO;
using System.Collections.Generic;
using CS.Tests.Shared;
using Xunit;

// 017 OeNormXML: Program.Main imports an LV file through the MwmOnrmXml.dll stand-in (stubs/MwmOnrmXml, plain LV
// form, libMwmOnrmXml.so beside the tests) into a project variant on the SQL Server stand-in.
public class OeNormImportTests : IClassFixture<OeNormImportTests.FirmaDb>
{
    /// <summary>
    /// One database, reached through the name Velvelor001 that ConnectionString takes below and
    /// built from the given script; xUnit creates it once and passes it to the constructor.
    /// </summary>
    public class FirmaDb : SqlServerStandIn { public FirmaDb() : base("Velvelor001=db/VelvelorFirma.sql") { } }

    private readonly FirmaDb _db;
    public OeNormImportTests(FirmaDb db) { _db = db; }

    /// <summary>
    /// Runs any statement, INSERTs included, on a fresh connection and returns the first field of
    /// the first row, so each call sees what earlier calls wrote.
    /// </summary>
    private object Scalar(string sql)
    {
        using (var con = new SqlConnection(_db.ConnectionString("Velvelor001")))
        {
            con.Open();
            return new SqlCommand(sql, con).ExecuteScalar();
        }
    }

    /// <summary>The values of the first column, joined by "|".</summary>
    private string Column(string sql)
    {
        var values = new List<string>();
        using (var con = new SqlConnection(_db.ConnectionString("Velvelor001")))
        {
            con.Open();
            using (var rd = new SqlCommand(sql, con).ExecuteReader())
                while (rd.Read()) values.Add(rd[0].ToString());
        }
        // A DBNull field becomes an empty string, so it still holds its place: values a, null, b
        // give "a||b".
        return string.Join("|", values);
    }

    private int Import(string aktion, string prjNr, string lvDatei)
    {
        // Server and credentials point Main at the same database the asserts query, and
        // VariantenNr=0 matches the Variante of the seeded positions.
        var args = new List<string> { "Aktion=" + aktion, "LVDatei=" + lvDatei, "VariantenNr=0", "FirmenNr=1", "DBType=sql",
            "SQLServer=" + _db.DataSource, "SQLUser=sa", "SQLPassword=" + SqlServerStandIn.Password };
        // A null prjNr leaves the argument out entirely, which the second test uses for the
        // missing-argument case.
        if (prjNr != null) args.Add("PrjNr=" + prjNr);
        return OeNormXML::Program.Main(args.ToArray());
    }

    /// <summary>
    /// Writes under a fixed name in the temp folder and overwrites any earlier file; only this file
    /// name is stored in GAEBIMPOFile, as the last assert of the first test shows.
    /// </summary>
    private static string LvFile(string name, string text)
    {
        var path = Path.Combine(Path.GetTempPath(), name);
        File.WriteAllText(path, text);
        return path;
    }

    [Fact]
    public void Import_ReplacesTheVariantsPositions_AndClearsTheirMeasurements()
    {
        Scalar("INSERT INTO Projek_Vormaske (PrjNr, PrjBezeichnung, AutoNr, Lohngruppe, Materialgruppe, Fremdgruppe) VALUES ('2001', 'Dach', 1, 2, 3, 4)");
        Scalar("INSERT INTO Projek_Position2 (PrjNr, Variante, Schluessel, PosArt) VALUES ('2001', 0, 'ALT1', 'L')");
        Scalar("INSERT INTO Projek_Aufmass (PrjNr, AufmassNr, Bezeichnung) VALUES ('2001', 1, 'Aufmaß 1')");
        // The measurement line refers to ALT1, so the asserts can show whether measurements of the
        // replaced positions survive.
        Scalar("INSERT INTO Projek_AufmassPositionen (PrjNr, AufmassNr, Schluessel, Zeile, Berechnung) VALUES ('2001', 1, 'ALT1', 1, '3*4')");
        // The \\n in the C# string is a literal backslash-n in the file, and it comes back as CRLF
        // in Text; 85,50 uses a decimal comma where 38.40 uses a point.
        var lv = LvFile("dach2001.onlv", "ONORM-LV;Dach\nHG;NORMAL;01;01;;;;;Dachdeckerarbeiten;\n" +
            "GRUNDTEXT;NORMAL;010101;01.01.01;;;;;Dachziegel;Ziegel liefern,\\nFarbe [TA01:[rot]]\n" +
            "FOLGEPOS;NORMAL;010101A;01.01.01A;m2;20;38.40;500;Tondachziegel;Format 20 x 40\n" +
            "POS;EVENTUAL;010102;01.01.02;Stk;4;85,50;342;Eindeckrahmen;\n");

        Assert.Equal(0, Import("IMPORT", "2001", lv));

        // Three rows in all: ALT1 is gone, HG gives G, FOLGEPOS and POS each give L, and the
        // GRUNDTEXT line adds no row of its own.
        Assert.Equal("G|L|L", Column("SELECT PosArt FROM Projek_Position2 WHERE PrjNr = '2001' ORDER BY LfdNr"));
        // 25.0 is the total 500 divided by the quantity 20, not the unit price 38.40 from the same
        // line.
        Assert.Equal(25.0, Scalar("SELECT Festpreis FROM Projek_Position2 WHERE PosNr = '01.01.01A'"));
        // The GRUNDTEXT long text comes first and the FOLGEPOS text after it, joined by CRLF; the
        // bracketed [TA01:[rot]] stays as written.
        Assert.Equal("Ziegel liefern,\r\nFarbe [TA01:[rot]]\r\nFormat 20 x 40",
            Scalar("SELECT Text FROM Projek_Position2 WHERE PosNr = '01.01.01A'"));
        Assert.Equal(6, System.Convert.ToInt32(Scalar("SELECT UnterArt FROM Projek_Position2 WHERE PosNr = '01.01.02'")));
        Assert.Equal(0, System.Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Projek_AufmassPositionen WHERE PrjNr = '2001'")));
        // The measurement header of the project goes too, not only the line that referred to ALT1.
        Assert.Equal(0, System.Convert.ToInt32(Scalar("SELECT COUNT(*) FROM Projek_Aufmass WHERE PrjNr = '2001'")));
        Assert.Equal("dach2001.onlv", Scalar("SELECT GAEBIMPOFile FROM Projek_Vormaske WHERE PrjNr = '2001'"));
    }

    [Fact]
    public void Export_MissingPrjNr_WrongFileAndUnknownProject_WriteNothing()
    {
        Scalar("INSERT INTO Projek_Vormaske (PrjNr, PrjBezeichnung) VALUES ('2002', 'Fassade')");
        Scalar("INSERT INTO Projek_Position2 (PrjNr, Variante, Schluessel, PosArt) VALUES ('2002', 0, 'ALT2', 'L')");
        var lv = LvFile("fassade.onlv", "ONORM-LV;Fassade\nPOS;NORMAL;01;01;m2;1;1;1;Putz;\n");

        // Five rejected calls: action EXPORT, no PrjNr, a file without the ONORM-LV header, the
        // unknown line kind KEINE, and a project with no Projek_Vormaske row.
        Assert.Equal(-1, Import("EXPORT", "2002", lv));
        Assert.Equal(-1, Import("IMPORT", null, lv));
        Assert.Equal(-1, Import("IMPORT", "2002", LvFile("kein.onlv", "GAEB 90\n")));
        Assert.Equal(-1, Import("IMPORT", "2002", LvFile("falsch.onlv", "ONORM-LV;x\nPOS;KEINE;01;01;m2;1;1;1;Putz;\n")));
        Assert.Equal(-1, Import("IMPORT", "9999", lv));

        // A lone ALT2 shows that none of the rejected calls removed or added positions, in 2002 or
        // in 9999.
        Assert.Equal("ALT2", Column("SELECT Schluessel FROM Projek_Position2 WHERE PrjNr IN ('2002', '9999')"));
    }
}
