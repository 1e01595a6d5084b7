// GoogleMapsBemassung (129): the data path of the measuring window (the window itself is WPF on the map control and is
// traced): the measured lines of a customer's site and the saved map picture, on the SQL Server stand-in, with the calls
// MainWindowViewModel makes. 129 is referenced under an alias: its Classes.AppSettings has another program's name.
extern alias GoogleMapsBemassung;
using Common.VB.Classes;
using CS.Tests.Shared;
using Xunit;
using BemassungsLinie = GoogleMapsBemassung::Classes.Entities.BemassungsLinie;
using BemassungsLinieRepository = GoogleMapsBemassung::Classes.Repositories.BemassungsLinieRepository;
using EnumAdressArt = GoogleMapsBemassung::EnumAdressArt;
using KundenBild = GoogleMapsBemassung::Classes.Entities.KundenBild;
using KundenBildRepository = GoogleMapsBemassung::Classes.Repositories.KundenBildRepository;
using MainWindowViewModel = GoogleMapsBemassung::ViewModels.MainWindowViewModel;
using BemassungsLinieViewModel = GoogleMapsBemassung::ViewModels.BemassungsLinieViewModel;
using PinLine = GoogleMapsBemassung::Classes.CALVOBEX.PinLine;
using BallPin = Calvobex.GoogleMap.Features.Markers.BallPin;

namespace CS.Tests.GoogleMapsBemassung
{
    public class VelvelorFirma : SqlServerStandIn
    {
        public VelvelorFirma() : base("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql") { }
    }

    public class BemassungsRepositoryTests : IClassFixture<VelvelorFirma>
    {
        readonly VelvelorFirma _sql;

        public BemassungsRepositoryTests(VelvelorFirma sql) => _sql = sql;

        DataAccess Da() => new DataAccess
        {
            DBType = DataAccess.EnumDBType.SQL, Server = _sql.DataSource, User = SqlServerStandIn.User, Password = SqlServerStandIn.Password, FirmenNr = 1
        };

        [Fact]
        public void MeasuredLines_SavedPerSite_ReadUpdatedDeleted()
        {
            var repo = new BemassungsLinieRepository(Da(), EnumAdressArt.Kunde);
            var err = "";
            repo.Insert(new BemassungsLinie
            {
                KundenNr = "10001", BaustellenNr = 2, Laenge = 12.3, Auswahl = true, StartpunktBreitengrad = 48.1, StartpunktLaengengrad = 11.5,
                StartpunktIndex = 1, EndpunktBreitengrad = 48.2, EndpunktLaengengrad = 11.6, EndpunktIndex = 2
            }, ref err);
            Assert.Equal("", err);
            // A line on site 3 of the same customer, so the read of site 2 must filter by site as
            // well as by customer.
            repo.Insert(new BemassungsLinie { KundenNr = "10001", BaustellenNr = 3, Laenge = 5 }, ref err);

            // Only the site 2 line comes back, with the coordinates, end index and selection flag
            // as inserted.
            var line = Assert.Single(repo.GetListByKundenNrBaustellenNr("10001", 2, ref err));
            Assert.Equal("", err);
            Assert.Equal(12.3, line.Laenge);
            Assert.Equal(11.6, line.EndpunktLaengengrad);
            Assert.Equal(2, line.EndpunktIndex);
            Assert.True(line.Auswahl);

            line.Laenge = 13.1;
            repo.Update(line, ref err);
            // Update writes the changed length, read back by record number.
            Assert.Equal(13.1, repo.GetByRecordNr(line.RecordNr, ref err).Laenge);

            repo.Delete(line.RecordNr, ref err);
            // Delete removes only that record: site 2 is empty while site 3 keeps its line.
            Assert.Empty(repo.GetListByKundenNrBaustellenNr("10001", 2, ref err));
            Assert.Single(repo.GetListByKundenNrBaustellenNr("10001", 3, ref err));
        }

