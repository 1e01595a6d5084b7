/*
 * Reads a sample drone survey JSON kept next to this source file through DrohnenJSONParser.parse
 * and compares areas, object counts, lengths, faces, edges, vertices, address and project id with
 * known values; a path that does not exist and a plain-text file each make parse throw a plain
 * Exception whose message tells the two cases apart.
 */
using System;
using System.IO;
using System.Linq;
using System.Runtime.CompilerServices;
using DrohnenAufmass.Renralio;
using Xunit;

namespace CS.Tests.DrohnenAufmass
{
    public class DrohnenJSONParserTests
    {
        /// <summary>
        /// CallerFilePath fills in the path of this source file at the call, so the sample is found
        /// beside the source rather than in the output folder.
        /// </summary>
        private static string Here([CallerFilePath] string path = "") => Path.GetDirectoryName(path);

        [Fact]
        public void Parse_ReadsTheSurveyValuesOfADroneFile()
        {
            RenralioFile file = DrohnenJSONParser.parse(Path.Combine(Here(), "Drohnenaufmass.json"));

            Assert.Equal(100f, file.areas.totalRoofArea);
            Assert.Equal(4, file.amountOfObjects.amountOfSnowguards);
            Assert.Equal(2.4f, file.totalLengthsSteepRoof.chimneys);
            Assert.Equal(2, file.faces.Length);
            Assert.Equal(new[] { 3, 2, 4, 5 }, file.faces[1].vertexKeys);
            Assert.Equal(5, file.edges.Length);
            Assert.Equal("ridge", file.classifiedEdges.First().category);
            Assert.Equal(6f, file.vertices[2].z);
            Assert.Equal("Musterweg 1, 12345 Musterstadt", file.address);
            Assert.Equal(4711, file.projectId);
        }

        [Fact]
        public void Parse_RejectsAMissingFileAndAFileWithoutJson()
        {
            string missing = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".json");
            Assert.Equal("File does not exist", Assert.Throws<Exception>(() => DrohnenJSONParser.parse(missing)).Message);

            // GetTempFileName creates the file; the finally block deletes it even when the
            // assertion fails.
            string notJson = Path.GetTempFileName();
            try
            {
                File.WriteAllText(notJson, "Dachfläche: 100 m²");
                Assert.Equal("File does not contain JSON", Assert.Throws<Exception>(() => DrohnenJSONParser.parse(notJson)).Message);
            }
            finally
            {
                File.Delete(notJson);
            }
        }
    }
}
