/*
 * Runs CodexExcelTool.exe under mono from the test output folder and checks its exit code. One
 * test converts the workbook Artikel.xlsx into a CSV in a folder that does not exist yet. Five
 * argument lists must fail.
 */
using System;
using System.Diagnostics;
using System.IO;
using Xunit;

namespace CS.Tests.CodexExcelTool
{
    /// <summary>Runs CodexExcelTool.exe as its callers do (Name=Value arguments) on a workbook made for the test.</summary>
    public class CodexExcelToolTests
    {
        private static readonly string Dir = Path.GetDirectoryName(typeof(CodexExcelToolTests).Assembly.Location);

        private static int Run(string args)
        {
            var p = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(Dir, "CodexExcelTool.exe") + "\" " + args) { UseShellExecute = false, RedirectStandardError = true });
            // Standard error is read to the end before WaitForExit, so the tool cannot block on a
            // full pipe.
            p.StandardError.ReadToEnd();
            p.WaitForExit();
            return p.ExitCode;
        }

        [Fact]
        public void ConvertExcelToCsv_WritesTheRowsSemicolonSeparated()
        {
            string outDir = Path.Combine(Path.GetTempPath(), "cet" + Guid.NewGuid().ToString("N"), "neu");

            int exitCode = Run("Action=convertexceltocsv \"ExcelFilePath=" + Path.Combine(Dir, "052_CodexExcelTool", "Artikel.xlsx") + "\" \"OutputDirectory=" + outDir + "\" CsvFileName=artikel.csv");

            Assert.Equal(0, exitCode);
            // A value that contains the separator is quoted, and the price keeps a decimal point.
            Assert.Equal(new[] { "Artikel;Menge;Preis", "\"Fenster; weiß\";2;199.5", "Tür;1;450" }, File.ReadAllLines(Path.Combine(outDir, "artikel.csv")));
        }

        /// <summary>
        /// Unix reports an exit code of -1 as 255, because only its low byte is kept.
        /// </summary>
        [Theory]
        [InlineData("ExcelFilePath=x.xlsx OutputDirectory=/tmp CsvFileName=a.csv")]
        [InlineData("Action=Unbekannt")]
        [InlineData("Action=ConvertExcelToCsv OutputDirectory=/tmp CsvFileName=a.csv")]
        [InlineData("Action=ConvertExcelToCsv ExcelFilePath=/nicht/da.xlsx OutputDirectory=/tmp CsvFileName=a.csv")]
        [InlineData("Action=a action=b")]
        public void MissingOrWrongArguments_GiveMinus1(string args) => Assert.Equal(255, Run(args));
    }
}
