// WinReport (130) from its start, as the suite calls it (WinReportHelper): "mono WinReport.exe Name=Value …" in a process
// of its own, the Velvelor folder from HKLM\Software\Codex\Pfade, the form lists in Listen\cdformula.001, data from an XML
// file or from the SQL Server stand-in; List & Label is the stand-in in stubs/ListLabel.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Data.SqlClient;
using System.Xml.Linq;
using CS.Tests.Shared;
using iTextSharp.text;
using iTextSharp.text.pdf;
using Microsoft.Win32;
using Xunit;

namespace CS.Tests.WinReportTests
{
    public class WinReportTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance of this class for every test, so each test gets its own
        /// folder under the temp path, and Dispose removes it again.
        /// </summary>
        readonly string _dir = Path.Combine(Path.GetTempPath(), "winreport-" + Guid.NewGuid().ToString("N"));
        string Velvelor => Path.Combine(_dir, "velvelor");
        string FormulaFile => Path.Combine(Velvelor, "Listen", "cdformula.001");

        public WinReportTests()
        {
            // The Listen folder has to exist before the formula file is written below, because
            // File.WriteAllText does not create missing folders.
            Directory.CreateDirectory(Path.Combine(Velvelor, "Listen"));
            // The Velvelor value is written into the 32-bit view of HKLM and is not removed in
            // Dispose, so each test overwrites it with its own folder before it starts the
            // executable.
            using (var key = RegistryKey.OpenBaseKey(RegistryHive.LocalMachine, RegistryView.Registry32).CreateSubKey(@"Software\Codex\Pfade"))
                key.SetValue("Velvelor", Velvelor);
            // Seeds one section for module 2001 with entry 3 named "Eigene Liste"; the first
            // ModusG test expects exactly this entry back, with OrderId 3 and IsDefault false.
            File.WriteAllText(FormulaFile, "[WinPlaner Arbeitseinteilung_A4 WinReport2001]\r\n3=Eigene Liste,/lists/eigene.lst,0\r\n");
        }

        public void Dispose() => Directory.Delete(_dir, true);

        /// <summary>
        /// Starts the executable under mono, waits for it to end and returns its exit code together
        /// with everything it wrote to stderr; stdout is read only so that it is drained.
        /// </summary>
        static (int Exit, string Err) Run(params string[] args)
        {
            var exe = Path.Combine(SqlServerStandIn.RepoRoot, "130_Classes", "src", "bin", "Debug", "net48", "WinReport.exe");
            // Each argument is wrapped in double quotes, so a Name=Value pair whose path contains
            // spaces still reaches the program as one argument.
            var psi = new ProcessStartInfo("mono", "\"" + exe + "\" " + string.Join(" ", args.Select(a => "\"" + a + "\"")))
            { UseShellExecute = false, RedirectStandardError = true, RedirectStandardOutput = true };
            // MONO_IOMAP=all makes Mono map Windows-style paths, meaning backslashes and file
            // names that differ in case, onto the file system.
            psi.EnvironmentVariables["MONO_IOMAP"] = "all";
            using (var p = Process.Start(psi))
            {
                // Stderr is read asynchronously while stdout is read to its end; reading both
                // pipes one after the other could block when the child fills the pipe that is not
                // being read.
                var err = p.StandardError.ReadToEndAsync();
                p.StandardOutput.ReadToEnd();
                // A run that takes longer than two minutes fails the test here instead of hanging
                // the suite.
                Assert.True(p.WaitForExit(120000));
                return (p.ExitCode, err.Result);
            }
        }

        [Fact]
        public void ModusG_lists_the_form_files_of_a_company()
        {
            var xmlOut = Path.Combine(_dir, "ReportFiles.xml");
            var (exit, _) = Run("Modus=G", "Modul=2001", "FirmenNr=1", "XMLOut=" + xmlOut);

            Assert.Equal(0, exit);
            // Single() also checks that module 2001 has exactly the one seeded entry and no
            // defaults added.
            var entry = XDocument.Load(xmlOut).Descendants("ReportFile").Single();
            Assert.Equal("Eigene Liste", entry.Element("ReportName").Value);
            Assert.Equal("3", entry.Element("OrderId").Value);
            Assert.Equal("false", entry.Element("IsDefault").Value);
        }

