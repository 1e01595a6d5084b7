// Job of 090 ProfiBuchen: a supplier invoice (PDF) in the invoice folder is read (Aspose stand-in on PdfPig), its supplier
// found by the VAT id, and booked with VerbuchenCommand through 123's OPVerbuchenTempLib: OP_BuchungenLieferanten row,
// document in the DMS, job-costing row, file removed. The same invoice again is refused by 123's duplicate check (the
// user answers "No": MESSAGEBOX_ANSWER of the WPF message box stand-in). The view model is joined as App joins it; the
// settings (061, Microsoft.Data.SqlClient, which Mono can't run) are kept in memory.
extern alias OPVerbuchenTempLib;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading;
using System.Windows.Forms;
using CS.Tests.DMS;
using CS.Tests.Shared;
using ProfiBuchen;
using ProfiBuchen.Utils;
using UglyToad.PdfPig.Core;
using UglyToad.PdfPig.Fonts.Standard14Fonts;
using UglyToad.PdfPig.Writer;
using Xunit;
using Lib = OPVerbuchenTempLib::OPVerbuchenTempLib;

namespace CS.Tests.ProfiBuchenTests
{
    /// <summary>
    /// Tests in the same xUnit collection never run in parallel with each other, so the culture,
    /// environment variable and synchronization context they change do not interfere.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class ProfiBuchenTests : IClassFixture<DmsFixture>, IDisposable
    {
        /// <summary>
        /// The DMS fixture is shared by all tests of the class, so its database rows and DMS
        /// contents persist from one test to the next.
        /// </summary>
        readonly DmsFixture f;
        readonly string ordner = Path.Combine(Path.GetTempPath(), "profibuchen" + Guid.NewGuid().ToString("N"));
        /// <summary>
        /// Holds the culture from before the test, which Dispose restores because the constructor
        /// replaces it.
        /// </summary>
        readonly CultureInfo kultur = CultureInfo.CurrentCulture;

        public ProfiBuchenTests(DmsFixture fixture)
        {
            f = fixture;
            // the program reads amounts and dates as its German users write them
            CultureInfo.CurrentCulture = CultureInfo.DefaultThreadCurrentCulture = new CultureInfo("de-DE");
            // Each test instance gets its own invoice folder under a new GUID.
            Directory.CreateDirectory(ordner);
            Directory.CreateDirectory(Path.Combine(f.VelvelorPfad, "Daten"));
            // The supplier ini enables job costing, which the first booking test checks in
            // Nachka_Materialwerte.
            File.WriteAllText(Path.Combine(f.VelvelorPfad, "Daten", "cdopini.001"), "[Lieferanten]\r\nNachkalkulation=1\r\n");
            // konfig.ini supplies a payment type list with one entry.
            File.WriteAllText(Path.Combine(f.VelvelorPfad, "Daten", "konfig.ini"), "[Zahlungsarten]\r\n1=Überweisung\r\n");
            // Category I65 is created only once, and the booked documents are expected to land in
            // it.
            if (f.Dms.GetKategorie("I65") == null) f.Dms.HauptkategorieSpeichern("I65", "Eingangsrechnungen", false, "", false, false);
            // Seeding runs once per fixture. If supplier 0070090 exists, an earlier test has
            // already inserted all the rows below, and inserting them again would duplicate them.
            if (Convert.ToInt32(f.Scalar("Velvelor001", "SELECT COUNT(*) FROM SLiefe_Adressen WHERE KundenNr = '0070090'")) > 0) return;
            // Its VAT id matches the one printed on the generated invoices, and the analysis finds
            // the supplier through it.
            f.Execute("Velvelor001", "INSERT INTO SLiefe_Adressen (KundenNr, Name1, Straße, Strasse, PLZ1, Ort, UStID) VALUES ('0070090', 'Baustoffe Nord GmbH', 'Hafenweg 5', 'Hafenweg 5', '20457', 'Hamburg', 'DE811122233')");
            // A second supplier with only a VAT id, which the e-invoice test finds through the
            // seller.
            f.Execute("Velvelor001", "INSERT INTO SLiefe_Adressen (KundenNr, Name1, UStID) VALUES ('0070091', 'Spenglerei Maier GmbH', 'DE123456789')");
            f.Execute("Velvelor001", "INSERT INTO SLiefe_FIBU (KundenNr, ZBedSkontoZeit, ZBedSkonto, ZBedFrist, ZBedText) VALUES ('0070090', 10, 2, 30, '10 Tage 2 %')");
            // Project 4790 matches the order number on the invoice, so job costing can assign the
            // net amount to it.
            f.Execute("Velvelor001", "INSERT INTO Projek_Vormaske (PrjNr, HNr, PrjSuchbegriff) VALUES ('4790', 'K10001', 'Umbau Halle')");
            // Account 3400 carries 19 % tax; tests set vm.Konto to it before booking.
            f.Execute("Velvelor001", "INSERT INTO OP_DatevKonten2 (KontoNr, Bezeichnung, Buchungsschlüssel, MWSt, Skontokonto) VALUES ('3400', 'Wareneingang 19 %', '', 19, 0)");
            // User 1 is named Buchhaltung, the same name that is passed to MailImportHelper.
            f.Execute("Velvelor", "INSERT INTO Velvelor_Passwd (Nummer, Name) VALUES (1, 'Buchhaltung')");
        }

        public void Dispose()
        {
            // Restores the culture; the default thread culture is reset to null, not to a saved
            // value.
            CultureInfo.CurrentCulture = kultur;
            CultureInfo.DefaultThreadCurrentCulture = null;
            // Deletes the folder together with whatever the test left in it, such as a refused
            // invoice.
            Directory.Delete(ordner, true);
        }

        /// <summary>A one-page invoice of Baustoffe Nord GmbH (Helvetica; more than 50 words, so no OCR is needed).</summary>
        void Rechnung(string name, string rechnungsNr)
        {
            // Every invoice shares the supplier, order number 4790, date and amounts (1000 net +
            // 190 tax = 1190), and only the invoice number varies, which the duplicate test relies
            // on.
            var builder = new PdfDocumentBuilder();
            var font = builder.AddStandard14Font(Standard14Font.Helvetica);
            var page = builder.AddPage(UglyToad.PdfPig.Content.PageSize.A4);
            var zeilen = new[]
            {
                "Baustoffe Nord GmbH, Hafenweg 5, 20457 Hamburg", "USt-IdNr.: DE811122233", "", "Rechnung",
                "Rechnungsnummer: " + rechnungsNr, "Rechnungsdatum: 01.12.2026", "Auftragsnummer: 4790", "",
                "Wir bedanken uns fuer Ihren Auftrag und berechnen Ihnen die folgenden Lieferungen auf die Baustelle",
                "Pos 1 Kalksandstein KS 20 DF Palette mit sechzig Steinen geliefert frei Baustelle 600,00",
                "Pos 2 Moertel Sackware zwanzig Stueck fuer das Mauerwerk im Erdgeschoss 400,00", "",
                "Nettobetrag 1.000,00 EUR", "MwSt 19 % 190,00 EUR", "Gesamtbetrag 1.190,00 EUR", "",
                "Zahlbar innerhalb von dreissig Tagen ohne Abzug oder innerhalb von zehn Tagen mit zwei Prozent Skonto",
                "Bitte geben Sie bei der Zahlung immer die Rechnungsnummer an damit wir Ihre Zahlung zuordnen koennen",
            };
            // Lines are placed 16 points apart starting at y = 780, and empty strings still take
            // their slot, so Rechnung at index 3 goes to y = 732.
            for (int i = 0; i < zeilen.Length; i++)
                if (zeilen[i] != "") page.AddText(zeilen[i], 10, new PdfPoint(50, 780 - i * 16), font);
            // Written straight into the invoice folder that the view model lists.
            File.WriteAllBytes(Path.Combine(ordner, name), builder.Build());
        }

        /// <summary>The view model as App.Application_Startup joins it.</summary>
        MainVM Vm(List<string> meldungen, bool eRechPaket = false)
        {
            // Settings are held in memory and only the selection path is set, pointing the view
            // model at this test's folder.
            var settings = new MemorySettings();
            settings.Values["LieferantenRechnung_DokumenteAuswahlPfad"] = ordner;
            // The booking library works on the fixture's DMS and SQL server for firm 1.
            var lib = new Lib(f.Dms, f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1);
            MainVM vm = null;
            // Message boxes raised while the view model is constructed are captured and appended
            // to the caller's list instead of blocking.
            meldungen.AddRange(MessageBoxes.Of(() => vm = new MainVM(new DatabaseFunction(f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1), 1,
                new IniDateien(f.VelvelorPfad), settings, new MemorySettings(), false, new VerbuchenClass(lib), f.Dms,
                new PDFEditorHelper(f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1, f.VelvelorPfad),
                new MailImportHelper("Buchhaltung", f.VelvelorPfad, "pdf"), new MvvmDialogs.DialogService(null, new MvvmDialogTypeLocator(), null),
                new OutlookHelper(), false, eRechPaket)));
            return vm;
        }

        /// <summary>The test thread as UI thread: posted work runs in its message loop (Application.DoEvents).</summary>
        sealed class UiThread : SynchronizationContext
        {
            readonly Control _control = new Control();
            public UiThread() { var handle = _control.Handle; } // the window of the posted work, on this thread
            /// <summary>
            /// Post queues the callback to the control's thread, where it runs only when that
            /// thread pumps messages, as the wait loop does with Application.DoEvents.
            /// </summary>
            public override void Post(SendOrPostCallback d, object state) => _control.BeginInvoke(d, state);
            /// <summary>
            /// Send runs the callback synchronously on the control's thread.
            /// </summary>
            public override void Send(SendOrPostCallback d, object state) => _control.Invoke(d, state);
        }

        /// <summary>Selects the file as a click in the list does and waits for the analysis.</summary>
        static void Auswaehlen(MainVM vm, string name)
        {
            // the analysis reports its end to the context of the thread that starts it, as to a UI thread; Mono's WinForms
            // context posts to the thread that first made one (an earlier test's), so this thread gets its own
            SynchronizationContext.SetSynchronizationContext(new UiThread());
            // Setting InvoiceFile starts the analysis, like a click in the list does; the name
            // must match exactly one file.
            vm.InvoiceFile = vm.InvoiceFiles.Single(x => x.FileName == name);
            // Waits at most 60 seconds. If the analysis has not finished by then, the method
            // returns anyway and the test's own checks fail.
            var ende = DateTime.Now.AddSeconds(60);
            // The loop ends only when progress is off and an invoice number is set, pumping posted
            // work between short sleeps.
            while ((vm.ShowProgress || string.IsNullOrEmpty(vm.RechnungsNr)) && DateTime.Now < ende) { Application.DoEvents(); Thread.Sleep(20); }
        }

        /// <summary>
        /// Counts the booked rows for one invoice number, which is how the tests tell whether a
        /// booking happened.
        /// </summary>
        int Anzahl(string rechnungsNr) => Convert.ToInt32(f.Scalar("Velvelor001", "SELECT COUNT(*) FROM OP_BuchungenLieferanten WHERE RechnungsNr = @p0", rechnungsNr));

        [Fact]
        public void Verbuchen_LiestRechnungUndBuchtSieMitDokumentUndNachkalkulation()
        {
            Rechnung("RE-0815.pdf", "RE-2026-0815");
            var meldungen = new List<string>();
            var vm = Vm(meldungen);
            // the licence check stays in force: its key is not in the build (AsposeLicenseHelper finds no resource)
            Assert.Equal(new[] { new InvalidOperationException().Message }, meldungen);

            meldungen.AddRange(MessageBoxes.Of(() => Auswaehlen(vm, "RE-0815.pdf")));
            // These values are read from the PDF: the invoice number, the supplier found by VAT
            // id, the gross amount 1190, the date 01.12.2026 and the type Rechnung.
            Assert.Equal(("RE-2026-0815", "0070090", 1190.0, new DateTime(2026, 12, 1), "Rechnung"), (vm.RechnungsNr, vm.LieferantNr, vm.Betrag, vm.Belegdatum, vm.ArtDerBuchung));

            Assert.Equal(("4790", 1000.0), (vm.Nachkabeträge.Beträge[0].ProjektNr, vm.Nachkabeträge.Beträge[0].Betrag)); // the order number names the project
            // The account must be chosen before booking; 3400 was seeded with 19 % tax.
            vm.Konto = "3400";
            meldungen = MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null));
            Assert.Contains("Buchung erfolgreich verbucht.", meldungen);

