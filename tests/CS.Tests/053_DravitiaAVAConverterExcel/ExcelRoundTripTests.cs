using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.Converter.Excel;
using System;
using System.IO;
using System.Linq;
using Xunit;
using static CS.Tests.DravitiaAVAIO.AvaJsonRoundTripTests;

namespace CS.Tests.DravitiaAVAConverterExcel
{
    /// <summary>
    /// Job 4 of 053: AVA project (read from a REB file by 069) → Excel workbook → project.
    /// </summary>
    public class ExcelRoundTripTests
    {
        private static string[] WithoutFormulas(Dravitia.AVA.Project project)
            => Positions(project).Select(p => p.Substring(0, p.LastIndexOf(' '))).ToArray();

        [Fact]
        public void ProjectToExcelAndBack()
        {
            var project = ReadSample();
            var first = project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().First();
            first.ShortText = "Bodenplatte";
            first.UnitTag = "m2";

            using (var stream = Writer.GetStream(project))
            {
                var read = Reader.ReadStream(stream);

                // The import takes each quantity from the overview sheet as one calculation, so ids,
                // item numbers and quantities stay while the formulas become that value.
                Assert.Equal(WithoutFormulas(project), WithoutFormulas(read));
                var readFirst = read.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().First();
                Assert.Equal("Bodenplatte", readFirst.ShortText);
                Assert.Equal("m2", readFirst.UnitTag);
            }
        }

        [Fact]
        public void WrongPasswordIsRefused()
        {
            using (var stream = Writer.GetStream(ReadSample(), "geheim", "T1"))
            {
                Assert.Throws<FormatException>(() => Reader.ReadStream(stream, "falsch"));
            }
        }
    }
}