        [Fact]
        public void ModusG_writes_the_default_forms_of_an_empty_section_first_and_Alle_lists_every_module()
        {
            var xmlOut = Path.Combine(_dir, "ReportFiles.xml");
            // The seeded file has no section for module 2013, so this run has to write its default
            // forms there first.
            Assert.Equal(0, Run("Modus=G", "Modul=2013", "FirmenNr=1", "XMLOut=" + xmlOut).Exit);
            var entry = XDocument.Load(xmlOut).Descendants("ReportFile").Single();
            Assert.Equal("Standard", entry.Element("ReportName").Value);
            // The default section header is appended to cdformula.001 itself, so later runs find
            // it in the file.
            Assert.Contains("[WinPlaner Arbeitseinteilung_A3 WinReport2013]", File.ReadAllText(FormulaFile));

            Assert.Equal(0, Run("Modus=G", "Modul=Alle", "FirmenNr=1", "XMLOut=" + xmlOut).Exit);
            // With Modul=Alle, every entry carries its module in ReportModul; Distinct collapses
            // modules that have several entries before they are counted.
            var modules = XDocument.Load(xmlOut).Descendants("ReportModul").Select(m => m.Value).Distinct().ToList();
            Assert.Contains("2001", modules);
            Assert.Contains("3008", modules);
            Assert.True(modules.Count > 40);
        }

        [Fact]
        public void ModusE_exports_the_data_of_an_XML_file_to_PDF_through_the_stand_in()
        {
            var xml = Path.Combine(_dir, "geraete.xml");
            // The Variablen element holds the report's variables, and each Geraet element is one
            // data record.
            File.WriteAllText(xml, "<Report><Variablen><Firma>Muster Bau GmbH</Firma></Variablen>" +
                "<Geraet><Nummer>G-100</Nummer><Bezeichnung>Rüttelplatte</Bezeichnung></Geraet>" +
                "<Geraet><Nummer>G-101</Nummer><Bezeichnung>Betonmischer</Bezeichnung></Geraet></Report>");
            var lst = Path.Combine(_dir, "Barcodeliste.lst");
            File.WriteAllText(lst, "layout");
            // The "out" folder is not created by the test, so the run has to create missing
            // folders of ExportFile itself.
            var pdf = Path.Combine(_dir, "out", "geraete.pdf");

            var (exit, _) = Run("Modul=4002", "Modus=E", "FirmenNr=1", "ReportFile=" + lst, "XML=" + xml, "ExportFile=" + pdf, "ExportFileFormat=PDF");

            Assert.Equal(0, exit);
            using (var doc = UglyToad.PdfPig.PdfDocument.Open(pdf))
            {
                // The words of each page are joined with single spaces and the pages with
                // newlines, so a name made of several words, such as the Firma value, is found as
                // one phrase.
                var text = string.Join("\n", doc.GetPages().Select(p => string.Join(" ", p.GetWords().Select(w => w.Text))));
                Assert.Contains("Muster Bau GmbH", text);
                Assert.Contains("G-101", text);
                Assert.Contains("Betonmischer", text);
            }
        }

        [Fact]
        public void ModusE_in_lower_case_exports_like_upper_case()
        {
            var xml = Path.Combine(_dir, "geraete.xml");
            File.WriteAllText(xml, "<Report><Variablen><Firma>Muster Bau GmbH</Firma></Variablen>" +
                "<Geraet><Nummer>G-100</Nummer><Bezeichnung>Rüttelplatte</Bezeichnung></Geraet></Report>");
            var lst = Path.Combine(_dir, "Barcodeliste.lst");
            File.WriteAllText(lst, "layout");
            var pdf = Path.Combine(_dir, "geraete.pdf");

            // Modus is given in lower case here; the test expects the same result as with "E".
            var (exit, err) = Run("Modul=4002", "Modus=e", "FirmenNr=1", "ReportFile=" + lst, "XML=" + xml, "ExportFile=" + pdf, "ExportFileFormat=PDF");

            // Passing err as the message shows the program's stderr when the exit code is not 0.
            Assert.True(exit == 0, err);
            Assert.True(File.Exists(pdf));
        }

        [Fact]
        public void ModusE_writes_an_export_file_named_without_a_folder_into_the_working_folder()
        {
            var xml = Path.Combine(_dir, "geraete.xml");
            File.WriteAllText(xml, "<Report><Variablen><Firma>Muster Bau GmbH</Firma></Variablen>" +
                "<Geraet><Nummer>G-100</Nummer><Bezeichnung>Rüttelplatte</Bezeichnung></Geraet></Report>");
            var lst = Path.Combine(_dir, "Barcodeliste.lst");
            File.WriteAllText(lst, "layout");
            var cwd = Environment.CurrentDirectory;
            // The child process is started without a WorkingDirectory and so inherits this
            // process's current directory; the finally block restores it, because the setting
            // applies to the whole test process.
            Environment.CurrentDirectory = _dir;
            try
            {
                var (exit, err) = Run("Modul=4002", "Modus=E", "FirmenNr=1", "ReportFile=" + lst, "XML=" + xml, "ExportFile=geraete.pdf", "ExportFileFormat=PDF");
                Assert.True(exit == 0, err);
            }
            finally { Environment.CurrentDirectory = cwd; }
            // The check uses the full path after the directory is restored, which proves that the
            // bare file name resolved against the test folder.
            Assert.True(File.Exists(Path.Combine(_dir, "geraete.pdf")));
        }

