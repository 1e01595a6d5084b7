using Calvario.GAEB;
using Calvario.GAEB.Contract;
using CS.Tests.DravitiaREB;
using System;
using System.IO;
using System.Linq;
using Xunit;

namespace CS.Tests.CalvarioGAEB
{
    /// <summary>
    /// Job 2 of 023: GaebService.ConvertGaeb with quantity takeoffs gives a REB file whose takeoff rows continue after
    /// the last row address of the previous export.
    /// </summary>
    public class GaebServiceTests : IDisposable
    {
        internal static readonly string TakeoffsXml =
            "<QuantityTakeoffs>" +
            "<QuantityTakeoff><PosItemNumber>01.01.0001.0</PosItemNumber><Description>Bodenplatte Achse A-B</Description><Formula>4*3</Formula><Quantity>12</Quantity></QuantityTakeoff>" +
            "<QuantityTakeoff><PosItemNumber>01.02.0010.0</PosItemNumber><Description>Kellerwand Nord</Description><Formula>2.5*8.4</Formula><Quantity>21.0</Quantity></QuantityTakeoff>" +
            "</QuantityTakeoffs>";

        private readonly string _folder = Path.Combine(Path.GetTempPath(), "gaebservice_" + Guid.NewGuid().ToString("N"));

        public GaebServiceTests()
        {
            Directory.CreateDirectory(_folder);
            File.WriteAllText(FilePath("in.d11"), RebProjectRoundTripTests.SampleReb);
            File.WriteAllText(FilePath("takeoffs.xml"), TakeoffsXml);
        }

        public void Dispose() => Directory.Delete(_folder, true);

        private string FilePath(string name) => Path.Combine(_folder, name);

        private GaebServiceResult Convert(string input, string output, FileFormat target, string lastAddress = null, string takeoffs = null, int exchangePhase = 0)
            => new GaebService().ConvertGaeb(new ConvertGaebOptions
            {
                InputFilePath = FilePath(input),
                OutputFilePath = FilePath(output),
                TargetFormat = target,
                LastRebFileRowAddress = lastAddress,
                QuantityTakeoffsXml = takeoffs == null ? null : FilePath(takeoffs),
                ExchangePhase = exchangePhase,
            });

        [Fact]
        public void ConvertGaebInsertsTakeoffRowsAfterTheLastRowAddress()
        {
            var result = Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml");

            Assert.Null(result.Error);
            var rows = File.ReadAllLines(FilePath("out.d11")).Where(l => l.StartsWith("11")).ToList();
            // The prices and quantities of the input are cleared; each takeoff gives its description, its formula and
            // its quantity, the new position 01.02.0010.0 under a new group 01.02.
            Assert.Equal(new[] { "0003A0", "0003B0", "0003C0", "0004A0", "0004B0", "0004C0" }, rows.Select(r => r.Substring(69, 6)));
            Assert.Equal(new[] { "010100010", "010100010", "010100010", "010200100", "010200100", "010200100" }, rows.Select(r => r.Substring(2, 9)));
            Assert.Contains("Bodenplatte Achse A-B", rows[0]);
            Assert.Contains("9112=", rows[2]);
            Assert.Contains("9121=", rows[5]);
            Assert.Equal("0003A0", new GaebService().GetFirstRebFileRowAddress(FilePath("out.d11")).Data);
            Assert.Equal("0004C0", new GaebService().GetLastRebFileRowAddress(FilePath("out.d11")).Data);
        }

