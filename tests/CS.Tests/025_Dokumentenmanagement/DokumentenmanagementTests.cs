// Jobs of the document management system through the API as its callers use it (DokumentenmanagementFactory.Create,
// Init, then the calls), against the SQL Server and DokManServicesNET stand-ins; results read back in the database,
// the document files and the web stand-in.
using System;
using System.IO;
using System.Linq;
using Dokumentenmanagement.API;
using Xunit;

namespace CS.Tests.DMS
{
    // The DMS keeps its state process-wide: the classes that start it (here and 128's host) run one after the other.
    [Collection("Outlook stand-in")]
    public class DokumentenmanagementTests : IClassFixture<DmsFixture>
    {
        readonly DmsFixture _f;
        readonly IDokumentenmanagement _dms;

        /// <summary>
        /// All tests share one fixture and one DMS instance, so documents filed by earlier tests
        /// remain. Each test therefore works only with the GUIDs it created itself.
        /// </summary>
        public DokumentenmanagementTests(DmsFixture f) { _f = f; _dms = f.Dms; }

        /// <summary>
        /// Files under firm 1, order P1000 and customer 10001, which is stored as AdresseKey
        /// K10001. A failure shows up in LastError, so it is checked straight after the call.
        /// </summary>
        string Ablegen(string name, string inhalt, string kundeID = "10001", string kategorie = "I91")
        {
            string guid = _dms.DokumentHinzufuegen(1, _f.NeueDatei(name, inhalt), kategorie, "Dok " + name, "stichwort", "", auftragKey: "P1000", kundeID: kundeID);
            Assert.True(_dms.LastError == "", _dms.LastError);
            return guid;
        }

        [Fact]
        public void Init_LaedtKundenNrUndWebServiceAusDerDatenbank()
        {
            // Create returns the implementation class from the API assembly.
            Assert.Equal("Dokumentenmanagement.API.Impl.DokumentenmanagementImpl", _dms.GetType().FullName);
            Assert.Equal(DmsFixture.KundenNr, _dms.SharedCodexKundenNr);
            Assert.Equal(_f.Web, _dms.SharedDokuAppWebServiceBaseUrl);
            Assert.Equal("DmsTests", _dms.SharedAppName);
        }

        [Fact]
        public void Kategorien_HauptUndUnterkategorieAnlegen()
        {
            // Saving I95 under I90 returns the new subcategory's GUID.
            string guid = _dms.UnterkategorieSpeichern("I90", "I95", "Gutschriften", "", false, false);
            Assert.Equal("", _dms.LastError);
            Assert.Equal(guid, _f.Scalar("Dokumentenmanagement", "SELECT UnterkategorieGUID FROM Unterkategorien WHERE CodexID = 'I95'"));
            // The subcategory row refers to its main category by GUID.
            Assert.Equal(_dms.GetKategorie("I90").KategorieGUID, _f.Scalar("Dokumentenmanagement", "SELECT HauptkategorieGUID FROM Unterkategorien WHERE CodexID = 'I95'"));
            Assert.Contains(_dms.GetAlleKategorien(), k => k.KategorieID == "I95" && k.ElternKategorieID == "I90");
        }

