/*
 * Loads a JSON roof-survey export from disk into a tree of plain property classes and returns its
 * root. The root RenralioFile holds raw geometry (vertices, edges, faces), grouped faces with
 * polylines, classified edges, project details, and totals for areas, object counts and edge
 * lengths. DrohnenJSONParser.parse first checks that the path exists. It then checks the text with
 * System.Text.Json and only then deserializes it with Newtonsoft.Json. Property names mirror the
 * JSON keys, and any key absent from the file leaves its property at null or zero.
 */
using System;
using System.IO;
using Newtonsoft.Json;
using System.Text.Json;

namespace DrohnenAufmass.Renralio
{
    public class RenralioFile
    {
        public string schemaVersion { get; set; }
        public Assembledface[] assembledFaces { get; set; }
        public Classifiededge[] classifiedEdges { get; set; }
        public Areas areas { get; set; }
        public Amountofobjects amountOfObjects { get; set; }
        public Totallengthsflatroof totalLengthsFlatRoof { get; set; }
        public Totallengthssteeproof totalLengthsSteepRoof { get; set; }
        /// <summary>
        /// Edges and faces refer to points only through integer vertexKeys; nothing here resolves
        /// those keys against vertices or checks their range.
        /// </summary>
        public Edge[] edges { get; set; }
        public Face[] faces { get; set; }
        public Vertex[] vertices { get; set; }
        public string address { get; set; }
        public string coordinates { get; set; }
        public string customerNames { get; set; }
        public int projectId { get; set; }
        public string customersReferencePhrase { get; set; }
    }

    public class Areas
    {
        public float flatRoofArea { get; set; }
        public float steepRoofArea { get; set; }
        public float totalRoofArea { get; set; }
        public float dormerRoofArea { get; set; }
        public float dormerFrontArea { get; set; }
        public float wallSurfaceArea { get; set; }
        public float attikaSurfaceArea { get; set; }
        public float dormerStringerArea { get; set; }
        public float totalFlatRoofArea { get; set; }
        public float totalSteepRoofArea { get; set; }
        public float flatRoofSurfaceArea { get; set; }
        public float angledParapetWallArea { get; set; }
        public float otherFlatRoofSurfaceArea { get; set; }
        public float otherSteepRoofSurfacesArea { get; set; }
    }

    public class Amountofobjects
    {
        public int amountOfVents { get; set; }
        public int amountOfStairs { get; set; }
        public int amountOfWindows { get; set; }
        public int amountOfAntennas { get; set; }
        public int amountOfChimneys { get; set; }
        public int amountOfDownspouts { get; set; }
        public int amountOfSnowguards { get; set; }
    }

    /// <summary>
    /// Flat-roof lengths are stored as int, while the steep-roof lengths below are float.
    /// </summary>
    public class Totallengthsflatroof
    {
        public int eaves { get; set; }
        public int others { get; set; }
        public int railings { get; set; }
        public int roofEdges { get; set; }
        public int innerAttikas { get; set; }
        public int outerAttikas { get; set; }
        public int otherSurfaces { get; set; }
        public int wallConnections { get; set; }
        public int attikaConnections { get; set; }
    }

    public class Totallengthssteeproof
    {
        public float hips { get; set; }
        public float eaves { get; set; }
        public float rakes { get; set; }
        public float breaks { get; set; }
        public float decays { get; set; }
        public float others { get; set; }
        public float ridges { get; set; }
        public float stairs { get; set; }
        public float rafters { get; set; }
        public float valleys { get; set; }
        public float windows { get; set; }
        public float chimneys { get; set; }
        public float snowguards { get; set; }
    }

    public class Edge
    {
        public int[] vertexKeys { get; set; }
    }

    public class Face
    {
        public int[] vertexKeys { get; set; }
    }

    public class Vertex
    {
        public float x { get; set; }
        public float y { get; set; }
        public float z { get; set; }
    }

    public class Assembledface
    {
        public float area { get; set; }
        public float angle { get; set; }
        public string category { get; set; }
        public Polyline[] polylines { get; set; }
        public int[] faceKeys { get; set; }
        /// <summary>
        /// No length is enforced on this array; it holds whatever number of values the JSON
        /// supplies.
        /// </summary>
        public float[] orientation { get; set; }
    }

    public class Polyline
    {
        public string category { get; set; }
        public int[] vertexKeys { get; set; }
    }

    public class Classifiededge
    {
        public string category { get; set; }
        public int[] vertexKeys { get; set; }
    }

    public static class DrohnenJSONParser
    {
        /// <summary>
        /// The file is read twice, once for validation and once for deserialization. A missing file
        /// and non-JSON text both end in a plain Exception with a message. If the file contains
        /// valid JSON such as the literal null, the check passes and the method returns null
        /// instead of an object.
        /// </summary>
        public static RenralioFile parse(string DateiPfad)
        {
            if (!File.Exists(DateiPfad))
                throw new Exception("File does not exist");


            // This check uses System.Text.Json defaults, which reject comments and trailing commas
            // that Newtonsoft would accept. Such files fail here with "File does not contain
            // JSON".
            if (!File.ReadAllText(DateiPfad).IsJson())
                throw new Exception("File does not contain JSON");

            return JsonConvert.DeserializeObject<RenralioFile>(File.ReadAllText(DateiPfad));
        }

        /// <summary>
        /// Null gives false. Any text that System.Text.Json cannot parse, including an empty or
        /// whitespace-only string, throws JsonException and also gives false. Only that exception
        /// type is caught.
        /// </summary>
        private static bool IsJson(this string source)
        {
            if (source == null) return false;
            try
            {
                // The parsed document is discarded at once. The using block disposes it, which
                // releases the pooled memory JsonDocument holds.
                using (JsonDocument.Parse(source)) {}
                return true;
            }
            catch (System.Text.Json.JsonException)
            {
                return false;
            }
        }

    }
}
