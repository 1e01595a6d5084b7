/*
 * Holds the settings for one conversion run: the input and output paths, target format and
 * exchange phase, the quantity takeoff XML path, the REB row addresses, project and bidder data,
 * and a switch that leaves branding out.
 */
using Calvario.GAEB.Contract;

namespace Calvario.GAEB.DataClasses
{
    public class GaebFileConverterOptions
    {
        public FileFormat TargetFormat { get; set; }
        /// <summary>
        /// The writer reads this as a number: 81 to 86 map to named phases, and any other value
        /// maps to the base phase.
        /// </summary>
        public int ExchangePhase { get; set; }
        public string InputFilePath { get; set; }
        public string OutputFilePath { get; set; }
        public string QuantityTakeoffXmlPath { get; set; }
        public string ProgramName { get; set; }
        public string LastRebFileRowAddress { get; set; }
        public string FirstRebFileRowAddress { get; set; }
        public string ProjectDescription { get; set; }
        public string BidderName { get; set; }
        public string BidderZipCode { get; set; }
        public bool ExcludeBranding { get; set; }
    }
}
