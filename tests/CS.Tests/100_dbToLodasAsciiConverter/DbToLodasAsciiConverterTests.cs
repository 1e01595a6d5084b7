/*
 * Runs the converter end to end through Program.Main, on input written into a fresh temp directory
 * for each test. The tests check the LODAS output sections and lines, the LuG header, lines and
 * ini copy, and the error file listing short lines. They also map each failure to its exit code
 * with no output file. One test builds ProgramController by hand with a writer whose ini copy
 * throws, to reach -5. The collection runs these tests one at a time, since Console.Out is shared
 * by the whole process.
 */
using System;
using System.IO;
using System.Linq;
using de.eltetor.dbToLodasAsciiConverter.controller;
using de.eltetor.dbToLodasAsciiConverter.controller.converter;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;
using de.eltetor.dbToLodasAsciiConverter.starter;
using Xunit;

namespace CS.Tests.DbToLodasAsciiConverter
{
    // The program writes to Console; these tests swap Console.Out, so they run alone.
    [CollectionDefinition("dbToLodasAsciiConverter console", DisableParallelization = true)]
    public class ConsoleCollection { }

    /// <summary>
    /// Runs the converter (parts 100, 108, 137, 152) from Program.Main on temp files.
    /// </summary>
    [Collection("dbToLodasAsciiConverter console")]
    public class DbToLodasAsciiConverterTests : IDisposable
    {
        // Fixed-width lines of 58 chars: Pnr 6, Erfassung 8, Abrechnung 8, Lohnart 4, Tag 2,
        // Stunden 6, Kostenstelle 8, Kostentraeger 12, Ausfallschluessel 3, Tagesanzahl 1.
        private const string Line1 = "0001232024030520240305010005  7.50KST4711 KTR000000001U  1";
        /// <summary>
        /// Field widths add up to 58: Lohnart 1000, Tag 31, Stunden 10.25 padded to six chars,
        /// Ausfallschluessel K, Tagesanzahl 0.
        /// </summary>
        private const string Line2 = "0001252024123120241231100031 10.25KST0815 KTR000000002K  0";
        /// <summary>
        /// Only 12 of the 58 chars, so the line is rejected and reported with both lengths.
        /// </summary>
        private const string ShortLine = "000124202403";

        /// <summary>
        /// A new GUID per instance keeps each test's files apart. Dispose deletes the directory
        /// with its contents.
        /// </summary>
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "lodas-" + Guid.NewGuid().ToString("N"));

        public DbToLodasAsciiConverterTests()
        {
            Directory.CreateDirectory(_dir);
        }

        public void Dispose()
        {
            Directory.Delete(_dir, true);
        }

        private string P(string name) => Path.Combine(_dir, name);

        /// <summary>
        /// Twelve strings in six pairs. The "count" case keeps only the first ten, which drops
        /// --target.
        /// </summary>
        private string[] Args(string input, string target) => new[]
        {
            "--berater", "4711", "--mandant", "12345", "--inputfile", input,
            "--outputfile", P("out.txt"), "--errorfile", P("err.txt"), "--target", target
        };

        private string WriteInput(params string[] lines)
        {
            File.WriteAllLines(P("in.txt"), lines);
            return P("in.txt");
        }

        /// <summary>
        /// Console.Out is restored in finally, so a throwing run does not leave later output
        /// captured here.
        /// </summary>
        private static int Run(Func<int> run, out string console)
        {
            var old = Console.Out;
            var writer = new StringWriter();
            Console.SetOut(writer);
            try { return run(); }
            finally { Console.SetOut(old); console = writer.ToString(); }
        }

        [Fact]
        public void Lodas_WritesSectionsAndOneLinePerGoodLine_AndListsRejectedLines()
        {
            // An empty line and a short line sit between the two good lines, and the exit code is
            // still 0.
            var rc = Run(() => Program.Main(Args(WriteInput(Line1, "", ShortLine, Line2), "lodas")), out _);

            Assert.Equal(0, rc);
            var output = File.ReadAllLines(P("out.txt"));
            // The first four lines must appear in exactly this order.
            Assert.Equal(new[] { "[Allgemein]", "Ziel=LODAS", "BeraterNr=4711", "MandantenNr=12345" }, output.Take(4));
            Assert.Contains("[Satzbeschreibung]", output);
            Assert.Contains("[Bewegungsdaten]", output);
            // 31 Dec 2024 lies in ISO week 1 of 2025.
            Assert.Equal(new[]
            {
                "20;123;01/03/2024;5;10;Di;7,50;U;100;KST4711;KTR000000001;",
                "20;125;01/12/2024;31;1;Di;10,25;K;1000;KST0815;KTR000000002;"
            }, output.Where(l => l.StartsWith("20;1")));
            // The empty line is skipped silently; only the short line is reported.
            var errors = File.ReadAllText(P("err.txt"));
            Assert.Contains(ShortLine + "  ->  actual Length: 12  ->  expected Length: 58 = Line to Short Exception", errors);
            Assert.DoesNotContain(Line1, errors);
        }