            // An invoice is stored with a negative amount, -1190, and is linked to its DMS
            // document by GUID.
            var guid = (string)f.Scalar("Velvelor001", "SELECT ArchivDMSGUID FROM OP_BuchungenLieferanten WHERE RechnungsNr = 'RE-2026-0815' AND LieferantNr = '0070090' AND Betrag = -1190");
            Assert.False(string.IsNullOrEmpty(guid));
            Assert.Contains(f.Dms.GetDokumente(new Dokumentenmanagement.API.DokumentSuchFilter { DokumentGUID = guid, DokumentGUIDSuchen = true }, false, true), d => d.KategorieCodexID == "I65");
            var buchungsNr = f.Scalar("Velvelor001", "SELECT BuchungsNr FROM OP_BuchungenLieferanten WHERE ArchivDMSGUID = @p0", guid);
            // job costing as material (the default), net amount of the project named on the invoice
            Assert.Equal(1000.0, Convert.ToDouble(f.Scalar("Velvelor001", "SELECT EK FROM Nachka_Materialwerte WHERE PrjNr = '4790' AND OPLieferantenBuchungsNr = @p0", buchungsNr)));
            // After a successful booking the file is removed from the folder.
            Assert.False(File.Exists(Path.Combine(ordner, "RE-0815.pdf")));
        }

        [Fact]
        public void Verbuchen_OhneBuchungsartAbgelehnt_GutschriftAufgeteiltPositivJeZeile()
        {
            // Uses the same template but with a GS number; only the booking type chosen later
            // makes it a credit note.
            Rechnung("GS-0817.pdf", "GS-2026-0817");
            var vm = Vm(new List<string>());
            MessageBoxes.Of(() => Auswaehlen(vm, "GS-0817.pdf"));
            vm.VerbuchenNachka = false;
            // An empty booking type is refused with a message and writes no row.
            vm.ArtDerBuchung = "";
            Assert.Contains("Buchungsart wurde nicht gewählt oder konnte nicht erkannt werden", MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null)));
            Assert.Equal(0, Anzahl("GS-2026-0817"));

            // a credit note split into two lines (Splitten: the new line takes what the first leaves)
            vm.ArtDerBuchung = "Gutschrift";
            // The first line is 714 of 1190, and Split adds a line with the remaining 476.
            vm.SplitBeträge.Beträge[0].Bruttobetrag = 714;
            vm.SplitCommand.Execute(null);
            Assert.Contains("Buchung erfolgreich verbucht.", MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null)));
            var betraege = new List<double>();
            foreach (var b in new[] { 714.0, 476.0 })
                betraege.Add(Convert.ToDouble(f.Scalar("Velvelor001", "SELECT Betrag FROM OP_BuchungenLieferanten WHERE RechnungsNr = 'GS-2026-0817' AND Betrag = @p0", b)));
            // Each split line is a separate row, and for a credit note both amounts are stored
            // positive, unlike the negative amount of an invoice.
            Assert.Equal(new[] { 714.0, 476.0 }, betraege);
            Assert.Equal(2, Anzahl("GS-2026-0817"));
        }

        [Fact]
        public void Aufteilung_EigenerMwStSatzEinerZeile_BehaeltDieBetraege()
        {
            // Built without a view model and with a total of 1190; AddNewBetrag takes the
            // remainder, as Split does.
            var split = new SplitBeträge(null) { Summe = 1190 };
            split.Beträge[0].Bruttobetrag = 714;
            split.AddNewBetrag();
            // Changing the tax rate of the second line must keep both gross amounts at 714 and
            // 476; they are rounded to cents before the comparison.
            split.Beträge[1].Mwst = 7;
            Assert.Equal(new[] { 714.0, 476.0 }, split.Beträge.Select(b => Math.Round(b.Bruttobetrag, 2)));
        }

        [Fact]
        public void Rechnungsliste_EineUnlesbareInfoDatei_ZeigtDieRechnungTrotzdem()
        {
            Rechnung("RE-0818.pdf", "RE-2026-0818");
            Directory.CreateDirectory(Path.Combine(ordner, "ProfiBuchen"));
            // An info file next to the invoices that is not valid JSON must not hide the invoice
            // from the list.
            File.WriteAllText(Path.Combine(ordner, "ProfiBuchen", "RE-0818.info"), "{ kein JSON");
            var vm = Vm(new List<string>());
            Assert.Equal("RE-0818.pdf", Assert.Single(vm.InvoiceFiles).FileName);
        }

        [Fact]
        public void Lieferantensuche_NachEinemKontoOhneMwSt_FindetDenLieferanten()
        {
            var db = new DatabaseFunction(f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1);
            // Adds a second account whose MWSt is NULL, to check that loading the accounts copes
            // with it before the supplier lookup.
            f.Execute("Velvelor001", "INSERT INTO OP_DatevKonten2 (KontoNr, Bezeichnung, MWSt, Skontokonto) VALUES ('3736', 'Skonto ohne Satz', NULL, 1)");
            // The fixture's database is shared, so the extra account is deleted in finally, even
            // when an assertion fails.
            try
            {
                db.GetAllKonten(true);
                Assert.Equal(new[] { "0070090" }, db.FindLieferantenByUStId("DE811122233"));
            }
            finally { f.Execute("Velvelor001", "DELETE FROM OP_DatevKonten2 WHERE KontoNr = '3736'"); }
        }

        [Fact]
        public void Verbuchen_XRechnung_WerteAusDerERechnung()
        {
            RuntimeHelpers.RunClassConstructor(typeof(CS.Tests.ERechnungKonverter.ERechnungKonverterTests).TypeHandle); // installs 047's Java tools
            // The sample XRechnung from the e-invoice tests is copied in as Maier.xml.
            File.Copy(Path.Combine(Path.GetDirectoryName(GetType().Assembly.Location), "047_CalvarioERechnungKonverter", "xrechnung.xml"), Path.Combine(ordner, "Maier.xml"));
            // Passes true for eRechPaket, unlike the PDF tests.
            var vm = Vm(new List<string>(), true);
            var meldungen = MessageBoxes.Of(() => Auswaehlen(vm, "Maier.xml"));
            // the supplier is found by the seller's VAT id, offered with the hint to check it
            Assert.StartsWith("Der Lieferant konnte nicht eindeutig ermittelt werden.", Assert.Single(meldungen));
            // These values come from the e-invoice: supplier 0070091, 19 % tax and the date
            // 30.11.2026. Its invoice number equals the one from the PDF test, but the supplier
            // differs.
            Assert.Equal(("RE-2026-0815", "0070091", 1190.0, 19.0, new DateTime(2026, 11, 30)), (vm.RechnungsNr, vm.LieferantNr, vm.Betrag, vm.Mwst, vm.Belegdatum));

            vm.Konto = "3400";
            Assert.Contains("Buchung erfolgreich verbucht.", MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null)));
            // Booked as an invoice, with a negative amount, for supplier 0070091.
            Assert.Equal(-1190.0, Convert.ToDouble(f.Scalar("Velvelor001", "SELECT Betrag FROM OP_BuchungenLieferanten WHERE RechnungsNr = 'RE-2026-0815' AND LieferantNr = '0070091'")));
            Assert.False(File.Exists(Path.Combine(ordner, "Maier.xml")));
        }

        [Fact]
        public void Verbuchen_DieselbeRechnungNochmals_WirdAbgelehnt()
        {
            // A first booking of RE-2026-0816, which the copy below must collide with.
            Rechnung("RE-0816.pdf", "RE-2026-0816");
            var vm = Vm(new List<string>());
            MessageBoxes.Of(() => Auswaehlen(vm, "RE-0816.pdf"));
            MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null));
            Assert.Equal(1, Anzahl("RE-2026-0816"));

            // The same invoice number under a new file name, so only the duplicate check can stop
            // the booking.
            Rechnung("RE-0816-Kopie.pdf", "RE-2026-0816");
            // Refreshes the file list so the new PDF can be selected.
            MessageBoxes.Of(() => vm.ActualizeFolderCommand.Execute(null));
            MessageBoxes.Of(() => Auswaehlen(vm, "RE-0816-Kopie.pdf"));
            // MESSAGEBOX_ANSWER makes the message box answer No to the duplicate question, and the
            // variable is cleared in finally so later tests get the default answer.
            Environment.SetEnvironmentVariable("MESSAGEBOX_ANSWER", "No");
            List<string> meldungen;
            try { meldungen = MessageBoxes.Of(() => vm.VerbuchenCommand.Execute(null)); }
            finally { Environment.SetEnvironmentVariable("MESSAGEBOX_ANSWER", null); }

            // The message names the invoice number and supplier of the existing booking.
            Assert.Contains(meldungen, m => m.StartsWith("Duplikat gefunden mit RNr.: RE-2026-0816 und LiefNr.: 0070090"));
            Assert.Equal(1, Anzahl("RE-2026-0816"));
            // A refused booking leaves the file in the folder, unlike a successful one.
            Assert.True(File.Exists(Path.Combine(ordner, "RE-0816-Kopie.pdf")));
        }
    }
}
