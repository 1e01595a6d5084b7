extern alias WinRTFLight;
using CS.Tests.Shared;
using Xunit;
using AppSettings = WinRTFLight::AppSettings;
using DataAccess = WinRTFLight::DataAccess;

// 075 WinRTFLight: what Main does with RTF_Id=1000 (WPF does not run here): the picture notes of a project or a repair
// in Plan_RTF, loaded on start and saved on "Übernehmen", on the SQL Server stand-in.
public class BildNotizenTests : IClassFixture<BildNotizenTests.FirmaDb>
{
    public class FirmaDb : SqlServerStandIn { public FirmaDb() : base("Velvelor001=db/VelvelorFirma.sql") { } }

    private readonly FirmaDb _db;
    public BildNotizenTests(FirmaDb db) { _db = db; }

    [Fact]
    public void Notes_PerProjectAndRepair_AreSavedAndLoaded()
    {
        AppSettings.ConnectionString = _db.ConnectionString("Velvelor001");
        AppSettings.PrjRepNr = "4711";
        AppSettings.Reparatur = false;
        Assert.Equal("", DataAccess.GetDataRTFNotizenBildDoku());

        DataAccess.SetDataRTFNotizenBildDoku(@"{\rtf1 Projekt alt\par}");
        DataAccess.SetDataRTFNotizenBildDoku(@"{\rtf1 Projekt\par}");
        AppSettings.Reparatur = true;
        DataAccess.SetDataRTFNotizenBildDoku(@"{\rtf1 Reparatur\par}");

        Assert.Equal(@"{\rtf1 Reparatur\par}", DataAccess.GetDataRTFNotizenBildDoku());
        AppSettings.Reparatur = false;
        Assert.Equal(@"{\rtf1 Projekt\par}", DataAccess.GetDataRTFNotizenBildDoku());
    }
}
