// WinArchivDMS Reorganisation (147): the DMS calls behind its buttons, as MainWindow joins them: the DMS settings through
// DataService.GetDMSEinst, the DMS from DokumentenmanagementFactory with Init, then DMSService reads the documents
// (stored in the DB / on the file system / PDFs without OCR) and saves each one again. 147 is referenced under an alias
// (its Classes.AppSettings). The WPF window itself does not run here.
extern alias WinArchivDMSReorg;
using System.Linq;
using Common.VB.Classes;
using Common.VB.Data.Entities;
using Common.VB.Data.Repositories;
using CS.Tests.DMS;
using Dokumentenmanagement.API;
using Xunit;
using Reorg = WinArchivDMSReorg::Classes;

namespace CS.Tests.WinArchivDMSReorg
{
    /// <summary>
    /// The collection attribute keeps these tests from running in parallel with the other test
    /// classes in the same collection. The DmsFixture is created once for the class and shared by
    /// all three tests.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class WinArchivDMSReorgTests : IClassFixture<DmsFixture>
    {
        /// <summary>
        /// The fixture's DMS and database outlive each test, so documents added earlier stay. The
        /// assertions therefore look up one GUID with Contains instead of comparing whole lists.
        /// </summary>
        readonly DmsFixture _f;
        public WinArchivDMSReorgTests(DmsFixture f) { _f = f; }

        /// <summary>
        /// A new DataAccess is built on each read, pointing at the fixture's SQL server with firm
        /// 1. DataService and the settings repository are created from it.
        /// </summary>
        DataAccess DA => new DataAccess { DBType = DataAccess.EnumDBType.SQL, Server = _f.Sql.DataSource, User = CS.Tests.Shared.SqlServerStandIn.User, Password = CS.Tests.Shared.SqlServerStandIn.Password, FirmenNr = 1 };

        [Fact]
        public void DbNachDateisystem_SpeichertJedesDokumentNeu()
        {
            var dms = _f.Dms;
            // With DB storage on, the added document's content goes into the database, which makes
            // it a candidate for the DB-stored listing.
            dms.SharedDokuInDBSpeichern = true;
            string guid = dms.DokumentHinzufuegen(1, _f.NeueDatei("reorg.txt", "im DB-Feld"), "I91", "Reorg", "", "", kundeID: "10077");
            Assert.Equal("", dms.LastError);
            // the button's check: DB storage switched off in the settings (none stored: the defaults)
            string err = "";
            // No settings row is stored under 999, so the default settings come back, with both
            // flags false. That matches the button's rule that documents leave the database only
            // when DB storage is off.
            var einst = new Reorg.DataService(DA).GetDMSEinst(999, ref err);
            Assert.Equal("", err);
            Assert.False(einst.DokuInDBSpeichern || einst.BilderInDBSpeichern);
            // Re-saving stores each document the way the DMS's current flag says, so the flag is
            // cleared before saving again.
            dms.SharedDokuInDBSpeichern = false;

            var service = new Reorg.DMSService(dms);
            var inDb = service.InDBGespeicherteDokumenteEinlesenAsync(1, false, false).Result;
            Assert.Contains(inDb, d => d.DokumentGUID == guid);
            var progress = new ProgressViewModel();
            // The async calls are awaited synchronously with Wait and Result, because the test
            // itself is synchronous.
            service.DokumenteNeuAbspeichernAsync(inDb, progress).Wait();

            // Progress advances one step per document, so after saving N listed documents
            // CurrentStep is N.
            Assert.Equal(inDb.Count, progress.CurrentStep);
            // After the re-save the document moves from the DB listing to the file-system listing.
            // Its file holds the original text, which shows the content was carried over.
            Assert.DoesNotContain(service.InDBGespeicherteDokumenteEinlesenAsync(1, false, false).Result, d => d.DokumentGUID == guid);
            Assert.Contains(service.AufDateiSysGespeicherteDokumenteEinlesenAsync(1, false, false).Result, d => d.DokumentGUID == guid);
            Assert.Equal("im DB-Feld", System.IO.File.ReadAllText(dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void DateisystemNachDb_VerschiebtDieDateienInDieDatenbank()
        {
            var dms = _f.Dms;
            dms.SharedDokuInDBSpeichern = false;
            string guid = dms.DokumentHinzufuegen(1, _f.NeueDatei("akte.txt", "im Ordner"), "I91", "Akte", "", "", kundeID: "10079");
            // The stored file path is read straight from the Dokumente table, so the test can
            // later check that the file is gone.
            string datei = (string)_f.Scalar("Dokumentenmanagement", "SELECT FilenameMitPfad FROM Dokumente WHERE DokumentGUID = @p0", guid);
            Assert.True(System.IO.File.Exists(datei));
            // DB storage of documents and pictures switched on in the WinArchivDMS settings
            string err = "";
            var repo = new XWinArchivDMSGlobalEinstellungenRepository(DA);
            // Writes both DB-storage flags for 999. The finally block overwrites them with a
            // default entity, so later tests read the defaults again.
            repo.Update(new XWinArchivDMSGlobalEinstellungen { DokuInDBSpeichern = true, BilderInDBSpeichern = true }, 999, ref err);
            try
            {
                var einst = new Reorg.DataService(DA).GetDMSEinst(999, ref err);
                Assert.True(einst.DokuInDBSpeichern && einst.BilderInDBSpeichern);
                // DMSServiceErzeugen: a new DMS whose Init reads those settings
                var neu = DokumentenmanagementFactory.Create();
                neu.Init(DA.Server, DA.User, DA.Password, "Reorg: Dateisystem --> DB", 0, "WinArchivDMS Reorganisation");
                Assert.Equal("", neu.LastError);
                var service = new Reorg.DMSService(neu);
                var aufDateiSys = service.AufDateiSysGespeicherteDokumenteEinlesenAsync(1, false, false).Result;
                Assert.Contains(aufDateiSys, d => d.DokumentGUID == guid);
                var progress = new ProgressViewModel();
                // Each file-system document is saved again through the new DMS. The move is
                // confirmed below: the file is deleted and its bytes are found in DokumentContent.
                service.DokumenteNeuAbspeichernAsync(aufDateiSys, progress).Wait();

                Assert.Equal(aufDateiSys.Count, progress.CurrentStep);
                Assert.False(System.IO.File.Exists(datei));
                Assert.Contains(service.InDBGespeicherteDokumenteEinlesenAsync(1, false, false).Result, d => d.DokumentGUID == guid);
                // The content column holds the raw bytes, which decode as UTF-8 back to the
                // original text.
                Assert.Equal("im Ordner", System.Text.Encoding.UTF8.GetString((byte[])_f.Scalar("Dokumentenmanagement", "SELECT Content FROM DokumentContent WHERE DokumentGUID = @p0", guid)));
            }
            finally
            {
                repo.Update(new XWinArchivDMSGlobalEinstellungen(), 999, ref err);
                // The fixture's DMS is shared, so both of its shared storage flags are set back to
                // false for the tests that follow.
                dms.SharedDokuInDBSpeichern = dms.SharedBilderInDBSpeichern = false;
            }
        }

        [Fact]
        public void Ocr_PdfOhneTexterkennung_WirdNeuGespeichert()
        {
            var dms = _f.Dms;
            // With OCR off, the PDF is stored without text recognition, which puts it into the
            // PDF-without-OCR listing.
            dms.SharedOCRTextErkennung = false;
            string pdf = dms.DokumentHinzufuegen(1, _f.NeueDatei("scan.pdf", "%PDF-1.4"), "I91", "Scan", "", "", kundeID: "10078");
            var service = new Reorg.DMSService(dms);
            var ohneOcr = service.PdfDokumenteOhneOcrTextErkennungEinlesenAsync(1, false, false).Result;
            Assert.Contains(ohneOcr, d => d.DokumentGUID == pdf);
            // The listing is filtered by firm: firm 2 has no such PDF.
            Assert.Empty(service.PdfDokumenteOhneOcrTextErkennungEinlesenAsync(2, false, false).Result);

            // as DMSServiceErzeugen("Reorg: ORC-Texterkennung", True): saved again with OCR (no text found here: marked as tried)
            dms.SharedOCRTextErkennung = true;
            // The content is only a PDF header, so OCR finds no text. The document still leaves
            // the listing, because saving marks it as tried.
            service.DokumenteNeuAbspeichernAsync(ohneOcr, new ProgressViewModel()).Wait();
            Assert.DoesNotContain(service.PdfDokumenteOhneOcrTextErkennungEinlesenAsync(1, false, false).Result, d => d.DokumentGUID == pdf);
        }
    }
}
