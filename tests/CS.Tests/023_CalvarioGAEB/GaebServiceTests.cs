/*
 * Runs GaebService.ConvertGaeb end to end on files in a temporary folder made for each test, then
 * reads the outputs back as text, as XML or through ClosedXML. Each test calls the Convert helper,
 * which maps short file names into that folder and fills ConvertGaebOptions. It then inspects the
 * REB DA11 rows, GAEB XML elements or workbook cells that were written, and often feeds one output
 * back in as the next input. The REB sample from RebProjectRoundTripTests and the takeoff XML are
 * written before each test, and the folder is deleted after it. Failures are read from the Error
 * property of the returned result.
 */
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
    /// GaebService.ConvertGaeb with quantity takeoffs gives a REB file whose takeoff rows continue after
    /// the last row address of the previous export.
    /// </summary>
    public class GaebServiceTests : IDisposable
    {
        /// <summary>
        /// Two takeoffs for two different positions. With its dots removed, each PosItemNumber
        /// becomes the position number in the REB rows, so 01.02.0010.0 gives 010200100. Each
        /// Quantity matches its Formula: 4*3 = 12 and 2.5*8.4 = 21.0.
        /// </summary>
        internal static readonly string TakeoffsXml =
            "<QuantityTakeoffs>" +
            "<QuantityTakeoff><PosItemNumber>01.01.0001.0</PosItemNumber><Description>Bodenplatte Achse A-B</Description><Formula>4*3</Formula><Quantity>12</Quantity></QuantityTakeoff>" +
            "<QuantityTakeoff><PosItemNumber>01.02.0010.0</PosItemNumber><Description>Kellerwand Nord</Description><Formula>2.5*8.4</Formula><Quantity>21.0</Quantity></QuantityTakeoff>" +
            "</QuantityTakeoffs>";

        /// <summary>
        /// The N format gives a GUID without hyphens. xUnit creates one class instance per test, so
        /// every test gets its own folder and no files are shared between tests.
        /// </summary>
        private readonly string _folder = Path.Combine(Path.GetTempPath(), "gaebservice_" + Guid.NewGuid().ToString("N"));

        public GaebServiceTests()
        {
            Directory.CreateDirectory(_folder);
            // Every test can start from in.d11 and takeoffs.xml; tests that need other inputs
            // write those files themselves.
            File.WriteAllText(FilePath("in.d11"), RebProjectRoundTripTests.SampleReb);
            File.WriteAllText(FilePath("takeoffs.xml"), TakeoffsXml);
        }

        /// <summary>
        /// The recursive delete also removes every file ConvertGaeb wrote during the test.
        /// </summary>
        public void Dispose() => Directory.Delete(_folder, true);

        private string FilePath(string name) => Path.Combine(_folder, name);

        /// <summary>
        /// Maps the short names into the test folder. A null takeoffs name stays null instead of
        /// becoming a path, and exchangePhase is 0 unless the caller passes one.
        /// </summary>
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
            // 0002C0 is the last row address of the previous export (page 0002, row C, index 0);
            // the new rows must come after it.
            var result = Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml");

            Assert.Null(result.Error);
            // Lines starting with 11 are the takeoff rows. Substring(69, 6) is their row address
            // and Substring(2, 9) the position number without dots.
            var rows = File.ReadAllLines(FilePath("out.d11")).Where(l => l.StartsWith("11")).ToList();
            // The prices and quantities of the input are cleared; each takeoff gives its description, its formula and
            // its quantity, the new position 01.02.0010.0 under a new group 01.02.
            Assert.Equal(new[] { "0003A0", "0003B0", "0003C0", "0004A0", "0004B0", "0004C0" }, rows.Select(r => r.Substring(69, 6)));
            // The first three rows belong to 01.01.0001.0 and the next three to 01.02.0010.0, so
            // each takeoff keeps its rows together. The addresses above put each takeoff on a page
            // of its own: 0003A0 to 0003C0, then 0004A0 to 0004C0.
            Assert.Equal(new[] { "010100010", "010100010", "010100010", "010200100", "010200100", "010200100" }, rows.Select(r => r.Substring(2, 9)));
            // rows[0] carries the first takeoff's description; rows[2] and rows[5], the last row
            // of each takeoff, carry the markers checked below.
            Assert.Contains("Bodenplatte Achse A-B", rows[0]);
            Assert.Contains("9112=", rows[2]);
            Assert.Contains("9121=", rows[5]);
            // Both address readers take the written file and return the address in Data, giving
            // the range 0003A0 to 0004C0 for a following export to continue from.
            Assert.Equal("0003A0", new GaebService().GetFirstRebFileRowAddress(FilePath("out.d11")).Data);
            Assert.Equal("0004C0", new GaebService().GetLastRebFileRowAddress(FilePath("out.d11")).Data);
        }

        [Fact]
        public void TakeoffsGoThroughGaebXmlX31AndExcelAndBack()
        {
            // Produces out.d11, which the X84 round trip is compared against further down.
            Assert.Null(Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml").Error);
            // GAEB XML 3.3 offer (DA 84) and back: the bill keeps its positions, the takeoffs go in again.
            Assert.Null(Convert("in.d11", "out.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            // The X84 written from the REB sample must use the DA84 namespace of version 3.3 and
            // carry the sample's positions and quantities.
            var x84 = File.ReadAllText(FilePath("out.x84"));
            Assert.Contains("http://www.gaeb.de/GAEB_DA_XML/DA84/3.3", x84);
            Assert.Contains("RNoPart=\"0001\" RNoIndex=\"0\"", x84);
            Assert.Contains("<Qty>18</Qty>", x84);
            // Reading the X84 back with the same last address and takeoffs must give the same REB
            // output as converting in.d11 directly.
            Assert.Null(Convert("out.x84", "fromx84.d11", FileFormat.RebDA11, "0002C0", "takeoffs.xml").Error);
            // Skip(1) leaves the first line of each file out of the comparison, so only that line
            // may differ between the two outputs.
            Assert.Equal(File.ReadAllLines(FilePath("out.d11")).Skip(1), File.ReadAllLines(FilePath("fromx84.d11")).Skip(1));

            // X31: the rows are written into the GAEB XML quantity determination and read back from it.
            Assert.Null(Convert("in.d11", "out.x31", FileFormat.RebX31, "0002C0", "takeoffs.xml").Error);
            // The X31 is written as GAEB XML 3.2 in the DA31 namespace.
            Assert.Contains("http://www.gaeb.de/GAEB_DA_XML/DA31/3.2", File.ReadAllText(FilePath("out.x31")));
            // Unlike the DA11 output, the X31 rows continue on the same page straight after
            // 0002C0: six rows, D through I.
            Assert.Equal("0002D0", new GaebService().GetFirstRebFileRowAddress(FilePath("out.x31")).Data);
            Assert.Equal("0002I0", new GaebService().GetLastRebFileRowAddress(FilePath("out.x31")).Data);
            // Read back without a takeoff file, the X31 gives no 11 rows in DA11.
            Assert.Null(Convert("out.x31", "back.d11", FileFormat.RebDA11).Error);
            Assert.Empty(File.ReadAllLines(FilePath("back.d11")).Where(l => l.StartsWith("11")));

            // Excel through 053's writer and reader: the positions come back, the takeoffs are inserted again.
            Assert.Null(Convert("in.d11", "out.xlsx", FileFormat.Excel).Error);
            // With no last address, numbering starts at 0001A0; the six rows are three for each of
            // the two takeoffs.
            Assert.Null(Convert("out.xlsx", "fromexcel.d11", FileFormat.RebDA11, null, "takeoffs.xml").Error);
            var rows = File.ReadAllLines(FilePath("fromexcel.d11")).Where(l => l.StartsWith("11")).ToList();
            Assert.Equal("0001A0", rows[0].Substring(69, 6));
            Assert.Equal(6, rows.Count);

            // A unit price typed into the overview sheet of the workbook made from REB is read back.
            using (var workbook = new ClosedXML.Excel.XLWorkbook(FilePath("out.xlsx")))
            {
                // Row 7, column 7 of the first sheet is where a unit price is typed. Here it gives
                // the first item 12.5, while the second item keeps price 0.
                workbook.Worksheet(1).Cell(7, 7).Value = 12.5;
                // Saved under a new name so that out.xlsx stays as the converter wrote it.
                workbook.SaveAs(FilePath("typed.xlsx"));
            }
            Assert.Null(Convert("typed.xlsx", "typed.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            // Each entry is quantity@unit price of one item, in document order.
            Assert.Equal(new[] { "18@12.5", "10@0" }, QuantitiesAndPrices(FilePath("typed.x84")));
        }

        /// <summary>
        /// A DA83 tender with one category. It holds a remark before the items, a fully described
        /// item P1, and a repetition item P2 that has only a quantity and a RefRNo pointing to P1.
        /// The breakdown is two digits for the category and four for the item.
        /// </summary>
        internal const string TenderX83 = @"<?xml version=""1.0"" encoding=""utf-8""?>
<GAEB xmlns=""http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"">
  <GAEBInfo><Version>3.3</Version><VersDate>2019-05</VersDate><Date>2026-12-01</Date><Time>10:00:00</Time><ProgSystem>Planer</ProgSystem></GAEBInfo>
  <PrjInfo><NamePrj>Kita Sonnenschein</NamePrj><LblPrj>Neubau Kita</LblPrj></PrjInfo>
  <Award>
    <DP>83</DP>
    <OWN><Address><Name1>Stadt Hannover</Name1><PCode>30159</PCode><City>Hannover</City></Address></OWN>
    <BoQ ID=""LV1"">
      <BoQInfo><Name>Rohbau</Name><LblTx>Rohbauarbeiten</LblTx>
        <BoQBkdn><Type>BoQLevel</Type><Length>2</Length><Num>Yes</Num></BoQBkdn>
        <BoQBkdn><Type>Item</Type><Length>4</Length><Num>Yes</Num></BoQBkdn>
      </BoQInfo>
      <BoQBody>
        <BoQCtgy ID=""G01"" RNoPart=""01""><LblTx>Erdarbeiten</LblTx>
          <BoQBody><Itemlist>
            <Remark ID=""R1""><Description><CompleteText><DetailTxt><Text><p><span>Baugrundgutachten beachten.</span></p></Text></DetailTxt><OutlineText><OutlTxt><TextOutlTxt><p><span>Vorbemerkung</span></p></TextOutlTxt></OutlTxt></OutlineText></CompleteText></Description></Remark>
            <Item ID=""P1"" RNoPart=""0010""><Qty>120.5</Qty><QU>m3</QU><Description><CompleteText><DetailTxt><Text><p><span>Boden BK 3-5 loesen,</span></p><p><span>laden und abfahren.</span></p></Text></DetailTxt><OutlineText><OutlTxt><TextOutlTxt><p><span>Baugrubenaushub</span></p></TextOutlTxt></OutlTxt></OutlineText></CompleteText></Description></Item>
            <Item ID=""P2"" RNoPart=""0020""><Qty>40</Qty><QU>m3</QU><RefRNo IDRef=""P1""/></Item>
          </Itemlist></BoQBody>
        </BoQCtgy>
      </BoQBody>
    </BoQ>
  </Award>
</GAEB>";

        [Fact]
        public void GaebXmlTenderKeepsRemarksAndRepetitions()
        {
            File.WriteAllText(FilePath("lv.x83"), TenderX83);
            // With exchange phase 84 the tender is written as an offer: DP becomes 84 and the
            // namespace becomes DA84.
            Assert.Null(Convert("lv.x83", "lv.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            var x84 = System.Xml.Linq.XDocument.Load(FilePath("lv.x84"));
            System.Xml.Linq.XNamespace ns = "http://www.gaeb.de/GAEB_DA_XML/DA84/3.3";
            Assert.Equal("84", x84.Root.Element(ns + "Award").Element(ns + "DP").Value);
            // The remark keeps its place in the same Itemlist, ahead of the two items.
            Assert.Equal(new[] { "R1", "P1", "P2" }, x84.Descendants(ns + "Itemlist").Single().Elements().Select(e => e.Attribute("ID").Value));
            // The repetition item P2 takes the texts of P1, its own quantity stays.
            var items = x84.Descendants(ns + "Item").ToList();
            Assert.Equal("40", items[1].Element(ns + "Qty").Value);
            // The descriptions are compared as serialized XML, so P2's copied text must match P1's
            // element by element.
            Assert.Equal(items[0].Element(ns + "Description").ToString(), items[1].Element(ns + "Description").ToString());
            Assert.Contains("Baugrundgutachten beachten.", x84.Descendants(ns + "Remark").Single().Value);
            // Owner address, category label and remark text all survive the conversion.
            Assert.Equal("Stadt Hannover", x84.Descendants(ns + "Name1").Single().Value);
            Assert.Equal("Erdarbeiten", x84.Descendants(ns + "BoQCtgy").Single().Element(ns + "LblTx").Value);

            // 01.0010 follows the breakdown of two digits for the category and four for the item,
            // and 12*8*1.25 gives the quantity 120.
            File.WriteAllText(FilePath("takeoffs2.xml"), "<QuantityTakeoffs><QuantityTakeoff><PosItemNumber>01.0010</PosItemNumber><Description>Baugrube</Description><Formula>12*8*1.25</Formula><Quantity>120</Quantity></QuantityTakeoff></QuantityTakeoffs>");
            Assert.Null(Convert("lv.x83", "lv.d11", FileFormat.RebDA11, null, "takeoffs2.xml").Error);
            var rows = File.ReadAllLines(FilePath("lv.d11")).Where(l => l.StartsWith("11")).ToList();
            // With no last address, the rows start at 0001A0; one takeoff gives three rows.
            Assert.Equal(new[] { "0001A0", "0001B0", "0001C0" }, rows.Select(r => r.Substring(69, 6)));
            Assert.Contains("91120=", rows[2]);
        }

        /// <summary>
        /// An offer as AVA programs write it: group labels as formatted text, quantities and unit prices.
        /// </summary>
        internal const string PricedX83 = @"<?xml version=""1.0"" encoding=""utf-8""?>
<GAEB xmlns=""http://www.gaeb.de/GAEB_DA_XML/DA83/3.3"">
  <GAEBInfo><Version>3.3</Version><VersDate>2019-05</VersDate><Date>2026-12-01</Date><Time>10:00:00</Time><ProgSystem>AVA</ProgSystem></GAEBInfo>
  <PrjInfo><NamePrj>Schule Nord</NamePrj><LblPrj>Erweiterung</LblPrj></PrjInfo>
  <Award><DP>83</DP>
    <BoQ ID=""LV1"">
      <BoQInfo><Name>Rohbau</Name><LblTx><p><span>Rohbauarbeiten</span></p></LblTx>
        <BoQBkdn><Type>BoQLevel</Type><Length>2</Length><Num>Yes</Num></BoQBkdn><BoQBkdn><Type>Item</Type><Length>4</Length><Num>Yes</Num></BoQBkdn>
      </BoQInfo>
      <BoQBody>
        <BoQCtgy ID=""G01"" RNoPart=""01""><LblTx><p><span>Erdarbeiten</span></p></LblTx>
          <BoQBody><Itemlist>
            <Item ID=""P1"" RNoPart=""0010""><Qty>125.500</Qty><QU>m3</QU><UP>12.40</UP><Description><CompleteText><OutlineText><OutlTxt><TextOutlTxt><p><span>Baugrubenaushub</span></p></TextOutlTxt></OutlTxt></OutlineText></CompleteText></Description></Item>
            <Item ID=""P2"" RNoPart=""0020""><Qty>42.75</Qty><QU>m2</QU><UP>3.15</UP><Description><CompleteText><OutlineText><OutlTxt><TextOutlTxt><p><span>Planum herstellen</span></p></TextOutlTxt></OutlTxt></OutlineText></CompleteText></Description></Item>
          </Itemlist></BoQBody>
        </BoQCtgy>
        <BoQCtgy ID=""G02"" RNoPart=""02""><LblTx><p><span>Beton</span><span>arbeiten</span></p></LblTx>
          <BoQBody><Itemlist>
            <Item ID=""P3"" RNoPart=""0010""><Qty>8</Qty><QU>St</QU><UP>185</UP><Description><CompleteText><OutlineText><OutlTxt><TextOutlTxt><p><span>Fundament</span></p></TextOutlTxt></OutlTxt></OutlineText></CompleteText></Description></Item>
          </Itemlist></BoQBody>
        </BoQCtgy>
      </BoQBody>
    </BoQ>
  </Award>
</GAEB>";

        /// <summary>
        /// The project of a GAEB XML text, read the way 023 reads a GAEB XML file.
        /// </summary>
        internal static Dravitia.AVA.Project ReadGaebXml(string xml)
        {
            // The text is encoded as UTF-8 bytes to match its declaration, read by GAEBReader and
            // converted into a project; the stream is disposed once the conversion returns.
            using (var stream = new MemoryStream(System.Text.Encoding.UTF8.GetBytes(xml)))
            {
                return Dravitia.AVA.Converter.Converter.ConvertFromGaeb(Dravitia.GAEB.Reader.GAEBReader.ReadGaeb(stream));
            }
        }

        /// <summary>
        /// The quantities and unit prices of a GAEB XML file's items.
        /// </summary>
        internal static string[] QuantitiesAndPrices(string file)
        {
            // Invariant culture keeps the dot as the decimal separator whatever the machine's
            // culture.
            var invariant = System.Globalization.CultureInfo.InvariantCulture;
            // Parsing and then formatting normalizes each number, so 125.500 becomes 125.5 and
            // 12.40 becomes 12.4. Single throws if an item lacks the element or has it twice.
            string Number(System.Xml.Linq.XElement item, string name) => double.Parse(item.Elements().Single(e => e.Name.LocalName == name).Value, invariant).ToString(invariant);
            // Elements are matched by local name so the helper works for any GAEB namespace; items
            // come in document order.
            return System.Xml.Linq.XDocument.Load(file).Descendants().Where(e => e.Name.LocalName == "Item").Select(i => Number(i, "Qty") + "@" + Number(i, "UP")).ToArray();
        }

        [Fact]
        public void GaebXmlQuantitiesAndPricesGoThroughExcelAndBack()
        {
            File.WriteAllText(FilePath("lv.x83"), PricedX83);
            Assert.Null(Convert("lv.x83", "lv.xlsx", FileFormat.Excel).Error);
            using (var workbook = new ClosedXML.Excel.XLWorkbook(FilePath("lv.xlsx")))
            {
                // The overview sheet shows each quantity (Menge) and the calculation sheet each unit price.
                var overview = workbook.Worksheet(1);
                // P1, P2 and P3 sit on rows 6, 7 and 10 in column 5 of the overview sheet, and on
                // rows 2 to 4 in column 4 of the third sheet.
                Assert.Equal(new[] { 125.5, 42.75, 8 }, new[] { 6, 7, 10 }.Select(row => overview.Cell(row, 5).GetDouble()));
                Assert.Equal(new[] { 12.4, 3.15, 185 }, new[] { 2, 3, 4 }.Select(row => workbook.Worksheet(3).Cell(row, 4).GetDouble()));
            }
            Assert.Null(Convert("lv.xlsx", "lv.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            // Back in GAEB XML, the values come out normalized, for example 125.500 as 125.5 and
            // 12.40 as 12.4.
            Assert.Equal(new[] { "125.5@12.4", "42.75@3.15", "8@185" }, QuantitiesAndPrices(FilePath("lv.x84")));

            // A unit price typed into the overview sheet replaces the calculated one.
            using (var workbook = new ClosedXML.Excel.XLWorkbook(FilePath("lv.xlsx")))
            {
                // Row 7 is P2's row, so only P2's unit price changes, from 3.15 to 3.5.
                workbook.Worksheet(1).Cell(7, 7).Value = 3.5;
                workbook.SaveAs(FilePath("typed.xlsx"));
            }
            Assert.Null(Convert("typed.xlsx", "typed.x84", FileFormat.GaebXml, exchangePhase: 84).Error);
            Assert.Equal(new[] { "125.5@12.4", "42.75@3.5", "8@185" }, QuantitiesAndPrices(FilePath("typed.x84")));
        }

        [Fact]
        public void X31OfGaebXml323And33IsReadByItsReader()
        {
            // The X31 is written once; two variants are then made from it by text replacement.
            Assert.Null(Convert("in.d11", "out.x31", FileFormat.RebX31, "0002C0", "takeoffs.xml").Error);
            var x31 = File.ReadAllText(FilePath("out.x31"));
            // Only the VersDate changes; the address readers must still succeed.
            File.WriteAllText(FilePath("v323.x31"), x31.Replace("<VersDate>2013-10</VersDate>", "<VersDate>2012-01</VersDate>"));
            // The namespace and the Version element move to 3.3 together.
            File.WriteAllText(FilePath("v33.x31"), x31.Replace("DA31/3.2", "DA31/3.3").Replace("<Version>3.2</Version>", "<Version>3.3</Version>"));
            foreach (var file in new[] { "v323.x31", "v33.x31" })
            {
                // Both variants must give the same range as the original, 0002D0 to 0002I0.
                Assert.Equal("0002D0", new GaebService().GetFirstRebFileRowAddress(FilePath(file)).Data);
                Assert.Equal("0002I0", new GaebService().GetLastRebFileRowAddress(FilePath(file)).Data);
            }
            // GAEB XML 3.2 of 2014-03 has no reader.
            File.WriteAllText(FilePath("v2014.x31"), x31.Replace("<VersDate>2013-10</VersDate>", "<VersDate>2014-03</VersDate>"));
            // A VersDate that has no reader comes back as NotSupportedException in Error.
            Assert.IsType<NotSupportedException>(new GaebService().GetLastRebFileRowAddress(FilePath("v2014.x31")).Error);
        }

        [Fact]
        public void ErrorsComeBackInTheResult()
        {
            // GAEB 90 / 2000 have no writer, GAEB 2000 no reader.
            Assert.IsType<NotSupportedException>(Convert("in.d11", "out.d83", FileFormat.Gaeb90).Error);
            // These opening markers are enough for the input to be taken as GAEB 2000, which has
            // no reader.
            File.WriteAllText(FilePath("in.p83"), "#begin[GAEB]\r\n#begin[GAEBInfo]\r\n");
            Assert.IsType<NotSupportedException>(Convert("in.p83", "out.d11", FileFormat.RebDA11).Error);
            // A last row address needs page, row and index.
            Assert.IsType<FormatException>(Convert("in.d11", "out.d11", FileFormat.RebDA11, "0002").Error);
            // A missing input gives FileNotFoundException in Error and an empty string, not null,
            // in Data.
            var missing = new GaebService().GetLastRebFileRowAddress(FilePath("missing.d11"));
            Assert.IsType<FileNotFoundException>(missing.Error);
            Assert.Equal(string.Empty, missing.Data);
            // A takeoff file that isn't there adds no takeoffs.
            Assert.Null(Convert("in.d11", "none.d11", FileFormat.RebDA11, null, "missing.xml").Error);
            // Without takeoffs the output has no 11 rows, so in.d11 contributes none of its own.
            Assert.Empty(File.ReadAllLines(FilePath("none.d11")).Where(l => l.StartsWith("11")));
        }
    }
}
