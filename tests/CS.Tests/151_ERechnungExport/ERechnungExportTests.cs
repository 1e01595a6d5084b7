/*
 * Checks the e-invoice export view model against the DMS fixture. The constructor files one
 * outgoing invoice, one credit note and one incoming invoice for customer 20001 and order P7. Each
 * test builds a MainVM for firm 1 with in-memory settings and runs ActualizeCommand to list the
 * invoices. It may then run ExportCommand, collecting the texts of the message boxes it shows
 * through MessageBoxes.Of.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using CS.Tests.DMS;
using CS.Tests.Shared;
using ERechnungExport;
using Xunit;

namespace CS.Tests.ERechnungExportTests
{
    /// <summary>
    /// 151's view model as App joins it (DatabaseFunction, IniDateien, the DMS from DokumentenmanagementFactory) lists the
    /// e-invoices of the period from the DMS and exports the selected ones; its WinForms message boxes are read and closed.
    /// The settings (061 UserDbSettings, Microsoft.Data.SqlClient, which Mono can't run) are kept in memory here.
    /// </summary>
    [Collection("Outlook stand-in")]
    public class ERechnungExportTests : IClassFixture<DmsFixture>
    {
        readonly DmsFixture f;
        /// <summary>
        /// Every test gets a fresh, unique folder name, so files from one export never reach
        /// another test's folder.
        /// </summary>
        readonly string folder = Path.Combine(Path.GetTempPath(), "erexport" + Guid.NewGuid().ToString("N"));

        public ERechnungExportTests(DmsFixture fixture)
        {
            f = fixture;
            // The constructor runs once per test but the fixture is shared. Once category I05
            // exists, the categories, the address and the three documents are not added again.
            if (f.Dms.GetKategorie("I05") != null) return;
            foreach (var (id, name) in new[] { ("I05", "Ausgangsrechnungen"), ("I06", "Gutschriften"), ("I65", "Eingangsrechnungen") })
                f.Dms.HauptkategorieSpeichern(id, name, false, "", false, false);
            // The address row supplies the name that the listing shows for customer 20001.
            f.Execute("Velvelor001", "INSERT INTO SKunde_Adressen (KundenNr, Name1) VALUES ('20001', 'Bauunternehmen Schulz KG')");
            foreach (var (file, kategorie) in new[] { ("RE-1.xml", "I05"), ("GS-1.pdf", "I06"), ("ER-1.pdf", "I65") })
                Assert.NotEqual("", f.Dms.DokumentHinzufuegen(1, f.NeueDatei(file, "Inhalt " + file), kategorie, "Beleg " + file, "", "", auftragKey: "P7", kundeID: "20001"));
        }

        /// <summary>
        /// The last argument chooses outgoing (true) or incoming (false) invoices.
        /// </summary>
        MainVM Vm(bool ausgang) => new MainVM(new DatabaseFunction(f.Sql.DataSource, SqlServerStandIn.User, SqlServerStandIn.Password, 1), 1, 1,
            new IniDateien(f.VelvelorPfad), new MemorySettings(), new MemorySettings(), f.Dms, null, ausgang);

        [Fact]
        public void Actualize_ListsTheOutgoingInvoices_ExportMovesTheSelectedToTheFolder()
        {
            var vm = Vm(true);
            vm.ActualizeCommand.Execute(null);

            Assert.Equal(new[] { "GS-1.pdf", "RE-1.xml" }, vm.Invoices.Select(i => i.FileName).OrderBy(n => n));
            // The listing shows the customer number with a leading K, the name from
            // SKunde_Adressen and the order key given when the document was filed.
            Assert.All(vm.Invoices, i => Assert.Equal(("K20001", "Bauunternehmen Schulz KG", "P7"), (i.AdressNr, i.AdressName, i.AuftragsNr)));

            Directory.CreateDirectory(folder);
            // The existing file triggers the question about deleting files. Closing the box
            // without an answer keeps the old file, and the export writes the same name as "RE-1
            // 1.xml".
            File.WriteAllText(Path.Combine(folder, "RE-1.xml"), "alt");
            vm.FolderPath = folder;
            foreach (var i in vm.Invoices) vm.SelectedInvoices.Add(i);
            var messages = MessageBoxes.Of(() => vm.ExportCommand.Execute(null));

            Assert.Equal(new[] { "Der Ausgabeordner enthält bereits Dateien. Sollen diese gelöscht werden?", "Die Rechnungen wurden erfolgreich exportiert." }, messages);
            Assert.Equal(new[] { "GS-1.pdf", "RE-1 1.xml", "RE-1.xml" }, Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(n => n));
            Assert.Equal("Inhalt RE-1.xml", File.ReadAllText(Path.Combine(folder, "RE-1 1.xml")));
        }

        [Fact]
        public void Actualize_Incoming_ListsOnlyI65()
        {
            var vm = Vm(false);
            vm.ActualizeCommand.Execute(null);

            Assert.Equal(new[] { "ER-1.pdf" }, vm.Invoices.Select(i => i.FileName));
        }

        [Theory]
        [InlineData("", false, "Bitte wählen Sie einen Ausgabeordner.")]
        [InlineData("/nicht/da", true, "Bitte wählen Sie einen gültigen Ausgabeordner.")]
        [InlineData(null, false, "Bitte wählen Sie Rechnungen zum Exportieren aus.")]
        public void Export_WithoutFolderOrSelection_OnlyTellsSo(string path, bool selected, string message)
        {
            var vm = Vm(true);
            vm.ActualizeCommand.Execute(null);
            Directory.CreateDirectory(folder);
            // With null, the existing empty folder is used, so the missing selection is what
            // produces the message.
            vm.FolderPath = path ?? folder;
            if (selected) vm.SelectedInvoices.Add(vm.Invoices[0]);

            Assert.Equal(new[] { message }, MessageBoxes.Of(() => vm.ExportCommand.Execute(null)));
            // None of the three cases writes a file.
            Assert.Empty(Directory.GetFiles(folder));
        }
    }
}
