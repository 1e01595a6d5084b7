// 006: the save path of the edit dialog (DokumentBearbeitenVM.SaveDocumentsAsync, run when DokumentBearbeitenWnd closes
// after "Speichern und schließen") for a changed, existing document: DokumentDA.SaveDokument and MoveDokument in one
// context, then SaveChanges. The view model itself is WPF (Dokumentenmanagement.Views, not loadable under Mono); these are the calls it makes.
using System.Linq;
using CS.Tests.DMS;
using Dokumentenmanagement.DB;
using Dokumentenmanagement.Utils;
using Xunit;

namespace CS.Tests.DMS
{
    /// <summary>
    /// Tests that share an xUnit collection run one after another, so this class never runs
    /// alongside the other classes in the collection named here.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class DokumentBearbeitenSpeichernTests : IClassFixture<DmsFixture>
    {
        /// <summary>
        /// One DmsFixture instance is built for the class and handed to every test in it, so
        /// documents added by one test stay visible to the next.
        /// </summary>
        readonly DmsFixture _f;
        public DokumentBearbeitenSpeichernTests(DmsFixture f) { _f = f; }

        [Fact]
        public void GeaendertesDokument_WirdGespeichertUndVerschoben()
        {
            string guid = _f.Dms.DokumentHinzufuegen(1, _f.NeueDatei("edit.txt", "Inhalt"), "I91", "alt", "", "", kundeID: "10005");
            using (var context = new DokumentenmanagementEntities())
            {
                var dok = context.Dokumente.Single(d => d.DokumentGUID == guid);
                // The document's current folder GUID is passed back into MoveDokument unchanged,
                // so the category given as hkGUID is the only placement that differs from the
                // stored one.
                string verzeichnisGUID = context.VerzeichnisseDokumente.Single(v => v.DokumentGUID == guid).VerzeichnisGUID;
                string hkGUID = context.Hauptkategorien.Single(h => h.CodexID == "I90").HauptkategorieGUID;
                dok.Bezeichnung = "neu";
                dok.Schlagworte = "geprüft";
                DokumentDA.SaveDokument(context, dok, "tester", false, false, "");
                DokumentDA.MoveDokument(context, guid, verzeichnisGUID, 1, "K10005", null, hkGUID, null, null);
                // SaveChanges follows both calls, as in the dialog, so the edited fields and the
                // move go through the same context.
                context.SaveChanges();
            }
            // The search uses the address key K10005, the key passed to MoveDokument, and expects
            // exactly one match for the GUID.
            var gespeichert = _f.Dms.GetDokumente(new Dokumentenmanagement.API.DokumentSuchFilter { AdresseKeySuchen = true, AdresseKey = "K10005" }, false, false).Single(d => d.DokumentGUID == guid);
            Assert.Equal(("neu", "geprüft", "I90"), (gespeichert.Bezeichnung, gespeichert.Schlagworte, gespeichert.KategorieCodexID));
            Assert.Equal("Inhalt", System.IO.File.ReadAllText(_f.Dms.GetDokumentDatei(guid)));
        }

        class Basis { public string Name { get; set; } }
        class Abgeleitet : Basis { public int Nr { get; set; } }

        [Fact]
        public void Mapper_OhneDeclaredOnly_KopiertAuchGeerbteEigenschaften()
        {
            var ziel = new Abgeleitet();
            // The flags lack DeclaredOnly, so the public properties of Abgeleitet include Name,
            // inherited from Basis, as well as its own Nr.
            Mapper.Map(new Abgeleitet { Name = "A", Nr = 1 }, ziel, System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public);
            Assert.Equal(("A", 1), (ziel.Name, ziel.Nr));
        }
    }
}
