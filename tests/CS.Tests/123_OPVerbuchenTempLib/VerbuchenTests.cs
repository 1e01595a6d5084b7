// Job of 090 ProfiBuchen: booking a supplier invoice through 123's OPVerbuchenTempLib as 090's VerbuchenClass calls it
// (Helfer.getNextBuchungsNr, Verbuchen.Execute, ExecuteNachkalkMaterialwerte/-Fremdleistung) against the SQL Server and
// DMS stand-ins; the duplicate check answered "No" by the user (MESSAGEBOX_ANSWER of the WPF message box stand-in); the
// list of open invoices 090 shows (GetOffeneRechnungen).
extern alias OPVerbuchenTempLib;
using System;
using System.Collections.Generic;
using System.Linq;
using CS.Tests.DMS;
using CS.Tests.Shared;
using Xunit;
using Lib = OPVerbuchenTempLib::OPVerbuchenTempLib;
using Buchung = OPVerbuchenTempLib::Entities.BuchungenLieferanten;
using Materialwerte = OPVerbuchenTempLib::Entities.Materialwerte;
using Fremdleistung = OPVerbuchenTempLib::Entities.Fremdleistung;

namespace CS.Tests.OPVerbuchen
{
    [Collection("Outlook stand-in")]
    public class VerbuchenTests : IClassFixture<DmsFixture>
    {
        /// <summary>
        /// One fixture instance serves every test of this class, so its DMS and databases keep the
        /// rows earlier tests wrote; each test therefore uses its own invoice and supplier numbers.
        /// </summary>
        readonly DmsFixture f;
        readonly Lib lib;

        public VerbuchenTests(DmsFixture fixture)
        {
            f = fixture;
            // Runs before every test, so category I65 and project 4711 are created only when
            // missing; the first test expects its invoice document in I65 and, through project
            // 4711's HNr K10001, the address key of the third-party document.
            if (f.Dms.GetKategorie("I65") == null) f.Dms.HauptkategorieSpeichern("I65", "Eingangsrechnungen", false, "", false, false);
            if (Convert.ToInt32(f.Scalar("Velvelor001", "SELECT COUNT(*) FROM Projek_Vormaske WHERE PrjNr = '4711'")) == 0)
                f.Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff) VALUES ('4711', 'K10001', 'Neubau Lager')");
            lib = new Lib(f.Dms, f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1);
        }

        /// <summary>
        /// Each call draws the next booking number from the library, so two bookings built here
        /// never share a number; the supplier is always 70001, which lets the duplicate test hit
        /// the same invoice and supplier twice.
        /// </summary>
        Buchung NeueBuchung(string rechnungsNr, double betrag) => new Buchung
        {
            BuchungsNr = lib.Helfer.getNextBuchungsNr(), LieferantNr = "70001", LieferantName = "Baustoffe Maier GmbH", RechnungsNr = rechnungsNr,
            Betrag = betrag, MWST = 19, Datum = new DateTime(2026, 12, 1), Buchungsart = "Rechnung", StatusRechnung = "ungeprüft",
        };

        List<Dokumentenmanagement.API.Dokument> Dokumente(string guid) =>
            f.Dms.GetDokumente(new Dokumentenmanagement.API.DokumentSuchFilter { DokumentGUID = guid, DokumentGUIDSuchen = true }, false, true);

        int Anzahl(string sql, params object[] args) => Convert.ToInt32(f.Scalar("Velvelor001", sql, args));

        [Fact]
        public void Verbuchen_BuchungDokumentUndNachkalkulation()
        {
            // Execute returns the booking with ArchivDMSGUID filled in; the stored row and the
            // filed document are then found by that GUID, the document under I65 with address key
            // L plus the supplier number.
            var buchung = lib.Verbuchen.Execute(NeueBuchung("RE-2026-17", 1190), "Rechnung RE-2026-17", "Baustoffe Maier", "P4711", f.NeueDatei("RE-2026-17.pdf", "%PDF-1.4 Rechnung"));
            Assert.Equal("", lib.Verbuchen.LastError);
            Assert.Equal(buchung.ArchivDMSGUID, f.Scalar("Velvelor001", "SELECT ArchivDMSGUID FROM OP_BuchungenLieferanten WHERE BuchungsNr = @p0", buchung.BuchungsNr));
            Assert.Contains(Dokumente(buchung.ArchivDMSGUID), d => d.KategorieCodexID == "I65" && d.AdresseKey == "L70001");

            var material = new List<Materialwerte> { new Materialwerte { PrjNr = "4711", Langtext = "Kalksandstein", Summe = 1000, OPLieferantenBuchungsNr = buchung.BuchungsNr, ArchivDMSGUID = buchung.ArchivDMSGUID } };
            lib.Verbuchen.ExecuteNachkalkMaterialwerte(material, buchung.ArchivDMSGUID);
            lib.Verbuchen.ExecuteNachkalkMaterialwerte(material, buchung.ArchivDMSGUID); // booked again: the rows of the booking are replaced
            // LastError and LastInfo are joined so one assertion demands that both stay empty
            // after the repeated booking.
            Assert.Equal("", lib.Verbuchen.LastError + lib.Verbuchen.LastInfo);
            Assert.Equal(1, Anzahl("SELECT COUNT(*) FROM Nachka_Materialwerte WHERE OPLieferantenBuchungsNr = @p0 AND PrjNr = '4711'", buchung.BuchungsNr));

            // third-party service instead; booked again with NachkaVerbucht, the stored row is found and updated
            Fremdleistung Fremd(double betrag) => new Fremdleistung { PrjNr = "4711", Subunternehmer = "Baustoffe Maier GmbH", RechnungNr = "RE-2026-17", RechnungBetrag = betrag, OPLieferantenBuchungsNr = buchung.BuchungsNr };
            lib.Verbuchen.ExecuteNachkalkFremdleistung(new List<Fremdleistung> { Fremd(190) }, buchung.ArchivDMSGUID);
            lib.Verbuchen.ExecuteNachkalkFremdleistung(new List<Fremdleistung> { Fremd(200) }, buchung.ArchivDMSGUID, true);
            Assert.Equal("", lib.Verbuchen.LastError);
            // Exactly one row, with amount 200, shows the 190 row was updated in place and not
            // joined by a second row.
            Assert.Equal(200.0, Assert.Single(lib.Verbuchen.GetNachkalkFremdleistungen(buchung.BuchungsNr)).RechnungBetrag);
            // filed with the project's customer (HNr K10001) in the project's folder
            Assert.Contains(Dokumente(buchung.ArchivDMSGUID), d => d.AdresseKey == "K10001" && d.AuftragKey == "P4711");
        }