        [Fact]
        public void A_missing_required_parameter_or_an_unknown_format_gives_its_message()
        {
            var lst = Path.Combine(_dir, "Barcodeliste.lst");
            File.WriteAllText(lst, "layout");
            var xml = Path.Combine(_dir, "leer.xml");
            File.WriteAllText(xml, "<Report><Variablen><Firma>X</Firma></Variablen></Report>");

            // Everything except ExportFile is given, so only the missing ExportFile can cause exit
            // code 255 and the message.
            var noExport = Run("Modul=4002", "Modus=E", "FirmenNr=1", "ReportFile=" + lst, "XML=" + xml, "ExportFileFormat=PDF");
            Assert.Equal(255, noExport.Exit);
            Assert.Contains("Parameter 'ExportFile' fehlt.", noExport.Err);

            // Only the message is checked for the missing Modul; the exit code is not asserted.
            var noModul = Run("Modus=E", "FirmenNr=1");
            Assert.Contains("Parameter 'Modul' fehlt.", noModul.Err);

            var badFormat = Run("Modul=4002", "Modus=E", "FirmenNr=1", "ReportFile=" + lst, "XML=" + xml, "ExportFile=" + Path.Combine(_dir, "x.pdf"), "ExportFileFormat=PDFX");
            // The expected text matches the program's message letter for letter, as it is written
            // to stderr.
            Assert.Contains("Ungüliger Wert für Parameter 'ExportFileFormat': PDFX", badFormat.Err);

            var notSupported = Run("Modul=3008", "Modus=P", "FirmenNr=1", "ReportFile=" + lst);
            // The ReportFile is the same .lst file; the refusal comes from the combination of
            // Modus P with module 3008.
            Assert.Contains("Der Modus \"P\" wird von diesem Bericht (Modul: 3008) nicht unterstützt.", notSupported.Err);
        }

        [Fact]
        public void A_PDF_form_is_filled_with_the_project_from_the_database()
        {
            // Each argument maps a database name to the SQL script that creates it; the run with
            // FirmenNr=1 reads its project from Velvelor001.
            using (var sql = new SqlServerStandIn("Velvelor=db/Velvelor.sql", "Velvelor001=db/VelvelorFirma.sql"))
            {
                using (var con = new SqlConnection(sql.ConnectionString("Velvelor001")))
                using (var cmd = new SqlCommand("INSERT INTO Projek_Vormaske (PrjNr, HNr, HName1, HStraße, HPLZ, HOrt, BAdresse) " +
                    "VALUES ('4711', 'K100', 'Muster Bau GmbH', 'Hauptstr. 1', '12345', 'Musterstadt', 'Baustelle Nord')", con))
                { con.Open(); cmd.ExecuteNonQuery(); }
                var form = Path.Combine(_dir, "Arbeitsauftrag.pdf");
                var doc = new Document(PageSize.A4);
                var writer = PdfWriter.GetInstance(doc, new FileStream(form, FileMode.Create));
                doc.Open();
                doc.Add(new Paragraph("Arbeitsauftrag"));
                // Fields are 40 points high and start 60 points apart, so they sit at y = 700, 640
                // and 580 with 20 points of space between them.
                float y = 700;
                foreach (var name in new[] { "Bauvorhaben", "Auftraggeber_Adresse", "Reparatur" })
                {
                    // The field names are the names the run fills; each one becomes an AcroForm
                    // text field on the page.
                    writer.AddAnnotation(new TextField(writer, new Rectangle(100, y, 500, y + 40), name).GetTextField());
                    y -= 60;
                }
                doc.Close();
                var pdf = Path.Combine(_dir, "auftrag.pdf");

                // The output is read back through AcroFields below, so with FormFlattening=0 the
                // filled values have to stay form fields.
                var (exit, err) = Run("Modul=3008", "Modus=E", "FirmenNr=1", "SQLServer=" + sql.DataSource, "SQLUser=sa", "SQLPasswort=" + SqlServerStandIn.Password,
                                      "PrjRepNr=4711", "ReportFile=" + form, "PDF=" + pdf, "FormFlattening=0");

                Assert.True(exit == 0, err);
                var fields = new PdfReader(pdf).AcroFields;
                Assert.Equal("Baustelle Nord", fields.GetField("Bauvorhaben"));
                // The address field begins with HName1 and contains HPLZ and HOrt joined by a
                // space: 12345 and Musterstadt give "12345 Musterstadt".
                Assert.StartsWith("Muster Bau GmbH", fields.GetField("Auftraggeber_Adresse"));
                Assert.Contains("12345 Musterstadt", fields.GetField("Auftraggeber_Adresse"));
                // The inserted row sets no value for a repair, and the field is expected to read
                // "Nein".
                Assert.Equal("Nein", fields.GetField("Reparatur"));
            }
        }
    }
}
