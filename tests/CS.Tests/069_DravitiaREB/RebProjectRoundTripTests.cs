/*
 * Builds fixed-width REB DA11 text in memory and converts it to an AVA project through REBReader
 * and Converter.ConvertFromREB. It then checks the project's positions, groups and quantity
 * components. Next it writes the project back with ConvertToREB and REBWriter and reads that
 * output a second time. Row and Formula lay out the columns, and RebFile wraps the rows between a
 * header and a closing record. Quantities sums the valid component results of each position, so
 * both directions can be compared by number.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Reader;
using Dravitia.REB.Writer;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;

namespace CS.Tests.DravitiaREB
{
    /// <summary>
    /// A REB DA11 file → AVA project (046 formulas and address references) → REB file.
    /// </summary>
    public class RebProjectRoundTripTests
    {
        /// <summary>
        /// Lays out one 80-character record: a 13-character prefix (2 + 9 + 1 + 1), then the body
        /// padded to column 69, then the 6-character address and 5 spaces (69 + 6 + 5 = 80).
        /// </summary>
        internal static string Row(string itemNumber, string mark, string body, string address)
            => ("11" + itemNumber.PadRight(9) + " " + mark + body).PadRight(69) + address + new string(' ', 5);

        /// <summary>
        /// Gives a 56-character body (9 + 1 + 6 + 40). After Row's 13-character prefix it ends
        /// exactly at column 69, so a longer formula would push the address out of its columns.
        /// </summary>
        internal static string Formula(string annotation, string formula40) => annotation.PadRight(9) + " " + new string(' ', 6) + formula40.PadRight(40);

        internal static string RebFile(params string[] rows)
        {
            var header = "00VERTRAG123.0032009" + "Rohbau Musterhaus".PadRight(51) + "1122PPPPI";
            // Records are joined with CRLF and the file also ends with one; the closing record is
            // 99 padded to 80 characters.
            return string.Join("\r\n", new[] { header }.Concat(rows).Concat(new[] { "99" + new string(' ', 78) })) + "\r\n";
        }

        /// <summary>
        /// Expected per position: 0001B0 gives 6 and 0001C0 becomes 6*2 = 12, so 18 in total; the Z
        /// row is not counted, and 2.5*4 gives 10.
        /// </summary>
        internal static readonly string SampleReb = RebFile(
            Row("010100010", "*", "Bodenplatte", "0001A0"),
            Row("010100010", " ", Formula("", "01" + "4".PadLeft(9) + " " + "3".PadLeft(6) + " "), "0001B0"),
            Row("010100010", " ", Formula("", "91" + "0001B0*2="), "0001C0"),
            Row("010100020", "Z", Formula("", "91" + "5*5="), "0002A0"),
            Row("010100020", " ", Formula("", "00" + "2.5".PadLeft(9) + "*"), "0002B0"),
            Row("010100020", " ", Formula("", "00" + "4".PadLeft(9) + "="), "0002C0"));

        private static Dravitia.AVA.Project Read(string reb)
        {
            using (var stream = new MemoryStream(Encoding.ASCII.GetBytes(reb)))
            {
                // The reader is asynchronous and the test blocks on it; the stream is disposed
                // only after the conversion has finished.
                return Dravitia.REB.Converter.ConvertFromREB(REBReader.ReadStreamAsync(stream).GetAwaiter().GetResult());
            }
        }

        /// <summary>
        /// Only components with Valid set count, so a comment row or an unresolved reference adds
        /// nothing to a position's quantity.
        /// </summary>
        private static decimal[] Quantities(Dravitia.AVA.Project project)
            => project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>()
                .Select(p => p.QuantityComponents.Where(c => c.Valid).Sum(c => c.Result)).ToArray();

        [Fact]
        public void ReadRebFileToProjectAndWriteItBack()
        {
            var project = Read(SampleReb);

            Assert.Equal("Rohbau Musterhaus", project.ProjectInformation.Name);
            var positions = project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().ToList();
            Assert.Equal(new[] { "01.01.0001.0", "01.01.0002.0" }, positions.Select(p => p.ItemNumber.StringRepresentation));
            // The groups come from the tiers of the DA11 schema 1122PPPPI.
            Assert.Equal("01.", project.ServiceSpecifications.Single().Elements.OfType<ServiceSpecificationGroup>().Single().ItemNumber.StringRepresentation);
            var first = positions[0].QuantityComponents;
            Assert.Equal("Bodenplatte", first[0].Description);
            Assert.Equal(6m, first.Single(c => c.Description == "0001B0").Result);
            // The reference to row 0001B0 is replaced by its result.
            Assert.Equal("6*2", first.Single(c => c.Description == "0001C0").Formula);
            // The Z row is kept as a comment; the multi-line formula 00 gives 2.5*4.
            Assert.Equal("/*5*5*/", positions[1].QuantityComponents[0].Formula);
            Assert.Equal(new[] { 18m, 10m }, Quantities(project));

            string written;
            using (var stream = REBWriter.GetStream(Dravitia.REB.Converter.ConvertToREB(project)))
            using (var reader = new StreamReader(stream))
            {
                written = reader.ReadToEnd();
            }
            // Empty entries are dropped because the trailing line break would otherwise produce an
            // empty last element of length 0.
            Assert.All(written.Split(new[] { "\r\n", "\n" }, System.StringSplitOptions.RemoveEmptyEntries), l => Assert.Equal(80, l.Length));
            // Reading the written text again must give the same quantities, which shows that the
            // formulas and references survived the round trip.
            Assert.Equal(new[] { 18m, 10m }, Quantities(Read(written)));
        }

        [Fact]
        public void UnknownAndCircularReferencesStayInvalid()
        {
            // 0001A0 points at 0009A0, which no row has, while 0001B0 and 0001C0 point at each
            // other.
            var project = Read(RebFile(
                Row("010100010", " ", Formula("", "91" + "0009A0+1="), "0001A0"),
                Row("010100010", " ", Formula("", "91" + "0001C0*2="), "0001B0"),
                Row("010100010", " ", Formula("", "91" + "0001B0*2="), "0001C0")));

            var calculations = project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().Single().QuantityComponents;
            Assert.All(calculations, c => Assert.False(c.Valid));
            // An unresolved formula keeps its reference text but loses the trailing equals sign.
            Assert.Equal("0009A0+1", calculations[0].Formula);
        }
    }
}
