/*
 * Turns the sample REB text of RebProjectRoundTripTests into an AVA project, writes it to JSON
 * with ToJson and reads it back with JsonHelper.DeserializeFromJson. Positions, prices and
 * settings are then compared as strings or values. A GAEB XML project from the GAEB tests goes
 * through the same round trip.
 */
using Dravitia.AVA.Contents.ServiceSpecificationContents;
using Dravitia.AVA.IO;
using Dravitia.REB.Reader;
using System;
using System.IO;
using System.Linq;
using System.Text;
using Xunit;
using static CS.Tests.DravitiaREB.RebProjectRoundTripTests;

namespace CS.Tests.DravitiaAVAIO
{
    /// <summary>
    /// AVA project (read from a REB file by 069) → JSON → project, same positions.
    /// </summary>
    public class AvaJsonRoundTripTests
    {
        internal static Dravitia.AVA.Project ReadSample()
        {
            // The async reader is waited on with GetAwaiter().GetResult(), so the helper stays
            // synchronous; the stream is disposed once the project has been converted.
            using (var stream = new MemoryStream(Encoding.ASCII.GetBytes(SampleReb)))
            {
                return Dravitia.REB.Converter.ConvertFromREB(REBReader.ReadStreamAsync(stream).GetAwaiter().GetResult());
            }
        }

        /// <summary>
        /// Builds one string per position from Id, item number, quantity and the quantity formulas
        /// joined with '|'. Single() throws unless the project has exactly one service
        /// specification.
        /// </summary>
        internal static string[] Positions(Dravitia.AVA.Project project)
            => project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>()
                .Select(p => p.Id + " " + p.ItemNumber.StringRepresentation + " " + p.Quantity + " " + string.Join("|", p.QuantityComponents.Select(c => c.Formula))).ToArray();

        [Fact]
        public void ProjectToJsonAndBack()
        {
            var project = ReadSample();
            // Gives the first position a "Lohn" price component with formula 12.5; a UnitPrice of
            // 12.5 after reading shows that the component came through the JSON.
            project.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().First().PriceComponents.Add(new PriceComponent { Label = "Lohn", Values = { new Calculation { Formula = "12.5" } } });

            var json = project.ToJson();
            var read = JsonHelper.DeserializeFromJson(json);

            Assert.Equal(Positions(project), Positions(read));
            Assert.Equal(2, Positions(read).Length);
            Assert.Equal(12.5m, read.ServiceSpecifications.Single().RecursiveElements().OfType<Position>().First().UnitPrice);
        }

        [Fact]
        public void PriceSettingsWithTheirTypeDefaultsSurviveJson()
        {
            var project = ReadSample();
            // 0 and false are the default values of their types, so the test checks that reading
            // the JSON keeps them rather than setting something else.
            project.PriceAccuracy = 0;
            project.ForceStrictTotals = false;

            var read = JsonHelper.DeserializeFromJson(project.ToJson());

            Assert.Equal(0, read.PriceAccuracy);
            Assert.False(read.ForceStrictTotals);
        }

        [Fact]
        public void GaebXmlProjectKeepsQuantitiesAndPricesThroughJson()
        {
            var read = JsonHelper.DeserializeFromJson(CalvarioGAEB.GaebServiceTests.ReadGaebXml(CalvarioGAEB.GaebServiceTests.PricedX83).ToJson());

            // Invariant culture gives '.' as the decimal separator, so each entry reads
            // quantity@unit price regardless of the thread culture.
            Assert.Equal(new[] { "125.5@12.4", "42.75@3.15", "8@185" }, read.ServiceSpecifications.Single().RecursiveElements().OfType<Position>()
                .Select(p => p.Quantity.ToString(System.Globalization.CultureInfo.InvariantCulture) + "@" + p.UnitPrice.ToString(System.Globalization.CultureInfo.InvariantCulture)));
        }

        [Fact]
        public void EmptyOrNullJsonIsRejected()
        {
            // Both a whitespace-only string and null input throw ArgumentNullException.
            Assert.Throws<ArgumentNullException>(() => JsonHelper.DeserializeFromJson(" "));
            Assert.Throws<ArgumentNullException>(() => JsonHelper.SerializeToJson(null));
        }
    }
}