        // As MainWindow joins it: the site's lines read on Loaded, the second click's pin line P1-P2 becomes a new
        // line, "Löschen" flags a stored one, "Übernehmen" saves the picture and the lines.
        [Fact]
        public void MeasuredLine_FromTwoPins_SavedWithThePicture()
        {
            var da = Da();
            var repo = new BemassungsLinieRepository(da, EnumAdressArt.Kunde);
            var err = "";
            // A stored line that the view model reads on load and the test then flags for
            // deletion.
            repo.Insert(new BemassungsLinie { KundenNr = "30003", BaustellenNr = 7, Laenge = 4 }, ref err);
            var vm = new MainWindowViewModel(da);
            vm.BemassungsLinienAusDBEinlesen(EnumAdressArt.Kunde, "30003", 7);
            var stored = Assert.Single(vm.Lines);

            var pins = new PinLine();
            pins.Pins.Add(new BallPin(48.1, 11.5, "", "P1"));
            pins.Pins.Add(new BallPin(48.2, 11.6, "", "P2"));
            // The new line has no coordinates of its own; its start and end are expected from pins
            // P1 and P2, as the assertions below check index 1 at 48.1 and index 2 at 11.6.
            vm.Lines.Add(new BemassungsLinieViewModel(new BemassungsLinie()) { KundenNr = "30003", BaustellenNr = 7, Laenge = 12.3, Auswahl = true, PinLine = pins });
            // Flagged only; after saving, the stored line is gone from the table and the new one
            // is the single row left.
            stored.IsDeleted = true;

            var file = @"C:\Bilder\GoogleMapsBemassungB7.jpg";
            // The view model's KundenBild then carries a record number that the repository finds
            // again by customer, site and file name.
            vm.BildInDBSpeichern(EnumAdressArt.Kunde, "30003", 7, file);
            vm.BemassungsLinienInDBSpeichern(EnumAdressArt.Kunde);

            var line = Assert.Single(repo.GetListByKundenNrBaustellenNr("30003", 7, ref err));
            Assert.Equal(12.3, line.Laenge);
            Assert.Equal(1, line.StartpunktIndex);
            Assert.Equal(48.1, line.StartpunktBreitengrad);
            Assert.Equal(2, line.EndpunktIndex);
            Assert.Equal(11.6, line.EndpunktLaengengrad);
            Assert.True(vm.KundenBild.RecordNr > 0);
            Assert.Equal(vm.KundenBild.RecordNr, new KundenBildRepository(da, EnumAdressArt.Kunde).GetByKundennrBaustellennrDateiname("30003", 7, file, ref err).RecordNr);
        }

        [Fact]
        public void Picture_FoundAgainByItsFileName()
        {
            // Interessent repository, so the picture is stored for the prospect address kind.
            var repo = new KundenBildRepository(Da(), EnumAdressArt.Interessent);
            var err = "";
            var file = @"C:\Bilder\GoogleMapsBemassungB4.jpg";
            // The date is a string and is expected back unchanged.
            repo.Insert(new KundenBild { Kundennr = "20002", Baustellennr = 4, Dateiname = file, Datum = "14.12.2026" }, ref err);
            Assert.Equal("", err);

            var bild = repo.GetByKundennrBaustellennrDateiname("20002", 4, file, ref err);
            Assert.Equal("", err);
            Assert.True(bild.RecordNr > 0);
            Assert.Equal("14.12.2026", bild.Datum);
            // Another site with the same file name finds nothing and returns null.
            Assert.Null(repo.GetByKundennrBaustellennrDateiname("20002", 5, file, ref err));
        }

        [Fact]
        public void ManualAddress_HasNoTable_ReportsTheError()
        {
            // Manuell has no table behind it; the read reports that through err instead of
            // throwing.
            var repo = new BemassungsLinieRepository(Da(), EnumAdressArt.Manuell);
            var err = "";
            repo.GetListByKundenNrBaustellenNr("1", 0, ref err);
            Assert.NotEqual("", err);
        }
    }
}