        [Fact]
        public void Lug_WritesHeaderAndOneLinePerBooking_AndCopiesIniBesideOutput()
        {
            var rc = Run(() => Program.Main(Args(WriteInput(Line1, Line2), "lug")), out _);

            Assert.Equal(0, rc);
            // The header period 03/2024 matches Line1's month. Tagesanzahl 1 and 0 become 1,00 and
            // 0,00.
            Assert.Equal(new[]
            {
                "4711;12345;03/2024",
                "123;5;U;100;7,50;1,00;;KST4711;KTR000000001",
                "125;31;K;1000;10,25;0,00;;KST0815;KTR000000002"
            }, File.ReadAllLines(P("out.txt")).Where(l => l.Length > 0));
            // With no rejected line, no error file is created at all.
            Assert.False(File.Exists(P("err.txt")));
            // The ini from lugFiles beside the program assembly must land byte for byte next to
            // the output file.
            var shippedIni = Path.Combine(Path.GetDirectoryName(typeof(Program).Assembly.Location), "lugFiles", "LuGIniFile.ini");
            Assert.Equal(File.ReadAllBytes(shippedIni), File.ReadAllBytes(P("LuGIniFile.ini")));
        }

        [Theory]
        [InlineData("count", -1, "( LODAS oder LUG )")]
        [InlineData("target", -2, "--target xyz")]
        [InlineData("dir", -3, "nodir")]
        [InlineData("file", -4, "missing.txt")]
        [InlineData("date", -99, "FormatException")]
        [InlineData("number", -99, "FormatException")]
        public void Run_MapsEachFailureToItsExitCode_AndWritesNoOutput(string fault, int expected, string printed)
        {
            var input = WriteInput(Line1);
            string[] args;
            // Traced: "date" replaces a digit of the Abrechnung date with X, and "number" sets
            // Tagesanzahl to x. Both then fail parsing with a FormatException, giving -99. "dir"
            // points into a missing directory and "file" at a missing file.
            switch (fault)
            {
                case "count": args = Args(input, "lodas").Take(10).ToArray(); break;
                case "target": args = Args(input, "xyz"); break;
                case "dir": args = Args(P("nodir/in.txt"), "lodas"); break;
                case "file": args = Args(P("missing.txt"), "lodas"); break;
                case "date": args = Args(WriteInput(Line1.Replace("20240305202403", "2024030520240X")), "lodas"); break;
                default: args = Args(WriteInput(Line1.Replace("KST4711 KTR000000001U  1", "KST4711 KTR000000001U  x")), "lodas"); break;
            }

            var rc = Run(() => Program.Main(args), out var console);

            Assert.Equal(expected, rc);
            Assert.Contains(printed, console);
            // No output file is left behind, even when the failure comes from the content of a
            // line.
            Assert.False(File.Exists(P("out.txt")));
        }

        [Fact]
        public void Lug_IniCopyFailure_ReturnsMinus5()
        {
            // Built with the same parts as the program except the writer builder, so only the ini
            // copy step changes.
            var controller = new ProgramController(new ArgsConverter(), new FailingCopyWriterBuilder(),
                new ReadFileService(), new LineConverter(), new BewegungsdatenRohDataRohDataConverter());

            var rc = Run(() => controller.Run(Args(WriteInput(Line1), "lug")), out var console);

            Assert.Equal(-5, rc);
            Assert.Contains("disk full", console);
        }

        private class FailingCopyWriterBuilder : IOutputWriterBuilder
        {
            public IOutputwriter Build(StarterArg starterArg)
            {
                // The cast holds because target "lug" yields the LuG writer. setCopyController
                // then replaces its copy step.
                var writer = (LuGStringBuilderOutPutWriter)new OutputWriterBuilder().Build(starterArg);
                writer.setCopyController(new FailingCopy());
                return writer;
            }
        }

        private class FailingCopy : ICopyController
        {
            /// <summary>
            /// The exception's message is what the test finds on the console next to exit code -5.
            /// </summary>
            public void CopyWrapper(string source, string target) => throw new IOException("disk full");
        }
    }
}
