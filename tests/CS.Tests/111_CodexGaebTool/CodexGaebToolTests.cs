/*
 * Runs the GAEB console program in process through Program.Main and checks its files, logs and
 * exit codes. Each test instance gets a new temp folder seeded with a REB sample and a takeoffs
 * XML. Run adds a fresh log file to the arguments and returns the exit code with the log text. The
 * exit codes checked are 1 for success, 2 for a failed command and 3 for a command line error.
 * Console.Out is put back after each run and in Dispose.
 */
using CS.Tests.CalvarioGAEB;
using CS.Tests.DravitiaREB;
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace CS.Tests.CodexGaebTool
{
    /// <summary>
    /// The console program converts a REB DA11 file to X31 with takeoffs and prints the row addresses
    /// of the result, and a GAEB XML file with formatted group labels to an offer; its exit codes (1 success, 3 command
    /// line error).
    /// </summary>
    public class CodexGaebToolTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test has its own folder, which
        /// Dispose deletes with its contents.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "codexgaebtool_" + Guid.NewGuid().ToString("N"));
        private readonly TextWriter _consoleOut = Console.Out;

        public CodexGaebToolTests()
        {
            Directory.CreateDirectory(_folder);
            File.WriteAllText(FilePath("in.d11"), RebProjectRoundTripTests.SampleReb);
            File.WriteAllText(FilePath("takeoffs.xml"), GaebServiceTests.TakeoffsXml);
        }

        public void Dispose()
        {
            Console.SetOut(_consoleOut);
            Directory.Delete(_folder, true);
        }

        private string FilePath(string name) => Path.Combine(_folder, name);

        /// <summary>
        /// Runs the program with its output in a log file and gives back the exit code and the log.
        /// </summary>
        private (int ExitCode, string Log) Run(params string[] args)
        {
            var log = FilePath(Guid.NewGuid().ToString("N") + ".log");
            // The log option names a new GUID file per call, so two runs in one test never read
            // each other's output. The header is hidden so the address commands leave only the
            // address in the log.
            var exitCode = global::CodexGaebTool.Program.Main(args.Concat(new[] { "--log=" + log, "--hideProgramHeader" }).ToArray());
            Console.SetOut(_consoleOut);
            // With no log file the log is empty rather than an exception, so a run that wrote
            // nothing still reports its exit code.
            return (exitCode, File.Exists(log) ? File.ReadAllText(log) : string.Empty);
        }

        [Fact]
        public void ConvertFileToX31AndPrintItsRowAddresses()
        {
            // The last row address passed here is 0002C0; the checks below expect out.x31 to start
            // at 0002D0 and end at 0002I0.
            var convert = Run("--command=ConvertFile", "--input=" + FilePath("in.d11"), "--output=" + FilePath("out.x31"),
                "--target=RebX31", "--quantityTakeoffsXml=" + FilePath("takeoffs.xml"), "--lastRebFileRowAddress=0002C0", "--bidderName=Bau GmbH");

            Assert.Equal(1, convert.ExitCode);
            Assert.Contains("Finished GAEB transformation", convert.Log);
            Assert.Contains("<Name1>Bau GmbH</Name1>", File.ReadAllText(FilePath("out.x31")));
            Assert.Equal("0002D0", Run("--command=GetFirstRebFileRowAddress", "--input=" + FilePath("out.x31")).Log.Trim());
            Assert.Equal("0002I0", Run("--command=GetLastRebFileRowAddress", "--input=" + FilePath("out.x31")).Log.Trim());
        }

        [Fact]
        public void GaebXmlWithFormattedGroupLabelsToOffer()
        {
            File.WriteAllText(FilePath("lv.x83"), GaebServiceTests.PricedX83);
            var convert = Run("--command=ConvertFile", "--input=" + FilePath("lv.x83"), "--output=" + FilePath("lv.x84"), "--target=GaebXml", "--exchangePhase=84");

            Assert.Equal(1, convert.ExitCode);
            var x84 = System.Xml.Linq.XDocument.Load(FilePath("lv.x84"));
            System.Xml.Linq.XNamespace ns = "http://www.gaeb.de/GAEB_DA_XML/DA84/3.3";
            Assert.Equal(3, x84.Descendants(ns + "Item").Count());
            // Value joins all text nodes under LblTx, so group labels that carry formatting
            // elements compare as plain text, in document order.
            Assert.Equal(new[] { "Erdarbeiten", "Betonarbeiten" }, x84.Descendants(ns + "BoQCtgy").Select(g => g.Element(ns + "LblTx").Value));
        }

        [Fact]
        public void CommandLineAndCommandErrors()
        {
            var console = new StringWriter();
            Console.SetOut(console);
            // Called without Run, so no log option is given and the parser's message lands in the
            // StringWriter; the missing input option alone yields exit code 3.
            Assert.Equal(3, global::CodexGaebTool.Program.Main(new[] { "--command=ConvertFile", "--output=x.d11", "--target=RebDA11" }));
            Assert.Contains("Required option 'input' is missing.", console.ToString());

            var failed = Run("--command=GetLastRebFileRowAddress", "--input=" + FilePath("missing.d11"));
            Assert.Equal(2, failed.ExitCode);
            Assert.Contains("Getting last row address from REB file failed", failed.Log);
        }
    }
}
