extern alias WinRTF;
using System.IO;
using System.Linq;
using CS.Tests.Shared;
using Microsoft.Win32;
using WinRTF::Common.VB.Classes;
using Xunit;

// 118 WinRTF: what Main does on load and on save (WPF does not run here): the cover letters of an offer, the master
// texts and the project's own text, through DataSource on the SQL Server stand-in; the server comes from calsavex.ini
// of the Velvelor folder (registry HKLM\Software\Codex\Pfade "VelveLor").
public class TexteTests : IClassFixture<TexteTests.FirmaDb>
{
    public class FirmaDb : SqlServerStandIn { public FirmaDb() : base("Velvelor001=db/VelvelorFirma.sql") { } }

    private const string Rtf = @"{\rtf1\ansi Sehr geehrte Damen und Herren,\par}";
    private readonly FirmaDb _db;

    public TexteTests(FirmaDb db)
    {
        _db = db;
        var velvelor = Path.Combine(db.DataFolder, "velvelor");
        Directory.CreateDirectory(velvelor);
        File.WriteAllText(Path.Combine(velvelor, "calsavex.ini"),
            $"[Version]\r\nSQLServer={db.DataSource}\r\nSQLUser=sa\r\nSQLPasswort={SqlServerStandIn.Password}\r\n");
        using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
            key.SetValue("VelveLor", velvelor);
        AppSettings.DatabaseTyp = AppSettings.eDatabaseTypen.SQL;
        AppSettings.FirmenNr = "001";
        AppSettings.Quelle = AppSettings.Quelle_Projekt;
        AppSettings.Kategorie = AppSettings.Kategorie_Angebot;
        AppSettings.StartTyp = AppSettings.StartTyp_Anschreiben;
        AppSettings.PrjRepNr = "P4001";
    }

    /// <summary>The program's (Friend) DataSource, as Main calls it.</summary>
    private static object DataSource(string method, params object[] args) =>
        typeof(RTFText).Assembly.GetType("Common.VB.Classes.DataSource").GetMethod(method).Invoke(null, args);

    [Fact]
    public void MasterText_AndProjectText_AreSavedAndLoadedAgain()
    {
        using (var con = new System.Data.SqlClient.SqlConnection(_db.ConnectionString("Velvelor001")))
        {
            con.Open();
            new System.Data.SqlClient.SqlCommand("INSERT INTO Projek_Vormaske (PrjNr, HNr) VALUES ('4001', 'K1001')", con).ExecuteNonQuery();
        }

        DataSource("SetDataAnschreibenSchlusstext", new RTFText { Suchbegriff = "Standard", RTFText = Rtf }, false);
        DataSource("SetDataAnschreibenSchlusstext", new RTFText { Suchbegriff = "Dach", RTFText = Rtf.Replace("Damen", "Familie") }, true);
        var texte = (System.Collections.Generic.List<RTFText>)DataSource("GetDataSourceTexte", "ANSCHREIBEN");

        Assert.Equal(new[] { "Dach|True", "Standard|False" }, texte.Select(t => t.Suchbegriff + "|" + t.Projektspezifisch));
        Assert.Contains("Familie", texte[0].RTFText);
        Assert.Equal(Rtf, texte[1].RTFText);
        Assert.Equal("1001", AppSettings.KundeNr);
    }

    /// <summary>A picture inserted into the text is first cut down to at most 450 x 450, as Main does.</summary>
    [Fact]
    public void InsertedPicture_IsResizedWithinWidthAndHeight()
    {
        var quelle = Path.Combine(_db.DataFolder, "hoch.png");
        using (var bild = new System.Drawing.Bitmap(900, 1800)) bild.Save(quelle, System.Drawing.Imaging.ImageFormat.Png);
        var ziel = global::Common.VB.Classes.ImageHelper.ResizeImage(quelle, Path.Combine(_db.DataFolder, "klein.jpg"), 450, 450, System.Drawing.Imaging.ImageFormat.Jpeg);
        using (var klein = new System.Drawing.Bitmap(ziel)) Assert.Equal("225x450", klein.Width + "x" + klein.Height);
    }
}