        [Fact]
        public void TakeoffsGoThroughGaebXmlX31AndExcelAndBack()
        {
            Assert.Null(Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml").Error);
            // GAEB XML 3.3 offer (DA 84) and back: the bill keeps its positions, the takeoffs go in again.
            Assert.Null(Convert("in.d11", "out.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            var x84 = File.ReadAllText(FilePath("out.x84"));
            Assert.Contains("http://www.gaeb.de/GAEB_DA_XML/DA84/3.3", x84);
            Assert.Contains("RNoPart=\"0001\" RNoIndex=\"0\"", x84);
            Assert.Contains("<Qty>18</Qty>", x84);
            Assert.Null(Convert("out.x84", "fromx84.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml").Error);
            Assert.Equal(File.ReadAllLines(FilePath("out.d11")).Skip(1), File.ReadAllLines(FilePath("fromx84.d11")).Skip(1));

            // X31: the rows are written into the GAEB XML quantity determination and read back from it.
            Assert.Null(Convert("in.d11", "out.x31", FileFormat.RebX31, "0002C0", "takeoffs.xml").Error);
            Assert.Contains("http://www.gaeb.de/GAEB_DA_XML/DA31/3.2", File.ReadAllText(FilePath("out.x31")));
            Assert.Equal("0002D0", new GaebService().GetFirstRebFileRowAddress(FilePath("out.x31")).Data);
            Assert.Equal("0002I0", new GaebService().GetLastRebFileRowAddress(FilePath("out.x31")).Data);
            Assert.Null(Convert("out.x31", "back.d11", FileFormat.RebDA11).Error);
            Assert.Empty(File.ReadAllLines(FilePath("back.d11")).Where(l => l.StartsWith("11")));

            // Excel through 053's writer and reader: the positions come back, the takeoffs are inserted again.
            Assert.Null(Convert("in.d11", "out.xlsx", FileFormat.Excel).Error);
            Assert.Null(Convert("out.xlsx", "fromexcel.d11", FileFormat.RebDA11, null, "takeoffs.xml").Error);
            var rows = File.ReadAllLines(FilePath("fromexcel.d11")).Where(l => l.StartsWith("11")).ToList();
            Assert.Equal("0001A0", rows[0].Substring(69, 6));
            Assert.Equal(6, rows.Count);
        }

        [Fact]
        public void X31OfGaebXml323And33IsReadByItsReader()
        {
            Assert.Null(Convert("in.d11", "out.x31", FileFormat.RebX31, "0002C0", "takeoffs.xml").Error);
            var x31 = File.ReadAllText(FilePath("out.x31"));
            File.WriteAllText(FilePath("v323.x31"), x31.Replace("<VersDate>2013-10</VersDate>", "<VersDate>2012-01</VersDate>"));
            File.WriteAllText(FilePath("v33.x31"), x31.Replace("DA31/3.2", "DA31/3.3").Replace("<Version>3.2</Version>", "<Version>3.3</Version>"));
            foreach (var file in new[] { "v323.x31", "v33.x31" })
            {
                Assert.Equal("0002D0", new GaebService().GetFirstRebFileRowAddress(FilePath(file)).Data);
                Assert.Equal("0002I0", new GaebService().GetLastRebFileRowAddress(FilePath(file)).Data);
            }
            // GAEB XML 3.2 of 2014-03 has no reader.
            File.WriteAllText(FilePath("v2014.x31"), x31.Replace("<VersDate>2013-10</VersDate>", "<VersDate>2014-03</VersDate>"));
            Assert.IsType<NotSupportedException>(new GaebService().GetLastRebFileRowAddress(FilePath("v2014.x31")).Error);
        }

        [Fact]
        public void ErrorsComeBackInTheResult()
        {
            // GAEB 90 / 2000 have no writer, GAEB 2000 no reader.
            Assert.IsType<NotSupportedException>(Convert("in.d11", "out.d83", FileFormat.Gaeb90).Error);
            File.WriteAllText(FilePath("in.p83"), "#begin[GAEB]\r\n#begin[GAEBInfo]\r\n");
            Assert.IsType<NotSupportedException>(Convert("in.p83", "out.d11", FileFormat.RebDA11).Error);
            // A last row address needs page, row and index.
            Assert.IsType<FormatException>(Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002").Error);
            var missing = new GaebService().GetLastRebFileRowAddress(FilePath("missing.d11"));
            Assert.IsType<FileNotFoundException>(missing.Error);
            Assert.Equal(string.Empty, missing.Data);
            // A takeoff file that isn't there adds no takeoffs.
            Assert.Null(Convert("in.d11", "none.d11", FileFormat.RebDA11, null, "missing.xml").Error);
            Assert.Empty(File.ReadAllLines(FilePath("none.d11")).Where(l => l.StartsWith("11")));
        }
    }
}
