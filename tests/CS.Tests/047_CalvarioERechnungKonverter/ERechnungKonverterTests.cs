/*
 * Runs the XRechnung and ZUGFeRD converters end to end and checks the verdicts, the output and
 * report files and the extracted invoice values. A test builds inputs from one sample invoice, in
 * some cases with a single string replaced so that a business rule breaks or a ZUGFeRD PDF is
 * built around it. The converters report through a Completed event, which Run turns into a
 * blocking call. Validation-report parsing and the standard-XML parser are also tested directly on
 * hand-written XML.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using Calvario.ERechnungKonverter;
using CS.Tests.Shared;
using Microsoft.Extensions.Logging.Abstractions;
using Syncfusion.Pdf;
using Syncfusion.Pdf.Interactive;
using Xunit;

namespace CS.Tests.ERechnungKonverter
{
    /// <summary>
    /// Validates and converts e-invoices through 047's converters, which start the Java tools of their tools folder
    /// (%ProgramData%\Calvario\Client\Velvelor\Shared\Calvario.ERechnungKonverter): the stand-ins built by build.sh into
    /// stubs/ERechnungTools/bin are installed there first, as the setup installs the real ones.
    /// </summary>
    public class ERechnungKonverterTests
    {
        /// <summary>
        /// Resolved next to the test assembly, so the sample has to be copied into the build
        /// output.
        /// </summary>
        static readonly string Sample = Path.Combine(Path.GetDirectoryName(typeof(ERechnungKonverterTests).Assembly.Location), "047_CalvarioERechnungKonverter", "xrechnung.xml");
        readonly KonverterSettings settings;

        /// <summary>
        /// The static constructor runs once, before the first test of the class. It copies the
        /// converter, validator and ZUGFeRD trees with their relative paths; bin.Length + 1 also
        /// drops the separator after bin. Existing files are overwritten.
        /// </summary>
        static ERechnungKonverterTests()
        {
            string tools = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Calvario", "Client", "Velvelor", "Shared", "Calvario.ERechnungKonverter");
            string bin = Path.Combine(SqlServerStandIn.RepoRoot, "stubs", "ERechnungTools", "bin");
            foreach (var file in new[] { "converter", "validator", "ZUGFeRD" }.SelectMany(d => Directory.GetFiles(Path.Combine(bin, d), "*", SearchOption.AllDirectories)))
            {
                string target = Path.Combine(tools, file.Substring(bin.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(target));
                File.Copy(file, target, true);
            }
        }

        /// <summary>
        /// xUnit creates one instance per test, so each test gets its own out and reports folders,
        /// and assertions on the report folder see only that test's files.
        /// </summary>
        public ERechnungKonverterTests()
        {
            string dir = Path.Combine(Path.GetTempPath(), "erk" + Guid.NewGuid().ToString("N"));
            settings = new KonverterSettings { OutputFolder = Path.Combine(dir, "out"), ReportFolder = Path.Combine(dir, "reports") };
            Directory.CreateDirectory(settings.OutputFolder);
            Directory.CreateDirectory(settings.ReportFolder);
        }

        /// <summary>
        /// Subscribes before starting, so a Completed event raised during start is not missed. It
        /// waits up to 2 minutes and returns the event's result.
        /// </summary>
        static KonverterResult Run(Action<EventHandler<KonverterResult>> subscribe, Action start)
        {
            KonverterResult result = null;
            var done = new ManualResetEvent(false);
            subscribe((s, e) => { result = e; done.Set(); });
            start();
            Assert.True(done.WaitOne(TimeSpan.FromMinutes(2)), "no Completed event");
            return result;
        }

        /// <summary>
        /// Two overloads because the two converter types are unrelated, each with its own Completed
        /// event and KonvertierenStart.
        /// </summary>
        static KonverterResult Convert(XRechnungKonverter k, string file) => Run(h => k.Completed += h, () => k.KonvertierenStart(file));
        static KonverterResult Convert(ZUGFerdKonverter k, string file) => Run(h => k.Completed += h, () => k.KonvertierenStart(file));

        /// <summary>
        /// Writes a copy of the sample into the test's temp folder, the parent of out. Replace
        /// changes every occurrence of from, for example 1190.00 → 1200.00 in GrandTotalAmount.
        /// </summary>
        string Invoice(string name, string from = null, string to = null)
        {
            string path = Path.Combine(Path.GetDirectoryName(settings.OutputFolder), name);
            string xml = File.ReadAllText(Sample);
            File.WriteAllText(path, from == null ? xml : xml.Replace(from, to));
            return path;
        }

        /// <summary>
        /// A blank one-page PDF with the invoice attached under invoiceName plus a one-byte
        /// Aufmass.txt. The file is always named zugferd.pdf, so reports come out as
        /// zugferd-report.html.
        /// </summary>
        string ZugferdPdf(string invoiceName, string from = null, string to = null)
        {
            string path = Path.Combine(Path.GetDirectoryName(settings.OutputFolder), "zugferd.pdf");
            var doc = new PdfDocument();
            doc.Pages.Add();
            doc.Attachments.Add(new PdfAttachment(invoiceName, File.ReadAllBytes(Invoice(invoiceName, from, to))));
            doc.Attachments.Add(new PdfAttachment("Aufmass.txt", new byte[] { 65 }));
            doc.Save(path);
            return path;
        }

        [Fact]
        public void XRechnung_ValidatedConvertedAndRead()
        {
            var result = Convert(new XRechnungKonverter(NullLogger.Instance, settings), Sample);

            Assert.Equal(ConvertResult.Ok, result.ConvertResult);
            Assert.Equal(XRechnungType.CII, result.InvoiceType);
            // Both output files are named after the input file; index 1 is the HTML view.
            Assert.Equal(new[] { "xrechnung.stdxml", "xrechnung.html" }, result.OutputFiles.Select(Path.GetFileName));
            Assert.Contains("Dachrinne Zink 333 mm", File.ReadAllText(result.OutputFiles[1]));
            // A valid invoice leaves the report folder empty.
            Assert.Empty(Directory.GetFiles(settings.ReportFolder));
            var v = result.InvoiceValues;
            // These values come from the sample's contents.
            Assert.Equal(("RE-2026-0815", new DateTime(2026, 11, 30), 1190.0, 19.0), (v.RechnungsNr, v.Rechnungsdatum, v.Rechnungsbetrag, v.Mwst));
            Assert.Equal(("Spenglerei Maier GmbH", "DE123456789", "Blechweg 3", "30159", "Hannover", "0511 4711", "rechnung@maier.example"),
                (v.LieferantName, v.LieferantUStID, v.LieferantAdresse1, v.LieferantPLZ, v.LieferantOrt, v.LieferantTelefon, v.LieferantMail));
            Assert.Equal(("04011000-12345-67", "P-2026-17", "Zahlbar innerhalb 14 Tagen ohne Abzug", EInvoiceValues.ArtDerRechnung.Rechnung),
                (v.EigenKundenNr, v.ProjektNr, v.Zahlungsbedingungen, v.Rechnungsart));
        }

        [Fact]
        public void XRechnung_CreateHTML_WritesTheViewWithoutValues()
        {
            // as the viewer (037) sets it up: its result folders are not created beforehand
            string path = Path.Combine(Path.GetTempPath(), "erk" + Guid.NewGuid().ToString("N"), "XRechnungViewer");
            // The Ok result and the existing HTML file show that CreateHTML copes when these
            // folders do not exist yet.
            var k = new XRechnungKonverter(NullLogger.Instance, new KonverterSettings { OutputFolder = Path.Combine(path, "Results"), ReportFolder = Path.Combine(path, "ErrorReports") });
            var result = Run(h => k.Completed += h, () => k.CreateHTML(Sample));

            Assert.Equal(ConvertResult.Ok, result.ConvertResult);
            Assert.True(File.Exists(result.OutputFiles.Single(f => f.EndsWith(".html"))));
            // CreateHTML only writes the view and reads no invoice values.
            Assert.Null(result.InvoiceValues);
        }

        [Fact]
        public void XRechnung_BrokenRule_NotValid_ReportKeptUnderThePlainName()
        {
            // The name contains a space, and the report keeps it: "rechnung 2-report.html".
            // Changing only the total breaks rule BR-CO-15.
            string file = Invoice("rechnung 2.xml", "<ram:GrandTotalAmount>1190.00", "<ram:GrandTotalAmount>1200.00");

            var result = Convert(new XRechnungKonverter(NullLogger.Instance, settings), file);

            Assert.Equal(ConvertResult.NotValid, result.ConvertResult);
            Assert.Empty(result.OutputFiles);
            Assert.Equal(new[] { "rechnung 2-report.html" }, Directory.GetFiles(settings.ReportFolder).Select(Path.GetFileName));
            Assert.Contains("BR-CO-15", File.ReadAllText(Path.Combine(settings.ReportFolder, "rechnung 2-report.html")));
        }

        [Theory]
        [InlineData("<rep:noScenarioMatched/><rep:assessment><rep:accept/></rep:assessment>", false, XRechnungType.None)]
        [InlineData("<rep:scenarioMatched><s:scenario><s:name>XRechnung CII</s:name></s:scenario></rep:scenarioMatched><rep:assessment><rep:reject/></rep:assessment>", false, XRechnungType.None)]
        [InlineData("<rep:scenarioMatched><s:scenario><s:name>XRechnung UBL Creditnote</s:name></s:scenario></rep:scenarioMatched><rep:assessment><rep:accept/></rep:assessment>", true, XRechnungType.UBL_Creditnote)]
        [InlineData("<rep:scenarioMatched><s:scenario><s:name>XRechnung UBL Invoice</s:name></s:scenario></rep:scenarioMatched><rep:assessment><rep:accept/></rep:assessment>", true, XRechnungType.UBL_Invoice)]
        public void CheckValidationResult_VerdictAndTypeFromTheReport(string body, bool valid, XRechnungType type)
        {
            // A hand-written report. No matched scenario or a reject gives false and None; an
            // accepted scenario is mapped by its name to the invoice type.
            string report = Path.Combine(settings.ReportFolder, "r-report.xml");
            File.WriteAllText(report, "<rep:report xmlns:rep=\"http://www.xoev.de/de/validator/varl/1\" xmlns:s=\"http://www.xoev.de/de/validator/framework/1/scenarios\">" + body + "</rep:report>");

            Assert.Equal(valid, new XRechnungKonverter(NullLogger.Instance, settings).CheckValidationResult("r.xml", report, out var actual));
            Assert.Equal(type, actual);
        }

        [Fact]
        public void ZUGFeRD_Pdf_CheckedConvertedAndRead_AttachmentsListed()
        {
            string pdf = ZugferdPdf("factur-x.xml");
            var k = new ZUGFerdKonverter(NullLogger.Instance, settings);

            // With the attachment named factur-x.xml the format reads Factur_X; with xrechnung.xml
            // (see below) it reads ZUGFeRD21.
            Assert.Equal(EInvoiceValues.ERechnungFormat.Factur_X, k.CheckPDFForZUGFeRD(pdf));
            var result = Convert(k, pdf);

            // the XML part is valid; the PDF made here is no PDF/A-3, which Mustang reports (the run goes on)
            Assert.Equal(ConvertResult.PDFNotValid, result.ConvertResult);
            Assert.Contains("PDF/A-3", File.ReadAllText(Path.Combine(settings.ReportFolder, "zugferd-report.html")));
            Assert.Equal(new[] { "zugferd.stdxml" }, result.OutputFiles.Select(Path.GetFileName));
            // Values are read even though the PDF part failed.
            Assert.Equal(("RE-2026-0815", 1190.0), (result.InvoiceValues.RechnungsNr, result.InvoiceValues.Rechnungsbetrag));
            Assert.Equal(new[] { "Aufmass.txt" }, result.InvoiceValues.ZUGFeRDAttachments);
        }

        [Fact]
        public void ZUGFeRD_Pdf_BrokenInvoice_NotValid()
        {
            // An empty invoice ID breaks BR-02, and no output is written.
            var result = Convert(new ZUGFerdKonverter(NullLogger.Instance, settings), ZugferdPdf("factur-x.xml", "<ram:ID>RE-2026-0815</ram:ID>", "<ram:ID></ram:ID>"));

            Assert.Equal(ConvertResult.NotValid, result.ConvertResult);
            Assert.Empty(result.OutputFiles);
            Assert.Contains("BR-02", File.ReadAllText(Path.Combine(settings.ReportFolder, "zugferd-report.html")));
        }

        [Fact]
        public void ZUGFeRD_PdfWithXRechnung_CheckedByTheValidator()
        {
            string pdf = ZugferdPdf("xrechnung.xml");
            var k = new ZUGFerdKonverter(NullLogger.Instance, settings);

            Assert.Equal(EInvoiceValues.ERechnungFormat.ZUGFeRD21, k.CheckPDFForZUGFeRD(pdf));
            var result = Convert(k, pdf);

            Assert.Equal(ConvertResult.Ok, result.ConvertResult);
            Assert.Equal("Spenglerei Maier GmbH", result.InvoiceValues.LieferantName);
        }

        [Fact]
        public void CheckJavaVersion_Java17_True() => Assert.True(new XRechnungKonverter(NullLogger.Instance, settings).CheckJavaVersion());

        [Theory]
        [InlineData(null, null)]
        [InlineData("<Invoice_number>7</Invoice_number>", "7|0001-01-01|Rechnung|")]
        [InlineData("<Invoice_number>8</Invoice_number><Invoice_issue_date>2026-12-01</Invoice_issue_date><Invoice_type_code>381</Invoice_type_code><VAT_BREAKDOWN><VAT_category_rate>7</VAT_category_rate></VAT_BREAKDOWN><DOCUMENT_TOTALS><Amount_due_for_payment>-53.50</Amount_due_for_payment></DOCUMENT_TOTALS><BUYER><Buyer_identifier>K9</Buyer_identifier></BUYER>", "8|2026-12-01|Gutschrift|K9")]
        // not subject to VAT: the breakdown has no rate
        [InlineData("<Invoice_number>9</Invoice_number><Invoice_issue_date>2026-12-02</Invoice_issue_date><VAT_BREAKDOWN/><DOCUMENT_TOTALS><Amount_due_for_payment>100.00</Amount_due_for_payment></DOCUMENT_TOTALS><Buyer_reference>K1</Buyer_reference>", "9|2026-12-02|Rechnung|K1")]
        public void InvoiceStandardXMLParser_Branches(string body, string expected)
        {
            // With a null body no file is written, and the parser is expected to return null for
            // the missing path.
            string file = Path.Combine(settings.OutputFolder, "s.stdxml");
            if (body != null) File.WriteAllText(file, "<invoice xmlns=\"urn:ce.eu:en16931:2017:xoev-de:kosit:standard:xrechnung-1\">" + body + "</invoice>");

            var v = new InvoiceStandardXMLParser(NullLogger.Instance).ReadInvoiceStandardXML(file);

            // A missing issue date shows as 0001-01-01. Type code 381 is expected to give
            // Gutschrift, and EigenKundenNr comes from Buyer_identifier or, failing that, from
            // Buyer_reference.
            Assert.Equal(expected, v == null ? null : $"{v.RechnungsNr}|{v.Rechnungsdatum:yyyy-MM-dd}|{v.Rechnungsart}|{v.EigenKundenNr}");
        }
    }
}