        [Fact]
        public void Ablegen_FindenPerFilterUndSql_DateiHolen()
        {
            string guid = Ablegen("rechnung1.txt", "Rechnung 1 ueber 100 EUR");
            // Filing creates exactly one folder link for the document.
            Assert.Equal(1L, Convert.ToInt64(_f.Scalar("Dokumentenmanagement", "SELECT COUNT(*) FROM VerzeichnisseDokumente WHERE DokumentGUID = @p0", guid)));

            // Each criterion applies only when its matching Suchen flag is set.
            var filter = new DokumentSuchFilter { AdresseKey = "K10001", AdresseKeySuchen = true, KategorieCodexID = "I91", KategorieCodexIDSuchen = true, DokumentGUID = guid, DokumentGUIDSuchen = true };
            // The single hit must carry the values Ablegen filed.
            var dok = Assert.Single(_dms.GetDokumente(filter, false, true));
            Assert.Equal(("K10001", "P1000", "I91", 1), (dok.AdresseKey, dok.AuftragKey, dok.KategorieCodexID, dok.FirmenNr));

            // The GUID is passed as the value for {0}; d is the document alias used in the clause.
            Assert.Single(_dms.GetDokumenteBySQL("d.DokumentGUID = {0}", false, false, guid));
            Assert.Equal("Rechnung 1 ueber 100 EUR", File.ReadAllText(_dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void GetDokumenteBySQL_UmgekehrterFilterLiefertDieAnderen()
        {
            string a = Ablegen("a.txt", "A"), b = Ablegen("b.txt", "B");
            // Documents from other tests may also appear, so the test checks only that a is
            // excluded and b is included.
            var ohneA = _dms.GetDokumenteBySQL("NOT (d.DokumentGUID = {0})", false, false, a).Select(d => d.DokumentGUID).ToList();
            Assert.DoesNotContain(a, ohneA);
            Assert.Contains(b, ohneA);
        }

        [Fact]
        public void ComSchicht_LiefertDieDokumenteDerApi()
        {
            string guid = Ablegen("com.txt", "COM");
            // The COM layer has its own class, its own filter type and its own list.
            var com = new Dokumentenmanagement.Interop.DokumentenmanagementInterop();
            var liste = com.GetDokumente(new Dokumentenmanagement.Interop.DokumentSuchFilter { DokumentGUID = guid, DokumentGUIDSuchen = true }, false, false);
            Assert.Equal("", com.LastError);
            Assert.Equal(1, liste.Count);
            // The only entry is at index 0.
            var dok = liste.get_Item(0);
            Assert.Equal(("K10001", "P1000", "I91"), (dok.AdresseKey, dok.AuftragKey, dok.KategorieCodexID));
            // Only the date part is compared, because the creation time includes the clock.
            Assert.Equal(DateTime.Today, dok.ErstelltAm.Date);
        }

        [Fact]
        public void Kopieren_Verschieben_Loeschen()
        {
            string guid = Ablegen("vertrag.txt", "Vertrag");
            // Copies to K10002 in I91. A null result means failure, with the reason in LastError.
            var kopie = _dms.DokumentKopieren(guid, 1, "K10002", "", "I91", "");
            Assert.True(kopie != null, _dms.LastError);
            Assert.NotEqual(guid, kopie.DokumentGUID);
            // The copy gets its own GUID and its own file with the same content.
            Assert.Equal("Vertrag", File.ReadAllText(_dms.GetDokumentDatei(kopie.DokumentGUID)));

            // Moving needs the copy's folder GUID as the source; afterwards the copy has address
            // K10003 and category I90.
            var verschoben = _dms.DokumentVerschieben(kopie.DokumentGUID, kopie.VerzeichnisGUID, 1, "K10003", "", "I90", "");
            Assert.True(verschoben != null, _dms.LastError);
            Assert.Equal(("K10003", "I90"), (verschoben.AdresseKey, verschoben.KategorieCodexID));
            // The address is checked on the folder the document is linked to.
            Assert.Equal("K10003", _f.Scalar("Dokumentenmanagement", "SELECT v.AdresseKey FROM VerzeichnisseDokumente vd JOIN Verzeichnisse v ON v.VerzeichnisGUID = vd.VerzeichnisGUID WHERE vd.DokumentGUID = @p0", kopie.DokumentGUID));

            // Deleting the copy everywhere reports one removal and leaves the original's file
            // readable.
            Assert.Equal(1, _dms.DokumentUeberallLoeschen(kopie.DokumentGUID));
            Assert.Equal(0L, Convert.ToInt64(_f.Scalar("Dokumentenmanagement", "SELECT COUNT(*) FROM Dokumente WHERE DokumentGUID = @p0", kopie.DokumentGUID)));
            Assert.Equal("Vertrag", File.ReadAllText(_dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void Auschecken_GeaendertEinchecken()
        {
            string guid = Ablegen("angebot.txt", "Angebot alt"), err = "";
            // The checkout is recorded under the user given to Init.
            Assert.True(_dms.DokumentAuschecken(guid, "Tests", ref err), err);
            Assert.Equal("tester", _dms.GetDokumentCheckout(guid).AusgechecktDurch);
            // Edits go to the checked-out file, not to the archive file.
            File.WriteAllText(_dms.GetAusgecheckteDokumentDatei(guid), "Angebot neu");

            // Check-in moves the edited content into the archive and removes the checkout record.
            Assert.True(_dms.DokumentEinchecken(guid, ref err), err);
            Assert.Null(_dms.GetDokumentCheckout(guid));
            Assert.Equal("Angebot neu", File.ReadAllText(_dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void Zuruecksetzen_VerwirftDieAenderung()
        {
            string guid = Ablegen("brief.txt", "Brief"), err = "";
            Assert.True(_dms.DokumentAuschecken(guid, "Tests", ref err), err);
            File.WriteAllText(_dms.GetAusgecheckteDokumentDatei(guid), "verworfen");
            // Reset removes the checkout row and leaves the archive content as it was filed.
            Assert.True(_dms.DokumentZuruecksetzen(guid, ref err), err);
            Assert.Equal(0L, Convert.ToInt64(_f.Scalar("Dokumentenmanagement", "SELECT COUNT(*) FROM DokumentCheckout WHERE DokumentGUID = @p0", guid)));
            Assert.Equal("Brief", File.ReadAllText(_dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void Auschecken_DurchAnderenBenutzerAusgecheckt()
        {
            string guid = Ablegen("plan.txt", "Plan"), err = "";
            Assert.True(_dms.DokumentAuschecken(guid, "Tests", ref err), err);
            // Switches the user on the shared instance; the finally block restores tester so later
            // tests are unaffected.
            _dms.SharedAngemeldeterUser = "kollege";
            try
            {
                // Another user cannot check out again, and the error names the current holder;
                // that user's check-in and reset fail as well.
                Assert.False(_dms.DokumentAuschecken(guid, "Tests", ref err));
                Assert.Contains("Benutzer tester", err);
                Assert.False(_dms.DokumentEinchecken(guid, ref err));
                Assert.False(_dms.DokumentZuruecksetzen(guid, ref err));
            }
            finally { _dms.SharedAngemeldeterUser = "tester"; }
            // The checkout still belongs to tester.
            Assert.Equal("tester", _dms.GetDokumentCheckout(guid).AusgechecktDurch);
        }

        [Fact]
        public void Ablegen_UnbekannteKategorieOderFehlendeDatei()
        {
            // An unknown category returns an empty GUID, and LastError names the category.
            Assert.Equal("", _dms.DokumentHinzufuegen(1, _f.NeueDatei("x.txt", "x"), "X99", "x", "", "", kundeID: "10001"));
            Assert.Contains("X99", _dms.LastError);

            // A file path that does not exist also returns an empty GUID.
            Assert.Equal("", _dms.DokumentHinzufuegen(1, _f.VelvelorPfad + "\\fehlt.txt", "I91", "x", "", "", kundeID: "10001"));
            Assert.NotEqual("", _dms.LastError);
        }

        [Fact]
        public void GetDokumentDatei_DateiImArchivFehlt()
        {
            string guid = Ablegen("weg.txt", "weg");
            // Deletes the file returned for the document.
            File.Delete(_dms.GetDokumentDatei(guid));
            string pfad = _f.Scalar("Dokumentenmanagement", "SELECT FilenameMitPfad FROM Dokumente WHERE DokumentGUID = @p0", guid).ToString();
            // Maps the stored path into the Velvelor folder from its \Dokumente\ part onward, so
            // ...\Dokumente\x.txt becomes VelvelorPfad\Dokumente\x.txt, and deletes that archive
            // file as well.
            File.Delete(_f.VelvelorPfad + pfad.Substring(pfad.IndexOf("\\Dokumente\\")));
            // With neither file present, the result is empty and LastError reports the file as not
            // found.
            Assert.Equal("", _dms.GetDokumentDatei(guid));
            Assert.Contains("nicht gefunden", _dms.LastError);
        }

        [Fact]
        public void GetDokumentDatei_InhaltAusDemDownloadBufferBleibtGespeichert()
        {
            // stored in the database, then read with file-system storage: the device's content moves to the archive
            _dms.SharedDokuInDBSpeichern = true;
            string guid;
            // The database flag holds only while filing; finally resets it so the read below uses
            // file storage and later tests file normally.
            try { guid = Ablegen("liste.txt", "Liste alt"); }
            finally { _dms.SharedDokuInDBSpeichern = false; }
            // Assigns the document to employee g-adam.
            _dms.DokumentUploadenZuCodexAppPro(guid, "g-adam");
            // Puts new content for the document into the download buffer.
            _f.Execute("Dokumentenmanagement", "INSERT INTO DokumentDownloadBuffer (DokumentGUID, Content) VALUES (@p0, @p1)", guid, System.Text.Encoding.UTF8.GetBytes("Liste neu"));
            Assert.Equal("Liste neu", File.ReadAllText(_dms.GetDokumentDatei(guid)));
            // A second read returns the same content, so it stayed stored after the first read.
            Assert.Equal("Liste neu", File.ReadAllText(_dms.GetDokumentDatei(guid)));
        }

        [Fact]
        public void Geraete_DokumentHochladenUndUploadsHolen()
        {
            // Files a small PDF-like file directly, without the Ablegen helper.
            string pdf = _dms.DokumentHinzufuegen(1, _f.NeueDatei("zeichnung.pdf", "%PDF-1.4\n%%EOF\n"), "I91", "Zeichnung", "", "", kundeID: "10001");
            // Sends the document to device GERAET1.
            _dms.DokumentUploaden(1, pdf, "GERAET1", "K10001", "", "I91", "");
            Assert.Equal("", _dms.LastError);
            // The web host lists what was sent for the customer number, and the list must name
            // both the file and the device.
            string gesendet = _f.WebGet("/api/Geraet/" + DmsFixture.KundenNr);
            Assert.Contains("zeichnung.pdf", gesendet);
            Assert.Contains("GERAET1", gesendet);

            // The upload content is carried Base64-encoded inside the JSON.
            string inhalt = Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("Foto vom Geraet"));
            // Address group K and number 10009 should come back as AdresseKey K10009, filed under
            // main category I90 by its GUID.
            _f.WebPost("/api/Upload", "{\"dokument\":{\"filename\":\"foto.txt\",\"kundeNr\":\"" + DmsFixture.KundenNr + "\",\"firmenNr\":1,\"adressgruppe\":\"K\",\"adressNr\":\"10009\"," +
                "\"bezeichnung\":\"Foto Baustelle\",\"erstelltAm\":\"2026-12-01T10:00:00\",\"hauptkategorieGUID\":\"" + _dms.GetKategorie("I90").KategorieGUID + "\",\"content\":\"" + inhalt + "\"}}");
            // One upload is waiting, so one document is imported.
            Assert.Equal(1, _dms.DokumenteDownloaden());
            var dok = Assert.Single(_dms.GetDokumente(new DokumentSuchFilter { AdresseKey = "K10009", AdresseKeySuchen = true }, false, false));
            Assert.Equal(("Foto Baustelle", "I90"), (dok.Bezeichnung, dok.KategorieCodexID));
            Assert.Equal("Foto vom Geraet", File.ReadAllText(_dms.GetDokumentDatei(dok.DokumentGUID)));
            // The import is also recorded in the Velvelor table.
            Assert.Equal("Foto Baustelle", _f.Scalar("Velvelor", "SELECT DokuBezeichnung FROM Velvelor_ImportDokuApp"));
            // A second download finds nothing new.
            Assert.Equal(0, _dms.DokumenteDownloaden());
        }

        [Fact]
        public void CodexAppPro_MitarbeiterZuordnenLesenEntfernen()
        {
            // the calls of DokUploadTool (081): upload for employees, read the assignment, remove, share for all
            string guid = Ablegen("plan.txt", "Plan");
            // Employee GUIDs are passed as one comma-separated string.
            _dms.DokumentUploadenZuCodexAppPro(guid, "g-adam,g-berg");
            Assert.True(_dms.LastError == "", _dms.LastError);
            // The result is sorted before comparing because the order of the returned GUIDs is not
            // fixed by the test.
            Assert.Equal(new[] { "g-adam", "g-berg" }, _dms.GetMitarbeiterGUIDsByDokumentGUID(guid).OrderBy(x => x));
            _dms.DokumentEntfernenVonCodexAppPro(guid, "g-berg");
            Assert.Equal(new[] { "g-adam" }, _dms.GetMitarbeiterGUIDsByDokumentGUID(guid));
            _dms.DokumentUploadenZuCodexAppProFuerAlle(guid);
            // Sharing with everyone leaves a single null or empty entry in place of the individual
            // employees.
            Assert.True(string.IsNullOrEmpty(Assert.Single(_dms.GetMitarbeiterGUIDsByDokumentGUID(guid))));
            _dms.DokumentEntfernenVonCodexAppProFuerAlle(guid);
            // Removing the share for everyone leaves no entries.
            Assert.Empty(_dms.GetMitarbeiterGUIDsByDokumentGUID(guid));
        }
    }
}
