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
    /// AVA project (read from a REB file by 069) → Excel workbook → project.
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
        public void GroupRowsCarryPlainLabelsThatAreReadAsGroups()
        {
            using (var stream = Writer.GetStream(CalvarioGAEB.GaebServiceTests.ReadGaebXml(CalvarioGAEB.GaebServiceTests.PricedX83), brandingUrl: "www.dravitia-it.com"))
            using (var workbook = new ClosedXML.Excel.XLWorkbook(stream))
            {
                // Header and total row of each group: the label in the type column, item number and title beside it.
                var overview = workbook.Worksheet(1);
                Assert.Equal(new[] { "Gruppe|01.|Erdarbeiten", "Gruppe Summe:|01.|Erdarbeiten", "Gruppe|02.|Betonarbeiten", "Gruppe Summe:|02.|Betonarbeiten" },
                    new[] { 5, 8, 9, 11 }.Select(row => string.Join("|", Enumerable.Range(1, 3).Select(column => overview.Cell(row, column).GetString()))));

                // A group row that a user adds with the label the sheet shows is read as a new group.
                overview.Cell(15, 1).Value = overview.Cell(5, 1).GetString();
                overview.Cell(15, 2).Value = "03";
                overview.Cell(15, 3).Value = "Ausbau";
                using (var edited = new MemoryStream())
                {
                    workbook.SaveAs(edited);
                    var read = Reader.ReadStream(edited, true);
                    Assert.Equal(new[] { "Erdarbeiten", "Betonarbeiten", "Ausbau" }, read.ServiceSpecifications.Single().RecursiveElements().OfType<ServiceSpecificationGroup>().Select(g => g.ShortText));
                }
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
