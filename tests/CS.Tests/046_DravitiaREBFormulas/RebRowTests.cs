/*
 * Reads a REB quantity take-off row from its fixed-column text and writes it back unchanged,
 * evaluates REB formulas 02 and 32 by converting them into a Calculation, and checks how the next
 * row address is derived. RebProjectRoundTripTests.Row builds the full line from the address, the
 * mark, the body and the row address.
 */
using CS.Tests.DravitiaREB;
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.REB.Formulas;
using Dravitia.REB.Formulas.Serialization;
using Dravitia.REB.Formulas.Utilities;
using Xunit;

namespace CS.Tests.DravitiaREBFormulas
{
    public class RebRowTests
    {
        [Fact]
        public void FormulaRowKeepsItsColumnsThroughReadAndWrite()
        {
            // Fixed widths: the text is padded to 9, "-" marks the row negative, "1500" in 6
            // columns reads as factor 1.5, and formula 02 with the values 4, 3 and 100 fills 40
            // columns.
            var line = RebProjectRoundTripTests.Row("010100010", "H", "Wand A".PadLeft(9) + "-" + "1500".PadLeft(6) + ("02" + "4".PadLeft(9) + " " + "3".PadLeft(6) + " " + "100".PadLeft(6)).PadRight(40), "0012B1");

            var row = (QuantityTakeoffRow)REBRowDeserializer.ReadSingleRow(line);

            Assert.Equal(QuantityTakeoffRowMark.TemporaryValue, row.Mark);
            Assert.True(row.IsNegative);
            Assert.Equal(1.5m, row.Factor);
            Assert.Equal("0012B1", row.Address.ToString());
            // Formula 02 (triangle from two sides and the angle in gon): 4*3*sin(100 gon)/2 = 6.
            var calculation = new Calculation { Formula = SingleLineREBFormulaConverter.ToSingleLineCalculationFormula((REBFormula)row.Formula) };
            Assert.Equal(6m, decimal.Round(calculation.Result, 6));
            Assert.Equal(line, RowSerializer.SerializeRow(row));
        }

        [Fact]
        public void Formula32IsTheRootMeanSquareOfAllValues()
        {
            var rows = new System.Collections.Generic.List<REBFormula> { new REBFormula { FormulaNumber = 32, Value1 = new REBNumericalOrAddress("3"), Value2 = new REBNumericalOrAddress("4") } };
            var calculation = new Calculation { Formula = MultiLineREBFormulaConverter.ToSingleLineCalculationFormula(rows) };
            // sqrt((3² + 4²) / 2) = sqrt(12.5) ≈ 3.5355339, which rounds to 3.535534.
            Assert.Equal(3.535534m, decimal.Round(calculation.Result, 6));
        }

        [Theory]
        [InlineData(null, false, "0001A0")]
        [InlineData("0003C1", false, "0003D0")]
        [InlineData("0003Z0", false, "0004A0")]
        [InlineData("0003C0", true, "0004A0")]
        public void NextRowAddress(string last, bool newPage, string expected)
        {
            // Splits a page of 4 characters, a row letter and an index. For example, C1 → D0 stays
            // on the page, Z0 → next page A0, newPage always moves to the next page, and null →
            // 0001A0. Calling the method on a null address only works because it is an extension
            // method.
            var address = last == null ? null : new RowAddress { PageNumber = last.Substring(0, 4), RowNumber = last.Substring(4, 1), Index = last.Substring(5, 1) };
            Assert.Equal(expected, address.GetNewNextHigher(newPage).ToString());
        }
    }
}