        [Fact]
        public void OffeneRechnungen_OhneDieAusgeglichenen()
        {
            // 4 bookings of 3 suppliers: 70011's invoice is settled by its payment, 70012's and 70013's are open
            int nr = lib.Helfer.getNextBuchungsNr();
            // nr++ numbers the four rows consecutively from the next free booking number; 70011's
            // +500 and -500 rows on RE-11 net to zero, the settled case expected to be left out.
            foreach (var (lieferant, rechnungsNr, betrag) in new[] { ("70011", "RE-11", 500.0), ("70011", "RE-11", -500.0), ("70012", "RE-12", 200.0), ("70013", "RE-13", 300.0) })
                f.Execute("Velvelor001", "INSERT INTO OP_BuchungenLieferanten (BuchungsNr, LieferantNr, RechnungsNr, Betrag, StatusRechnung, BenutzerNummer) VALUES (@p0, @p1, @p2, @p3, 'ungeprüft', 0)",
                    nr++, lieferant, rechnungsNr, betrag);

            var offen = lib.Verbuchen.GetOffeneRechnungen(1);
            Assert.Equal("", lib.Verbuchen.LastError);
            // Filtering to suppliers starting with 7001 ignores bookings other tests left in the
            // shared database; the sorted supplier~invoice keys make the comparison independent of
            // query order.
            Assert.Equal(new[] { "70012~RE-12", "70013~RE-13" }, offen.Where(b => b.LieferantNr.StartsWith("7001")).Select(b => b.LieferantNr + "~" + b.RechnungsNr).OrderBy(k => k));
        }

        [Fact]
        public void Duplikat_AbgelehntOderBewusstErneutGebucht()
        {
            var erste = lib.Verbuchen.Execute(NeueBuchung("RE-2026-99", 500), "Rechnung RE-2026-99", "", "", f.NeueDatei("RE-2026-99.pdf", "%PDF-1.4"));
            // Number of booking rows before the declined duplicate, compared again after it and
            // after the deliberate rebooking.
            int dokumente = Anzahl("SELECT COUNT(*) FROM OP_BuchungenLieferanten");
            Environment.SetEnvironmentVariable("MESSAGEBOX_ANSWER", "No");
            try
            {
                var zweite = NeueBuchung("RE-2026-99", 500);
                // A declined duplicate returns the very object passed in, with LastError naming
                // invoice and supplier, no GUID and no new row.
                Assert.Same(zweite, lib.Verbuchen.Execute(zweite, "Rechnung RE-2026-99", "", "", f.NeueDatei("RE-2026-99b.pdf", "%PDF-1.4")));
                Assert.StartsWith("Duplikat gefunden mit RNr.: RE-2026-99 und LiefNr.: 70001", lib.Verbuchen.LastError);
                Assert.Equal("", zweite.ArchivDMSGUID);
                Assert.Equal(dokumente, Anzahl("SELECT COUNT(*) FROM OP_BuchungenLieferanten"));
            }
            finally { Environment.SetEnvironmentVariable("MESSAGEBOX_ANSWER", null); }

            // ignoring the check with the booking's own number updates that booking instead of adding one
            erste.Betrag = 450;
            // The next three assertions trace the outcome: no error, the row of that booking
            // number now reads 450, and the count still equals the one taken before the duplicate.
            lib.Verbuchen.Execute(erste, "Rechnung RE-2026-99", "", "", f.NeueDatei("RE-2026-99c.pdf", "%PDF-1.4"), true);
            Assert.Equal("", lib.Verbuchen.LastError);
            Assert.Equal(450.0, Convert.ToDouble(f.Scalar("Velvelor001", "SELECT Betrag FROM OP_BuchungenLieferanten WHERE BuchungsNr = @p0", erste.BuchungsNr)));
            Assert.Equal(dokumente, Anzahl("SELECT COUNT(*) FROM OP_BuchungenLieferanten"));
        }
    }
}
